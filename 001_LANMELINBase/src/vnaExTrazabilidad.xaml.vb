''' <summary>
''' Lists the trail of an rtExcepcion, the first method that reported it first.
''' </summary>
Public Class vnaExTrazabilidad

    ''' <summary>
    ''' Must be set before the window loads; it is read only in Window_Loaded.
    ''' </summary>
    Public Property Rastreo As List(Of String)

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ucTitulo.Titulo = "Trazabilidad"
        lbRastreo.ItemsSource = Rastreo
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
            MsgBox("vnaExTrazabilidad: " & ex.Message)
        End Try
    End Sub
End Class
