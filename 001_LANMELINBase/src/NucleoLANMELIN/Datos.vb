' Copies DataRow values into an object's same-named public properties by reflection, and copies
' the rows matching a DataTable.Select filter into a new table with the same columns. Both send
' failures to Excepciones.ProcesarExcepcion.
Imports System
Imports System.Reflection
Namespace NucleoLANMELIN
#Region " Datos "
Public Class Datos

    ''' <summary>
    ''' The same object is filled and returned. Only String, Int32, Int64, Double, Boolean and
    ''' DateTime properties are set, and others keep their values.
    ''' </summary>
    Public Shared Function ObjetoRegistro(ByRef oObjeto As Object, drDatos As Data.DataRow)
        Try
            With drDatos
                Dim pinfDestino As Reflection.PropertyInfo() = oObjeto.GetType.GetProperties

                For Each item As PropertyInfo In pinfDestino

                    ' Column lookup ignores case, so a property Nombre matches a column NOMBRE.
                    If .Table.Columns.Contains(item.Name) Then
                        ' A DBNull value becomes "" through ToString.
                        If item.PropertyType.Name = "String" Then item.SetValue(oObjeto, .Item(item.Name).ToString, Nothing)
                        ' Val reads the leading number and stops at other text: "12abc" gives 12,
                        ' "1,234" gives 1, and "" or DBNull gives 0. CInt rounds halves to even,
                        ' so 2.5 gives 2. Numbers are written with the invariant culture, whose "."
                        ' is the separator Val reads, whatever the machine's culture.
                        If item.PropertyType.Name = "Int32" Then item.SetValue(oObjeto, CInt(Val(Convert.ToString(.Item(item.Name), Globalization.CultureInfo.InvariantCulture))), Nothing)
                        If item.PropertyType.Name = "Int64" Then item.SetValue(oObjeto, CLng(Val(Convert.ToString(.Item(item.Name), Globalization.CultureInfo.InvariantCulture))), Nothing)
                        If item.PropertyType.Name = "Double" Then item.SetValue(oObjeto, Val(Convert.ToString(.Item(item.Name), Globalization.CultureInfo.InvariantCulture)), Nothing)
                        If item.PropertyType.Name = "Boolean" Then item.SetValue(oObjeto, Cadenas.LogicoValido(.Item(item.Name).ToString), Nothing)
                        If item.PropertyType.Name = "DateTime" Then item.SetValue(oObjeto, Cadenas.FechaValido(.Item(item.Name)), Nothing)
                    End If
                Next
            End With
            Return oObjeto
        Catch ex As Exception
            ' With default flags ProcesarExcepcion rethrows, so this Return never completes.
            Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Datos.ObjetoRegistro")
        End Try
    End Function

    Public Shared Function FiltroTabla(dtDatos As Data.DataTable, sFiltro As String) As Data.DataTable
        Try
            ' Clone copies only the columns and constraints, giving an empty table of the same
            ' shape.
            Dim dtRespuesta As DataTable = dtDatos.Clone
            ' An empty filter selects every row.
            Dim drItems As DataRow() = dtDatos.Select(sFiltro)
            For Each item As DataRow In drItems
                ' Values are added as new rows because a DataRow can belong to only one table.
                dtRespuesta.Rows.Add(item.ItemArray)
            Next
            Return dtRespuesta
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Datos.FiltroTabla")
        End Try
    End Function
End Class

#End Region

End Namespace
