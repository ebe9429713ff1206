Namespace NucleoLANMELIN
    ''' <summary>
    ''' Utilidades comunes para el manejo de variables tipo array y colecciones de objetos.
    ''' </summary>
    ''' <remarks>Esta clase concentra funciones para el manejo de variables de tipo array y colecciones, 
    ''' la finalidad es compartir dicho código entre proyectos basados en Microsoft Visual Basic.</remarks>
    Public Class Matrices
#Region "Variables a Nivel de Clase"
#End Region
#Region "Funciones a Nivel de Clase"
        ''' <summary>
        ''' Proporciona una lista de valores delimitada por un carárter en especial.
        ''' </summary>
        ''' <param name="aArreglo">Arreglo o matriz (de tipo System.String)!</param>
        ''' <param name="cDelimitador">Carácter delimitador.</param>
        ''' <returns>Cadena delimitada.</returns>
        ''' <remarks>Tiene la finalidad de armar una cadena delimitada a partir de una matriz o arreglo.</remarks>
        Public Shared Function ListaDelimitada(aArreglo() As String, cDelimitador As String) As String
            Try
                Dim Resultado As String = ""
                If aArreglo.Length > 0 Then
                    Resultado = aArreglo(0)
                Else
                    Return Resultado
                End If
                For iIndice = 1 To aArreglo.Length - 1
                    Resultado &= cDelimitador & aArreglo(iIndice)
                Next

                Return Resultado
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Matrices.ListaDelimitada", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena delimitada a partir de un DataRow.
        ''' </summary>
        ''' <param name="drRegistro">DataRow en una única colección de columnas.</param>
        ''' <param name="cDelimitador">Carácter delimitador.</param>
        ''' <returns>Cadena delimitada.</returns>
        ''' <remarks>Tiene la finalidad de armar una cadena delimitada a partir de una fila de datos.</remarks>
        Public Shared Function ListaDelimitada(drRegistro As DataRow, cDelimitador As String) As String
            Try
                If IsNothing(drRegistro) Then Throw New Exception("El registro establecido, es un objeto nulo.")
                Dim aCampos() As String = Array.ConvertAll(drRegistro.ItemArray, Function(oCampo) Convert.ToString(oCampo))
                Dim Resultado As String = ""
                If aCampos.Length > 0 Then
                    Resultado = aCampos(0)
                Else
                    Return Resultado
                End If
                For iIndice = 1 To aCampos.Length - 1
                    Resultado &= cDelimitador & aCampos(iIndice)
                Next

                Return Resultado
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Matrices.ListaDelimitada", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena delimitada desde una tabla..
        ''' </summary>
        ''' <param name="dtTabla">Tabla generica.</param>
        ''' <param name="sColumna">Nombre de la columna de donde se va a tomar la información.</param>
        ''' <param name="cDelimitador">Carácter delimitador.</param>
        ''' <returns>Cadena delimitada.</returns>
        ''' <remarks>Tiene la finalidad de armar una cadena delimitada a partir de 
        ''' una columna de datos en particular.</remarks>
        Public Shared Function ListaDelimitada(dtTabla As DataTable, sColumna As String, cDelimitador As String) As String
            Try
                If IsNothing(dtTabla) Then Throw New Exception("La tabla establecida, es un objeto nulo.")
                If Not dtTabla.Columns.Contains(sColumna) Then Throw New Exception("No existe la columna establecida, en la tabla establecida.")
                Dim Resultado As String = ""
                If dtTabla.Rows.Count > 0 Then
                    Resultado = dtTabla.Rows(0).Item(sColumna).ToString
                Else
                    Return Resultado
                End If
                For iIndice = 1 To dtTabla.Rows.Count - 1
                    Resultado &= cDelimitador & dtTabla.Rows(iIndice).Item(sColumna).ToString
                Next

                Return Resultado
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Matrices.ListaDelimitada", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una cadena delimitada a partir de una lista.
        ''' </summary>
        ''' <param name="lLista">Objeto lista de la cual se va a tomar la información.</param>
        ''' <param name="cDelimitador">Carácter delimitador.</param>
        ''' <returns>Cadena delimitada.</returns>
        ''' <remarks>Tiene la finalidad de armar una cadena delimitada a partir de 
        ''' una lista de datos.</remarks>
        Public Shared Function ListaDelimitada(lLista As List(Of String), cDelimitador As String) As String
            Try
                If IsNothing(lLista) Then Throw New Exception("La lista proporcionada, es un objeto nulo.")
                Dim Resultado As String = ""
                If lLista.Count > 0 Then
                    Resultado = lLista(0)
                Else
                    Return Resultado
                End If
                For iIndice = 1 To lLista.Count - 1
                    Resultado &= cDelimitador & lLista(iIndice)
                Next

                Return Resultado
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Matrices.ListaDelimitada", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una colección de tipo string a partir de un arreglo (array).
        ''' </summary>
        ''' <param name="aMatriz">Arreglo o matriz.</param>
        ''' <returns>Colección de tipo string.</returns>
        ''' <remarks>Tiene la finalidad de armar un nuevo objeto de colección de tipo lista (String) a partir de una matriz (de tipo System.String)!</remarks>
        Public Shared Function Lista(aMatriz() As String) As List(Of String)
            Try
                Lista = New List(Of String)
                For Each sValor As String In aMatriz
                    Lista.Add(sValor)
                Next
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Matrices.Lista", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona una colección de tipo string a partir de un arreglo (array).
        ''' </summary>
        ''' <param name="sListaDelimitada">Lista de valores delimitados por un carácter.</param>
        ''' <param name="sDelimitador">Carácter delimitador.</param>
        ''' <returns>Colección de tipo string.</returns>
        ''' <remarks>Tiene la finalidad de armar una colección de tipo string desde una cadena delimitada.</remarks>
        Public Shared Function Lista(sListaDelimitada As String, sDelimitador As String) As List(Of String)
            Try
                Return Lista(Split(sListaDelimitada, sDelimitador))
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Matrices.Lista", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Proporciona un Arreglo en base a una colección de tipo String (generica.String == List(Of String)).
        ''' </summary>
        ''' <param name="lLista">Objeto que se desea convertir.</param>
        ''' <returns>Arreglo de tipo String (System.String).</returns>
        ''' <remarks>Tiene la finalidad de armar un arreglo de tipo String (System.String) a partir de una colección de tipo lista (String).</remarks>
        Public Shared Function Arreglo(lLista As List(Of String)) As String()
            Try
                Dim aMatriz(lLista.Count - 1) As String
                Dim iIndice As Integer = 0
                For Each sValor As String In lLista
                    aMatriz(iIndice) = sValor
                    iIndice += 1
                Next
                Return aMatriz
            Catch ex As Exception
                Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Matrices.Arreglo", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Despliega un listado de tipo arreglo (array) con un formato de visualización óptimo.
        ''' </summary>
        ''' <param name="ieDatos">Datos a desplegar.</param>
        ''' <remarks>Este método despliega un listado de tipo arreglo (array) con un formato de visualización óptimo,
        ''' para su lectura en pantalla.</remarks>
        Public Shared Sub Mostrar(ieDatos As IEnumerable)
            Try
                Dim Matrices As New vnaMatricesMostrar
                Matrices.Datos = ieDatos
                Matrices.ShowDialog()
            Catch ex As Exception
                Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Matrices.Mostrar", False, Nothing, False)
            End Try
        End Sub
#End Region
#Region "Funciones a Nivel de Instancia"
#End Region
#Region "Propiedades Publicas"
#End Region
#Region "Metodos Publicos"
#End Region
#Region "Metodos Privados"
#End Region
#Region "Constructor y Destructor"
#End Region
#Region "Eventos"
#End Region
    End Class
End Namespace
