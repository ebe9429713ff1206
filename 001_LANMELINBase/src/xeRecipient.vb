' Fetches one customer or supplier row for a business entity and serves its columns as strings.
Imports LANMELIN.Base.NucleoBaseDatos
Imports LANMELIN.Base.NucleoLANMELIN

Public Class xeRecipient

#Region "Propiedades"

    Public Property Registro As DataRow

#End Region

#Region "Constructor"

    Public Sub New(ByVal lBusinessEntityID As Long, ByVal lReceiptTypeID As Long)
        Try
            Dim sNombreTabla As String = ""
            ' Receipt type 1 reads orgCustomer and type 2 reads orgSupplier. Any other type leaves
            ' the name empty, so no query runs and Registro stays Nothing.
            Select Case lReceiptTypeID
                Case 1
                    sNombreTabla = "orgCustomer"
                Case 2
                    sNombreTabla = "orgSupplier"
            End Select
            If sNombreTabla <> "" Then
                Dim tConsulta As TablaBase = TablaBase.s(sNombreTabla)
                Dim sFiltros As String = GeneradorSQL.InCondicion("BusinessEntityID", lBusinessEntityID, "", "=")
                Dim tResultado As DataTable = tConsulta.CrearVista({sFiltros}, "Or").Tabla
                ' Only the first matching row is kept, and no match also leaves Registro Nothing.
                If tResultado.Rows.Count > 0 Then Registro = tResultado.Rows(0)
            End If
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "xeRecipient.New", False, Nothing, False)
        End Try
    End Sub

#End Region

#Region "Metodos"

    Public Function ObtenerValor(ByVal sColumna As String) As String
        Try
            ' With Registro Nothing this line throws and the result comes from ProcesarExcepcion,
            ' while a missing column returns an empty string.
            If Registro.Table.Columns.Contains(sColumna) Then
                Return Registro.Item(sColumna).ToString
            End If
            Return ""
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "xeRecipient.ObtenerValor", False, Nothing, False)
        End Try
    End Function

#End Region

End Class
