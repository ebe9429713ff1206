' Lists Aplicacion.FuncionesGuardar and runs Aplicacion.Ejecutar on a background STA thread. The
' list is redrawn each time a function in Aplicacion.Funciones raises EstadoCambio. Handlers are
' attached on load and removed on close. If Aplicacion.ErrorEjecucion() reports true, the list is
' shown, but no handlers are attached and nothing runs.
Imports System.Threading
Imports System.Windows
Imports LANMELIN.Base
Imports LANMELIN.Base.NucleoLANMELIN
Public Class vnaEstadoFunciones

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            ' WPF refuses to set ItemsSource while the Items collection still holds entries, so
            ' the list is emptied first.
            lbFunciones.Items.Clear()
            lbFunciones.ItemsSource = Aplicacion.FuncionesGuardar
            If Aplicacion.ErrorEjecucion() Then
                Return
            End If
            For Each Fcn As rtAppFunction In Aplicacion.Funciones
                AddHandler Fcn.EstadoCambio, AddressOf Me.Fcn_EstadoCambio
            Next
            ' The work runs off the UI thread so the window stays responsive. Being a background
            ' thread, it does not keep the process alive once the application exits.
            Dim th As New Thread(AddressOf EjecutarFunciones)
            th.IsBackground = True
            th.SetApartmentState(ApartmentState.STA)
            th.Start()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The status handlers go with the window, so a closed window is no longer refreshed.
    ''' </summary>
    Private Sub Window_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        For Each Fcn As rtAppFunction In Aplicacion.Funciones
            RemoveHandler Fcn.EstadoCambio, AddressOf Me.Fcn_EstadoCambio
        Next
    End Sub
    Public Sub EjecutarFunciones()
        Try
            Aplicacion.Ejecutar(Nothing)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' EstadoCambio is raised on the worker thread, so the refresh has to be marshalled to the UI
    ''' thread.
    ''' </summary>
    Private Sub Fcn_EstadoCambio()
        Try
            ActualizarItems()
        Catch ex As Exception
            MsgBox("Fcn_EstadoCambio: " & ex.Message)
        End Try
    End Sub
    Private Delegate Sub VoidCallback()
    Private Sub ActualizarItems()
        Try
            ' Invoke blocks the worker until the list has been redrawn, so statuses are shown in
            ' the order they change.
            Me.Dispatcher.Invoke(New VoidCallback(Sub()
                                                      lbFunciones.Items.Refresh()
                                                  End Sub))
        Catch ex As Exception
            MsgBox("ActualizarItems: " & ex.Message)
        End Try
    End Sub
    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Try
            Me.Close()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaEstadoFunciones.ucTitulo_CLick", False, Nothing, False)
        End Try
    End Sub

    Private Sub ucTitulo_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaEstadoFunciones.ucTitulo_MouseLeftButtonDown", False, Nothing, False)
        End Try
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As RoutedEventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

End Class
