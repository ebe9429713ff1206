Imports System.IO
Imports LANMELIN.Base.NucleoBaseDatos
Imports LANMELIN.Base.NucleoLANMELIN

Public Class lanmelinProcesadorDatos

#Region " PROPIEDADES "

    Public Property ConjuntoDatos As DataSet

#End Region

#Region " CONSTRUCTOR "

    Public Sub New()
        ConjuntoDatos = New DataSet
    End Sub

    Public Sub New(dsConjuntoDatos As DataSet)
        ConjuntoDatos = dsConjuntoDatos
    End Sub

    ''' <summary>
    ''' The schema is read before the data so the XSD, not inference, fixes the column types. A
    ''' missing file is skipped, leaving the set empty.
    ''' </summary>
    Public Sub New(sArchivoXML As String, Optional sArchivoXSD As String = "")
        ConjuntoDatos = New DataSet
        If File.Exists(sArchivoXSD) Then ConjuntoDatos.ReadXmlSchema(sArchivoXSD)
        If File.Exists(sArchivoXML) Then ConjuntoDatos.ReadXml(sArchivoXML)
    End Sub

#End Region

#Region " METODOS PUBLICOS "

    Public Sub ProcesarBaseDatos(sCampoLlave As String)

        Try
            Dim lContador As Long = 0
            Dim dtValidaciones As DataTable = TablaValidaciones()
            For Each oTabla As DataTable In ConjuntoDatos.Tables
                ' The validations table is not data, and a table with no rows has nothing to push.
                If oTabla Is dtValidaciones OrElse oTabla.Rows.Count = 0 Then Continue For
                Dim oTablaBD As TablaBase = TablaBase.s(oTabla.TableName)
                For Each oColumna As DataColumn In oTabla.Columns
                    oTablaBD.AgregarColumna(oColumna.ColumnName)
                Next

                ' Picks the validation rows whose "tabla" value equals this table's name.
                Dim oValidaciones As DataRow() = dtValidaciones.Select("tabla='" & oTabla.TableName & "'")
                ' With no validation rows this is a zero-length array, so the view gets no filter.
                Dim sFiltro(oValidaciones.Length - 1) As String
                Dim lIndice As Long = 0
                For Each oValidacion As DataRow In oValidaciones
                    ' Filters use only the first row and are unquoted, for example column "id"
                    ' with value 5 gives "id=5".
                    sFiltro(lIndice) = oValidacion("columna") & "=" & oTabla.Rows(0).Item(oValidacion("columna"))
                    lIndice += 1
                Next

                ' A row matching the filters means the record already exists and is updated;
                ' otherwise it is added. Either way it takes the first row's values, as the
                ' filters above do.
                Dim sSentencias As String() = (From oColumna As DataColumn In oTabla.Columns Select GeneradorSQL.InSentencia(oColumna.ColumnName, oTabla.Rows(0).Item(oColumna).ToString, "'")).ToArray
                If oTablaBD.CrearVista(sFiltro, "And").Tabla.Rows.Count > 0 Then
                    oTablaBD.Actualizar(sSentencias, sFiltro, "And")
                Else
                    oTablaBD.Agregar(sSentencias)
                End If
            Next
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "lanmelinProcesadorDatos.ProcesarBaseDatos")
        End Try


    End Sub

    Public Sub ProcesarXML(sArchivo As String)
        Try

        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "lanmelinProcesadorDatos.ProcesarXML")
        End Try
    End Sub

#End Region

#Region " METODOS PRIVADOS "

    Private Function TablaValidaciones() As DataTable
        For Each oTabla As DataTable In ConjuntoDatos.Tables
            ' The name must match exactly, parentheses included; without such a table this returns
            ' Nothing.
            If oTabla.TableName = "(Validaciones)" Then Return oTabla
        Next
        Return Nothing
    End Function

#End Region

End Class
