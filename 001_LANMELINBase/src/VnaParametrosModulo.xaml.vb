' Dialog that asks the user for a table and one of its columns from `ConexionActual`. Loading
' fills `cmbTabla` from `Tablas`, and choosing a table fills `cmbCampo` from `ColumnasTabla`.
' Aceptar closes the window only when both names exist. Callers read `Tabla`, `Campo` and
' `Cancelado` once it has closed.
Imports LANMELIN.Base.NucleoLANMELIN
Imports LANMELIN.Base.NucleoBaseDatos.BaseDatos

Public Class vnaParametrosModulo

    ''' <summary>
    ''' Starts as `False`; only the title-bar close sets it to `True`.
    ''' </summary>
    Private _Cancelado As Boolean

    Public ReadOnly Property Cancelado() As Boolean
        Get
            Return _Cancelado
        End Get
    End Property
    ''' <summary>
    ''' Returns the combo box's `Text`, which is the displayed `Nombre` or typed text, not the
    ''' `Miembro` selected value.
    ''' </summary>
    Public Property Tabla() As String
        Get
            Return cmbTabla.Text
        End Get
        Set(ByVal value As String)
            cmbTabla.Text = value
        End Set
    End Property
    Public Property Campo() As String
        Get
            Return cmbCampo.Text
        End Get
        Set(ByVal value As String)
            cmbCampo.Text = value
        End Set
    End Property

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        cmbTabla.ItemsSource = ConexionActual.Tablas.DefaultView
        cmbTabla.SelectedValuePath = "Miembro"
        cmbTabla.DisplayMemberPath = "Nombre"
    End Sub

    Private Sub cmbTabla_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cmbTabla.SelectionChanged
        Try
            If IsNothing(cmbTabla.SelectedItem) = False Then

                ' The name comes from the `Nombre` column of the selected row, the same value the
                ' `Text` property later reports.
                Dim aux As String = CType(cmbTabla.SelectedItem, System.Data.DataRowView)("Nombre").ToString
                ' If the table is not confirmed to exist, `cmbCampo` keeps whatever column list it
                ' had before.
                If CType(ConexionActual.TablaExiste(aux), Boolean) = True Then
                    cmbCampo.ItemsSource = ConexionActual.ColumnasTabla(aux).DefaultView
                    cmbCampo.SelectedValuePath = "Miembro"
                    cmbCampo.DisplayMemberPath = "Nombre"

                End If
            End If
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaParametrosModulo.cmbTabla_SelectionChanged", False, Nothing, False)
        End Try
 
    End Sub

    Private Sub ucTitulo_CerrarCLick() Handles ucTitulo.CerrarClick
        _Cancelado = True
        Me.Close()
    End Sub

    Private Sub ucTitulo_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Me.DragMove()
    End Sub
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAceptar.Click
        ' Validation uses the text of both boxes, so typed names are accepted if they exist. On
        ' failure a message appears and the dialog stays open.
        If CType(ConexionActual.TablaExiste(cmbTabla.Text), Boolean) = True Then
            If (ConexionActual.ColumnaTablaExiste(cmbTabla.Text, cmbCampo.Text)) = True Then
                _Cancelado = False
                Me.Close()
            Else
                MsgBox("Debe selecionar un campo de la tabla " & cmbTabla.Text)
            End If

        Else
            MsgBox("Debe seleccionar una tabla que exista en la base de datos.")
        End If
    End Sub
End Class
