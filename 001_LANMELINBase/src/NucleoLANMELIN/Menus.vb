' Builds, once, an ID/Nombre table listing three data-source kinds. It keeps the table in shared
' fields, so every later call returns the same table instance.
Imports System
Namespace NucleoLANMELIN
#Region " Menus "
Public Class Menus
    Const ID_PROCEDIMIENTO_ALMACENADO As Integer = 1
    Const ID_INSTRUCCION_SQL As Integer = 2
    Const ID_METODO_LANMELIN As Integer = 3

    Private Shared _EstructuraMenu As Data.DataTable
    Private Shared ReadOnly Property EstructuraMenu As Data.DataTable
        Get
            If Not IsNothing(_EstructuraMenu) Then Return _EstructuraMenu
            _EstructuraMenu = New DataTable
            ' Columns added by name alone are String columns, so IDs are stored as "1", "2" and
            ' "3".
            _EstructuraMenu.Columns.Add("ID")
            _EstructuraMenu.Columns.Add("Nombre")
            Return _EstructuraMenu
        End Get
    End Property

    Private Shared _DataSourceTypeMenu As Data.DataTable
    Public Shared Function DataSourceTypeMenu() As Data.DataTable
        Try
            ' After the first call the cached table is returned, and any changes a caller made to
            ' it remain.
            If Not IsNothing(_DataSourceTypeMenu) Then Return _DataSourceTypeMenu
            ' Clone copies the two columns without rows, so the shared structure table stays
            ' empty.
            _DataSourceTypeMenu = EstructuraMenu.Clone
            _DataSourceTypeMenu.Rows.Add(ID_PROCEDIMIENTO_ALMACENADO, "Procedimiento almacenado")
            _DataSourceTypeMenu.Rows.Add(ID_INSTRUCCION_SQL, "Instrucción SQL")
            _DataSourceTypeMenu.Rows.Add(ID_METODO_LANMELIN, "Método LANMELIN")
            Return _DataSourceTypeMenu
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Menus.DataSourceTypeMenu")
        End Try
    End Function

End Class
#End Region
End Namespace
