Imports LANMELIN.Base.NucleoLANMELIN

''' <summary>
''' Shows the Datos text in txtDatos; the Aceptar button and the title bar's close button both close
''' the window, and dragging the title bar moves it.
''' </summary>
Public Class vnaCadenasMostrar

    ''' <summary>
    ''' Must be set before the window loads; it is read only in Window_Loaded.
    ''' </summary>
    Public Property Datos As String

    ''' <summary>
    ''' Datos is copied only once, so setting it after the window has loaded changes nothing on
    ''' screen.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        txtDatos.Text = Datos
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAceptar.Click
        Me.Close()
    End Sub

    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Try
            Me.Close()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaCadenasMostrar.ucTitulo_CLick", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' DragMove throws when the left button is no longer pressed; the catch passes that error on to
    ''' ProcesarExcepcion.
    ''' </summary>
    Private Sub ucTitulo_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaCadenasMostrar.ucTitulo_MouseLeftButtonDown", False, Nothing, False)
        End Try
    End Sub
End Class
