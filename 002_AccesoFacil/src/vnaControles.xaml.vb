' Edits the application's list of controls in a data grid bound to clsMain.Aplicacion.Controles.
' On load it fills the lookup columns, calls CargarDiseño and redraws the grid. Saving calls
' AplicarDiseñoControles(True) and discarding calls it with False. Deleting grid rows queues those
' rows' controls in ObjetosPorEliminar on the same shared application object.
Imports LANMELIN.Base
Imports System.ComponentModel
Imports System.Windows.Input


Public Class vnaControles

    ''' <summary>
    ''' The grid works on the shared Controles collection itself, so row edits change the objects
    ''' held there.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.dgControles.ItemsSource = clsMain.Aplicacion.Controles

    End Sub

    ''' <summary>
    ''' The lookup columns get their sources before CargarDiseño runs, and Items.Refresh then
    ''' redraws the rows against them.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try

            Me.CargarCombos()
            clsMain.Aplicacion.CargarDiseño()
            Me.dgControles.Items.Refresh()

        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaFunciones.Window_Loaded")
        End Try
    End Sub

    ''' <summary>
    ''' Runs Descartar with no condition, so on any close it handles, including the one after
    ''' btnGuardar_Click, AplicarDiseñoControles(False) is called.
    ''' </summary>
    Private Sub Window_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Me.Descartar()
    End Sub

#Region "Eventos de la barra de titulo del formulario"

    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Try
            Me.Close()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaControles.ucTitulo_CLick")
        End Try
    End Sub

    ''' <summary>
    ''' DragMove lets the custom title bar move the window; it throws if the left button is no
    ''' longer down, and the catch absorbs that.
    ''' </summary>
    Private Sub ucTitulo_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaControles.ucTitulo_MouseLeftButtonDown")
        End Try
    End Sub

#End Region

#Region "Eventos de los botones de guardar y salir"

    Private Sub btnSalir_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSalir.Click
        Try
            Me.Close()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaControles.btnSalir_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Close sits in Finally, so the window closes whether Guardar succeeds or raises.
    ''' </summary>
    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnGuardar.Click
        Try
            Me.Guardar()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaControles.btnGuardar_Click")
        Finally
            Me.Close()
        End Try
    End Sub

#End Region

#Region "Funciones para el datagrid"

    ''' <summary>
    ''' Reacts only to the routed command named DELETE, compared upper-cased, and leaves e.Handled
    ''' unset so the command carries on.
    ''' </summary>
    Private Sub DataGrid_PreviewDeleteCommandHandler(ByVal sender As Object, ByVal e As System.Windows.Input.ExecutedRoutedEventArgs)
        If UCase(TryCast(e.Command, RoutedCommand).Name) = "DELETE" Then
            For Each itm As rtAppControl In dgControles.SelectedItems
                ' Rows with ControlID zero or below are not queued; selecting IDs 5 and 0 adds
                ' only the row with ID 5.
                If itm.ControlID > 0 Then
                    clsMain.Aplicacion.ObjetosPorEliminar.Add(itm)
                End If
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The three lookup columns show a Nombre field and store ID, while the data column shows Name
    ''' and stores DataID.
    ''' </summary>
    Public Sub CargarCombos()
        Try
            With Me.dgcTipo
                .ItemsSource = rtAppControl.TablaTipos().DefaultView
                .DisplayMemberPath = "Nombre"
                .SelectedValuePath = "ID"
            End With

            With Me.dgcOperacion
                .ItemsSource = rtAppControl.TablaOperaciones().DefaultView
                .DisplayMemberPath = "Nombre"
                .SelectedValuePath = "ID"
            End With

            With Me.dgcEstilo
                .ItemsSource = rtAppControl.TablaEstilos().DefaultView
                .DisplayMemberPath = "Nombre"
                .SelectedValuePath = "ID"
            End With

            With Me.dgcDatos
                .ItemsSource = clsMain.Aplicacion.TablasDatos
                .DisplayMemberPath = "Name"
                .SelectedValuePath = "DataID"
            End With

        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaControles.CargarCombos")
        End Try
    End Sub

#Region "Funciones para el diseño"


    ''' <summary>
    ''' Guardar and Descartar differ only in the flag: True saves the design, False discards it.
    ''' </summary>
    Private Sub Guardar()
        clsMain.Aplicacion.AplicarDiseñoControles(True)
    End Sub

    Private Sub Descartar()
        clsMain.Aplicacion.AplicarDiseñoControles(False)
    End Sub

#End Region

End Class
