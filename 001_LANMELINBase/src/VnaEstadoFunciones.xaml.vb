' Shows the progress of the application's functions while they run. On load it binds the list to
' `FuncionesGuardar`, subscribes to the `EstadoCambio` event of every entry in `Funciones`, and
' starts `Ejecutar` on a background STA thread. Each state change is marshalled to the window's
' dispatcher, which refreshes the list.
Imports System.Threading
Imports LANMELIN.Base.NucleoLANMELIN

Partial Public Class vnaEstadoFunciones

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            ' The items are cleared while `ItemsSource` is still unset, because WPF throws if
            ' `Items` is changed once an `ItemsSource` is in use.
            lbFunciones.Items.Clear()
            lbFunciones.ItemsSource = rtApplication.Aplicacion.FuncionesGuardar
            ' When `ErrorEjecucion` reports an error, the list stays bound, but no handlers are
            ' attached and no execution thread is started.
            If rtApplication.Aplicacion.ErrorEjecucion() Then Return
            For Each fcn In rtApplication.Aplicacion.Funciones
                AddHandler fcn.EstadoCambio, AddressOf Fcn_EstadoCambio
            Next
            Dim thEjecucion As New System.Threading.Thread(AddressOf EjecutarFunciones)
            ' `IsBackground` lets the process end without waiting for `Ejecutar`. STA gives any
            ' code `Ejecutar` runs the single-threaded apartment it may need.
            thEjecucion.IsBackground = True
            thEjecucion.SetApartmentState(System.Threading.ApartmentState.STA)
            thEjecucion.Start()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' This runs on the worker thread, so its exceptions are caught here; an unhandled one would
    ''' end the process.
    ''' </summary>
    Public Sub EjecutarFunciones()
        Try
            rtApplication.Aplicacion.Ejecutar(Nothing)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub Fcn_EstadoCambio()
        Try
            ActualizarItems()
        Catch ex As Exception
            MsgBox("Fcn_EstadoCambio: " & ex.Message)
        End Try

    End Sub
    Private Sub ActualizarItems()
        Try
            ' `Invoke` blocks the caller until the refresh has run on the UI thread. `Refresh`
            ' re-reads every item, so changed states appear without collection-change
            ' notifications.
            Me.Dispatcher.Invoke(New Action(Sub()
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

    ''' <summary>
    ''' `DragMove` needs the left button to be down, which this event guarantees.
    ''' </summary>
    Private Sub ucTitulo_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaEstadoFunciones.ucTitulo_MouseLeftButtonDown", False, Nothing, False)
        End Try
    End Sub


    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub
End Class
