Imports System.Windows.Input
Imports System.ComponentModel
Imports LANMELIN.Base

Public Class vnaFunciones
    Public Sub New()
        'Asignamos el origen de las filas de la grilla
        InitializeComponent()
        ' Set right after InitializeComponent so the grid shows the shared Funciones collection
        ' itself before Loaded runs.
        dgFunciones.ItemsSource = clsMain.Aplicacion.Funciones
    End Sub
    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            'Cargamos los combos
            CargarCombos()
            'Aplicamos el diseño
            clsMain.Aplicacion.CargarDiseño()
            'Refrescamos la grilla
            dgFunciones.Items.Refresh()

        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaFunciones.Window_Loaded", False, Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Every way out (title bar, Salir, Guardar) ends here and the close is never cancelled, so the
    ''' discard runs on each exit.
    ''' </summary>
    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        'Confirmamos si desea descartar los cambios
        Descartar()
    End Sub
    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Try
            'Cerramos la ventana
            Me.Close()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaFunciones.ucTitulo_CLick", False, Nothing, False)
        End Try
    End Sub
    Private Sub ucTitulo_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            'Habilitamos el movimiento de la ventana
            Me.DragMove()

        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaFunciones.ucTitulo_MouseLeftButtonDown", False, Nothing, False)
        End Try
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnSalir.Click
        Try
            'Salimos de la ventana
            Me.Close()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaFunciones.btnSalir_Click", False, Nothing, False)
        End Try
    End Sub

    Private Sub btnGuardar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnGuardar.Click
        Try
            'Guardamos   
            Guardar()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaFunciones.btnGuardar_Click", False, Nothing, False)
        Finally
            ' Runs even when saving fails, and closing goes through Window_Closing, so
            ' AplicarDiseñoFunciones(False) follows every save.
            Me.Close()
        End Try
    End Sub
    ''' <summary>
    ''' PreviewExecuted fires before the grid removes the rows, so SelectedItems still holds the
    ''' rows about to be deleted.
    ''' </summary>
    Private Sub DataGrid_PreviewDeleteCommandHandler(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)

        'Tomamos el comando
        Dim oC As RoutedCommand = TryCast(e.Command, RoutedCommand)
        'Si el comando es borrar elementos verificamos si se puede borrar
        If UCase(oC.Name) = "DELETE" Then
            For Each selItem In dgFunciones.SelectedItems
                Dim oO As rtAppFunction = selItem
                ' Only rows with a positive FunctionID are queued for removal; rows with zero or
                ' less just leave the grid.
                If oO.FunctionID > 0 Then clsMain.Aplicacion.ObjetosPorEliminar.Add(oO)
            Next
        End If
    End Sub
    Sub CargarCombos()
        Try
            'Cargamos el combo de eventos
            With dgcEvento
                ' Cells hold the ID column while showing Nombre.
                .ItemsSource = rtAppFunction.TablaEventos().DefaultView
                .DisplayMemberPath = "Nombre"
                .SelectedValuePath = "ID"
            End With
            'Cargamos el combo de tipos
            With dgcTipo
                .ItemsSource = rtAppFunction.TablaTipos().DefaultView
                .DisplayMemberPath = "Nombre"
                .SelectedValuePath = "ID"
            End With
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaFunciones.CargarCombos", False, Nothing, False)
        End Try
    End Sub
    Private Sub Guardar()
        'Aplicamos el diseño de las propiedades
        clsMain.Aplicacion.AplicarDiseñoFunciones(True)
    End Sub
    Private Sub Descartar()
        'Descartamos el diseño de las propiedades
        clsMain.Aplicacion.AplicarDiseñoFunciones(False)
    End Sub
End Class
