''' <summary>
''' Convierte un string con algunos datos en una tabla para poder ser usada en reportes.
''' </summary>
''' <remarks>
''' Esta clase es usada actualmente en la extraccion de datos para la impresiones de reportes de Tickets, 
''' el objetivo es extender la utilidad de esta clase conforme se va utilizando. 
''' La idea general del proceso es que un string con algunos datos apave que se conviertan en una tabla, 
''' en realidad se convierte en una tabla con un solo renglon, pero ello sirve para poder usar en combinacion de correspondencia(ex.Word) datos contenidos en la misma.
''' </remarks>
Public Class rtDocumentItemData
    Private _Datos As DataTable
    Public ReadOnly Property Datos() As DataTable
        Get
            Return _Datos
        End Get
    End Property

    ''' <summary>
    ''' Convierte una cadena de datos en una tabla con una sola fila.
    ''' </summary>
    ''' <param name="sDatos">Cadena con los datos en formato NOMBRE1=VALOR1;NOMBRE2=VALOR2;...</param>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByVal sDatos As String)
        Try
            Dim sLista As String()
            Dim sLista2 As String()
            Dim laValores As New List(Of String)

            ' Split returns at least one element even for an empty string, so an empty input
            ' still gets a table.
            sLista = Split(sDatos, ";")

            If sLista.Count > 0 Then
                _Datos = New DataTable
            Else
                Exit Sub
            End If

            For Each sDato As String In sLista

                ' Entries without "=" are skipped. Only the text before a second "=" is kept
                ' as the value, so "A=1=2" gives column A with value "1".
                sLista2 = Split(sDato, "=")

                If sLista2.Length < 2 Then
                    Continue For
                End If

                ' Columns are added as text. A repeated name makes Columns.Add throw, and the
                ' Catch then leaves the table with the earlier columns and no row. An empty
                ' name gets a default name such as "Column1".
                Datos.Columns.Add(sLista2(0))
                laValores.Add(sLista2(1))
            Next
            ' Values were collected in the same order as the columns, so the single row lines
            ' up by position.
            Datos.Rows.Add(laValores.ToArray)
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtDocumentItemData.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Obtiene una cadena con el contenido de la primera fila del la tabla en memoria.
    ''' </summary>
    ''' <returns>Cadena con el contenido de la primera fila del la tabla en memoria.</returns>
    ''' <remarks>
    ''' La cadena de retorno tiene el formato NOMBRE1=VALOR1;NOMBRE2=VALOR2;...
    ''' </remarks>
    Public Function CadenaRetorno() As String
        Try
            ' Only row 0 is written. A missing table, or one with no rows, gives "".
            If IsNothing(_Datos) Then Return ""
            If _Datos.Rows.Count < 1 Then Return ""

            Dim laListadoDatos As New List(Of String)
            For Each rdcDato As DataColumn In _Datos.Columns
                ' Names and values are written without escaping, so a ';' or '=' inside them
                ' would split differently if the result were passed back to New.
                laListadoDatos.Add(String.Format("{0}={1}", rdcDato.ColumnName, Datos.Rows(0).Item(rdcDato.ColumnName).ToString))
            Next


            Return NucleoLANMELIN.Matrices.ListaDelimitada(laListadoDatos, ";")
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtDocumentItemData.CadenaRetorno", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Obtiene un valor del item a partir del nombre de un dato.
    ''' </summary>
    ''' <param name="sColumna">Nombre del valor o columna</param>
    ''' <returns>Valor de la columna</returns>
    ''' <remarks></remarks>
    Public Function ObtenerValor(ByVal sColumna As String) As String
        Try
            ' A missing table, a missing row or an unknown column name throws here and ends in
            ' the Catch instead of returning a value.
            Return _Datos.Rows(0).Item(sColumna).ToString
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtDocumentItemData.CadenaRetorno", False, Nothing, False)
        End Try
    End Function


End Class
