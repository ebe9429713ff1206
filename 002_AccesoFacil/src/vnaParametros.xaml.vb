' Edits the parameter list of clsMain.Aplicacion in a data grid whose ItemsSource is that
' collection. Loading fills the parameter-type combo column, applies the stored layout through
' CargarDiseño and refreshes the grid. Rows removed with the Delete command are queued in
' ObjetosPorEliminar. Saving and discarding both go through AplicarDiseñoParametros, with True
' from Guardar and False from Descartar. Each event handler passes its exceptions to
' Excepciones.ProcesarExcepcion, tagged with its own name, instead of letting them escape.
Imports System.Windows
Imports LANMELIN.Base.NucleoLANMELIN
Imports LANMELIN.Base

Public Class vnaParametros

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        Me.dgParametros.ItemsSource = clsMain.Aplicacion.Parametros
    End Sub

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)

        Descartar()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            CargarCombos()
            'Diseño
            clsMain.Aplicacion.CargarDiseño()
            'Refrescar
            Me.dgParametros.Items.Refresh()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaParametros.Window_Loaded", False, Nothing, False)
        End Try
    End Sub

    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Try
            Me.Close()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaParametros.ucTitulo_CLick", False, Nothing, False)
        End Try
    End Sub

    Private Sub ucTitulo_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaParametros.ucTitulo_MouseLeftButtonDown", False, Nothing, False)
        End Try
    End Sub

    Private Sub btnSalir_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnSalir.Click
        Try
            Me.Close()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaParametros.btnSalir_Click", False, Nothing, False)
        End Try
    End Sub

    Private Sub btnGuardar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnGuardar.Click
        Try
            Guardar()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaParametros.btnGuardar_Click", False, Nothing, False)
        Finally
            ' Close sits in Finally so the window closes whether or not saving threw an exception.
            Me.Close()
        End Try

    End Sub

    Private Sub DataGrid_PreviewDeleteCommandHandler(sender As Object, e As System.Windows.Input.ExecutedRoutedEventArgs)
        ' This handles the preview phase, before the grid removes the rows, so SelectedItems still
        ' holds the rows being deleted; the command name is upper-cased so the match ignores case.
        If UCase(TryCast(e.Command, System.Windows.Input.RoutedCommand).Name) = "DELETE" Then
            For Each obj As rtAppParameter In Me.dgParametros.SelectedItems
                clsMain.Aplicacion.ObjetosPorEliminar.Add(obj)
            Next
        End If
    End Sub

    Public Sub CargarCombos()
        'Combos
        Try
            With Me.dgcParametro
                ' The column shows each type's Nombre while the parameter row stores the matching
                ' Clave.
                .ItemsSource = rtAppParameter.TablaTiposAccesoFacil().DefaultView
                .DisplayMemberPath = "Nombre"
                .SelectedValuePath = "Clave"
            End With
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaParametros.CargarCombos", False, Nothing, False)
        End Try
    End Sub

    Private Sub Guardar()

        clsMain.Aplicacion.AplicarDiseñoParametros(True)
    End Sub

    Private Sub Descartar()

        clsMain.Aplicacion.AplicarDiseñoParametros(False)
    End Sub

End Class
