''' <summary>
''' Shows an rtExcepcion. It reports its own failures with MsgBox, never through
''' ProcesarExcepcion, which would open this window again.
''' </summary>
Public Class vnaExExcepcion

    ''' <summary>
    ''' Must be set before the window loads; it is read only in Window_Loaded.
    ''' </summary>
    Public Property Excepcion As rtExcepcion

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ucTitulo.Titulo = "Error"
        tbMensaje.Text = Excepcion.Message
        tbMensajeExtra.Text = Excepcion.MensajeExtra
        tbOrigen.Text = Excepcion.Origen & " - " & Excepcion.Deteccion
        tbTrazabilidad.Text = Excepcion.Trazabilidad()
    End Sub

    Private Sub btnTrazabilidad_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnTrazabilidad.Click
        Dim vTrazabilidad As New vnaExTrazabilidad
        vTrazabilidad.Rastreo = Excepcion.Rastreo
        vTrazabilidad.ShowDialog()
    End Sub

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Me.Close()
    End Sub

    Private Sub ucTitulo_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            MsgBox("vnaExExcepcion: " & ex.Message)
        End Try
    End Sub
End Class
