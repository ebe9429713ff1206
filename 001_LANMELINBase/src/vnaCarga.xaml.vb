Imports LANMELIN.Base.NucleoLANMELIN

''' <summary>
''' Runs the tasks queued in Proceso once the window is shown, shows each status the process
''' reports and closes when it ends. Both events arrive on worker threads; CargaVentana.Estado
''' and the close go through the Dispatcher.
''' </summary>
Public Class vnaCarga

    Public WithEvents Proceso As New lanmelinProceso

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Proceso.EjecutarProceso()
    End Sub

    Private Sub Proceso_EstadoCambio() Handles Proceso.EstadoCambio
        ucCarga.Estado = Proceso.Estado
    End Sub

    Private Sub Proceso_Termino() Handles Proceso.Termino
        Dispatcher.Invoke(Sub() Me.Close())
    End Sub

    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Try
            Me.Close()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaCarga.ucTitulo_CLick", False, Nothing, False)
        End Try
    End Sub

    Private Sub ucTitulo_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaCarga.ucTitulo_MouseLeftButtonDown", False, Nothing, False)
        End Try
    End Sub
End Class
