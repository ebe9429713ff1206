' Renders one configurable input described by an rtAppControl and keeps its value in step with the
' shared parameter table. Setting Control calls Dibujar, which shows the widgets for TypeControlID
' (1 text box or static label, 2 list, 3 date picker, 4 check box) and binds the list to the data
' source found by DataID. Incrustar then loads the stored value from the first row of
' aplicacion.tablaparametros, whose columns are named "Ctl:" plus the caption, with an "ID" suffix
' for the list key. Each widget's LostFocus handler writes the value back to every row and to
' _Control.Valor, then raises ValorActualizado.
Imports LANMELIN.Base
Imports LANMELIN.Base.NucleoLANMELIN
Imports LANMELIN.Base.NucleoBaseDatos

''' <summary>
''' Lógica de interacción para ucControl.xaml
''' </summary>
Partial Public Class ucControl
    ''' <summary>
    ''' Raised by each LostFocus handler only after the parameter rows and _Control.Valor have been
    ''' updated.
    ''' </summary>
    Public Event ValorActualizado()

    Private WithEvents _Control As rtAppControl
    ''' <summary>
    ''' Both set in Dibujar; Incrustar's list case reads _Tabla and takes the plain-text path when
    ''' it is still Nothing.
    ''' </summary>
    Private _TablaDatos As rtAppData
    Private _Tabla As DataTable

    ''' <summary>
    ''' The setter redraws at once, so Control must be assigned before Incrustar or the ValorVisible
    ''' getter, which both read _Control.
    ''' </summary>
    Public Property Control As rtAppControl
        Get
            Return _Control
        End Get
        Set(ByVal value As rtAppControl)
            _Control = value
            Dibujar()
        End Set
    End Property

    ''' <summary>
    ''' The setter gives the four input widgets whatever width remains beside the indent, e.g. a
    ''' 300-wide control with value 100 makes each input 200 wide; it relies on ActualWidth, so it
    ''' only works after layout, and the check box is not resized.
    ''' </summary>
    Public Property AnchoSangria As Double
        Get
            Return lblEtiqueta.ActualWidth
        End Get
        Set(ByVal value As Double)
            txtTexto.Width = Me.ActualWidth - value
            cmbLista.Width = Me.ActualWidth - value
            dtpFecha.Width = Me.ActualWidth - value
            lblEstatico.Width = Me.ActualWidth - value
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the widget matching the type; with no date picked it falls back to the
    ''' current time, and the check box yields "1" or "0".
    ''' </summary>
    Public Property ValorVisible As String
        Get
            Select Case _Control.TypeControlID
                Case 1 : Return (txtTexto.Text)
                Case 2 : Return (cmbLista.Text)
                Case 3 : Return (If(IsNothing(dtpFecha.SelectedDate), Now().ToString, dtpFecha.SelectedDate.Value))
                Case 4 : Return (If(chkLogico.IsChecked, 1, 0))
                Case Else : Return Nothing
            End Select
        End Get
        Set(ByVal value As String)
            txtTexto.Text = value
            lblEstatico.Content = value
            cmbLista.Text = value
            dtpFecha.SelectedDate = FechaValido(value)
            chkLogico.IsChecked = LogicoValido(value)
        End Set
    End Property

    ''' <summary>
    ''' The key of the selected list item, taken from the column named by ValueMember in Dibujar.
    ''' </summary>
    Public Property ValorOculto As String
        Get
            Return (cmbLista.SelectedValue)
        End Get
        Set(ByVal value As String)
            cmbLista.SelectedValue = value
        End Set
    End Property

    Public Sub Incrustar()
        Dim Valor As String
        Dim ValorID As String

        Try
            ' With no parameter rows there is nothing to load.
            If aplicacion.tablaparametros.Rows.Count < 1 Then Exit Sub
            ' Reading a missing column throws, which lands in the Catch below.
            Valor = aplicacion.tablaparametros.Rows(0)("Ctl:" & _Control.ControlCaption).ToString
            ValorID = ""
            ' The key column is optional; without it ValorID stays empty.
            If aplicacion.tablaparametros.Columns.Contains("Ctl:" & _Control.ControlCaption & "ID") Then ValorID = aplicacion.tablaparametros.Rows(0)("Ctl:" & _Control.ControlCaption & "ID").ToString

            Select Case _Control.TypeControlID
                Case 1
                    txtTexto.Text = Valor : lblEstatico.Content = Valor

                Case 2
                    ' Both statements after Then belong to the If, so without a key or data only
                    ' the display text is set.
                    If ValorID = "" OrElse IsNothing(_Tabla) Then cmbLista.Text = Valor : Exit Sub
                    ' Finds the data rows whose ValueMember column matches the stored key.
                    Dim Filas As DataRow() = _Tabla.Select(GeneradorSQL.InCondicion(_TablaDatos.ValueMember, ValorID, "", "="))
                    ' The key is selected in both branches; only a row whose display text equals
                    ' Valor exits before the text is overwritten with Valor below.
                    For Each Fila As DataRow In Filas
                        If Fila(_TablaDatos.DisplayMember).ToString = Valor Then
                            cmbLista.SelectedValue = ValorID
                            Exit Sub
                        Else
                            cmbLista.SelectedValue = ValorID
                        End If
                    Next
                    cmbLista.Text = Valor
                Case 3

                    dtpFecha.SelectedDate = FechaValido(Valor)
                    ' Writes the parsed date back to every row and to _Control.Valor so the stored
                    ' form matches the picker.
                    For Each fila As DataRow In aplicacion.tablaparametros.Rows
                        fila("Ctl:" & _Control.ControlCaption) = dtpFecha.SelectedDate
                        _Control.Valor = dtpFecha.SelectedDate.Value
                    Next
                Case 4
                    chkLogico.IsChecked = LogicoValido(Valor)

            End Select

        Catch ex As Exception
            ' Errors go to ProcesarExcepcion with the control caption as context instead of
            ' propagating to the caller.
            ProcesarExcepcion(ex, "ucControl.Incrustar", False, "Control: " & _Control.ControlCaption, False)
        End Try
    End Sub

    Private Sub Dibujar()
        lblEtiqueta.Content = _Control.ControlCaption
        chkLogico.Content = _Control.ControlCaption

        ' Hiding everything first keeps a redraw with a different type from leaving a stale widget
        ' visible.
        lblEstatico.Visibility = Visibility.Hidden
        txtTexto.Visibility = Visibility.Hidden
        cmbLista.Visibility = Visibility.Hidden
        dtpFecha.Visibility = Visibility.Hidden
        chkLogico.Visibility = Visibility.Hidden
        lblEtiqueta.Visibility = Visibility.Hidden

        Select Case _Control.TypeControlID
            Case 1
                lblEtiqueta.Visibility = Visibility.Visible
                ' Style 3 shows the value in a label instead of an editable text box.
                If _Control.ControlStyleID = 3 Then
                    lblEstatico.Visibility = Visibility.Visible
                Else
                    txtTexto.Visibility = Visibility.Visible
                End If
            Case 2
                lblEtiqueta.Visibility = Visibility.Visible
                cmbLista.Visibility = Visibility.Visible
            Case 3
                lblEtiqueta.Visibility = Visibility.Visible
                dtpFecha.Visibility = Visibility.Visible
            Case 4
                chkLogico.Visibility = Visibility.Visible
        End Select

        ' The data source is looked up for every type, so the list is bound whenever DataID
        ' resolves to a table.
        _TablaDatos = aplicacion.TablaDatosID(_Control.DataID)
        If Not IsNothing(_TablaDatos) Then
            _Tabla = _TablaDatos.ObtenerTabla(False)
            If Not IsNothing(_Tabla) Then
                cmbLista.ItemsSource = _Tabla.DefaultView
                cmbLista.DisplayMemberPath = _TablaDatos.DisplayMember
                cmbLista.SelectedValuePath = _TablaDatos.ValueMember
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the multiline dialog on the current value; on cancel nothing changes, otherwise the
    ''' ValorVisible setter copies the text into all widgets.
    ''' </summary>
    Private Sub Editar()
        Dim EdicionTexto As New vnaMultilinea

        EdicionTexto.Texto = Me.ValorVisible
        EdicionTexto.ShowDialog()
        If EdicionTexto.Cancelado Then Exit Sub
        Me.ValorVisible = EdicionTexto.Texto

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if wired in the XAML; it shows the selected item's
    ''' display and key in a message box.
    ''' </summary>
    Private Sub cmbLista_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim fila As DataRowView = cmbLista.SelectedItem
        Dim TablaDatos As rtAppData = aplicacion.TablaDatosID(_Control.DataID)
        If IsNothing(TablaDatos) Then Exit Sub
        Dim Datos As DataTable = TablaDatos.ObtenerTabla(False)
        If IsNothing(Datos) Then Exit Sub

        MsgBox(fila(TablaDatos.DisplayMember) & vbNewLine & fila(TablaDatos.ValueMember))
    End Sub

    Private Sub txtTexto_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles txtTexto.MouseDoubleClick
        Editar()
    End Sub

    Private Sub cmbLista_LostFocus(sender As Object, e As RoutedEventArgs) Handles cmbLista.LostFocus
        Try
            ' Every row receives the same text and key, so all rows stay identical for this
            ' control.
            For Each fila As DataRow In aplicacion.tablaparametros.Rows
                fila("Ctl:" & _Control.ControlCaption) = cmbLista.Text
                fila("Ctl:" & _Control.ControlCaption & "ID") = cmbLista.SelectedValue
                _Control.Valor = cmbLista.SelectedValue
            Next
            RaiseEvent ValorActualizado()
        Catch ex As Exception
            ProcesarExcepcion(ex, "ucControl.cmbLista_LostFocus", False, Nothing, False)
        End Try

    End Sub

    Private Sub txtTexto_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtTexto.LostFocus
        Try
            For Each fila As DataRow In aplicacion.tablaparametros.Rows
                fila("Ctl:" & _Control.ControlCaption) = txtTexto.Text
                _Control.Valor = txtTexto.Text
            Next
            RaiseEvent ValorActualizado()
        Catch ex As Exception
            ProcesarExcepcion(ex, "ucControl.txtTexto_LostFocus", False, Nothing, False)
        End Try

    End Sub

    Private Sub dtpFecha_LostFocus(sender As Object, e As RoutedEventArgs) Handles dtpFecha.LostFocus
        Try
            ' A cleared date is stored as empty.
            For Each fila As DataRow In aplicacion.tablaparametros.Rows
                ' CObj boxes the nullable date so the coalescing If yields DBNull.Value when
                ' nothing is selected.
                fila("Ctl:" & _Control.ControlCaption) = If(CObj(dtpFecha.SelectedDate), DBNull.Value)
                _Control.Valor = dtpFecha.SelectedDate
            Next
            RaiseEvent ValorActualizado()
        Catch ex As Exception
            ProcesarExcepcion(ex, "ucControl.dtpFecha_LostFocus", False, Nothing, False)
        End Try

    End Sub

    Private Sub chkLogico_LostFocus(sender As Object, e As RoutedEventArgs) Handles chkLogico.LostFocus
        Try
            For Each fila As DataRow In aplicacion.tablaparametros.Rows
                ' Stores the nullable Boolean from IsChecked directly, unlike ValorVisible, which
                ' returns 1 or 0.
                fila("Ctl:" & _Control.ControlCaption) = chkLogico.IsChecked
                _Control.Valor = chkLogico.IsChecked
            Next
            RaiseEvent ValorActualizado()
        Catch ex As Exception
            ProcesarExcepcion(ex, "ucControl.chkLogico_LostFocus", False, Nothing, False)
        End Try

    End Sub

End Class
