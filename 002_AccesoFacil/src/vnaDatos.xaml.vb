' Lets the user edit Aplicacion.TablasDatos in a grid whose Tipo and Origen columns are combo
' boxes backed by lookup tables. The constructor binds the grid, and Loaded then fills the combos,
' loads the layout and refreshes the rows. Saving calls AplicarDiseñoDatos(True) and closes the
' window. The closing handler calls AplicarDiseñoDatos(False). Rows deleted from the grid that
' have a positive DataID are queued in Aplicacion.ObjetosPorEliminar.
Imports System.Windows
Imports LANMELIN.Base
Imports LANMELIN.Base.NucleoLANMELIN
Public Class vnaDatos

    Public Sub New()
        InitializeComponent()
        dgDatos.ItemsSource = Aplicacion.TablasDatos
    End Sub
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The combo sources are set before the layout load and refresh, so the redrawn rows
            ' can resolve their stored IDs to display names.
            CargarCombos()
            Aplicacion.CargarDiseño()
            dgDatos.Items.Refresh()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaFunciones.Window_Loaded", False, Nothing, False)
        End Try
    End Sub

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Descartar()
    End Sub

    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Try
            Me.Close()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaDatos.ucTitulo_CLick", False, Nothing, False)
        End Try
    End Sub

    Private Sub ucTitulo_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaDatos.ucTitulo_MouseLeftButtonDown", False, Nothing, False)
        End Try
    End Sub

    Private Sub btnSalir_Click(sender As Object, e As RoutedEventArgs) Handles btnSalir.Click
        Try
            Me.Close()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaDatos.btnSalir_Click", False, Nothing, False)
        End Try
    End Sub
    Private Sub btnGuardar_Click(sender As Object, e As RoutedEventArgs) Handles btnGuardar.Click
        Try
            Guardar()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaDatos.btnGuardar_Click", False, Nothing, False)
        Finally
            ' The window closes in every case, including when Guardar throws and the exception has
            ' already been reported.
            Me.Close()
        End Try
    End Sub
    Private Sub DataGrid_PreviewDeleteCommandHandler(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        Dim command As System.Windows.Input.RoutedCommand = TryCast(e.Command, System.Windows.Input.RoutedCommand)
        ' Any other routed command reaching this handler is ignored.
        If Not UCase(command.Name) = "DELETE" Then
            Return
        End If
        'Validar el eliminar
        For Each itm As rtAppData In dgDatos.SelectedItems
            ' Only rows with a positive DataID are queued for deletion. A row with DataID 0 is not
            ' added. e.Handled is never set, so the grid still removes the rows itself.
            If itm.DataID > 0 Then
                Aplicacion.ObjetosPorEliminar.Add(itm)
            End If
        Next
    End Sub
    Sub CargarCombos()
        Try
            With Me.dgcTipo
                ' Each combo shows the Nombre or DataSource text but writes the ID or DataSourceID
                ' value into the row.
                .ItemsSource = rtAppData.TablaTipos.DefaultView
                .DisplayMemberPath = "Nombre"
                .SelectedValuePath = "ID"
            End With
            With Me.dgcOrigen
                .ItemsSource = rtAppDataSource.TablaOrigenesDatos.DefaultView
                .DisplayMemberPath = "DataSource"
                .SelectedValuePath = "DataSourceID"
            End With
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaDatos.CargarCombos", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Guardar and Descartar differ only in the flag they pass to AplicarDiseñoDatos.
    ''' </summary>
    Private Sub Guardar()
        Aplicacion.AplicarDiseñoDatos(True)
    End Sub
    Private Sub Descartar()
        Aplicacion.AplicarDiseñoDatos(False)
    End Sub
End Class
