#Region "BaseDatos"
Namespace NucleoBaseDatos
''' <summary>
''' Clase para conectarse y realizar operaciones a una Base de Datos
''' </summary>
Public Class TablaBase
    Public Structure Vista
        Public Nombre As String
        Public Tabla As DataTable
        ''' <summary>
        ''' Una Vista de datos no es más que una tabla temporal con acceso a datos de una tabla real, o un conjunto de tablas reales.
        ''' </summary>
        ''' <param name="sNombre">Es un nombre identificador para un conjunto de datos determinado</param>
        ''' <param name="dtTabla">Colección de datos</param>
        Public Sub New(ByVal sNombre As String, ByVal dtTabla As DataTable)
            Try
                Nombre = sNombre
                Tabla = dtTabla
            Catch ex As Exception
                LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.Vista.New", False, Nothing, False)
            End Try
        End Sub
    End Structure
    Public Shared Tablas As New List(Of TablaBase)
    Public Nombre As String
    Public Columnas As List(Of String)
    ''' <summary>
    ''' Tabla : Una tabla es un conjunto de datos organizado en filas y columnas. La intersección de cada fila con cada columna es un registro o dato.
    ''' </summary>
    Public Sub New(ByVal sNombre As String, Optional ByVal bTodo As Boolean = True)
        Try
            Columnas = New List(Of String)
            Nombre = sNombre
            Todo = bTodo
            For Each Tabla As TablaBase In Tablas
                If Tabla.Nombre = sNombre Then
                    Exit Sub
                End If
            Next
            Tablas.Add(Me)
        Catch ex As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.New", False, Nothing, False)
        End Try
    End Sub
    Public Todo As Boolean
    ''' <summary>
    ''' Agrega nuevas columnas a una tabla existente
    ''' </summary>
    ''' <param name="sNombre">Nombre de la columna a agregar</param>
    Public Sub AgregarColumna(ByVal sNombre As String)
        Try
            Columnas.Add(sNombre)
        Catch ex As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.AgregarColumna", False, Nothing, False)
        End Try
    End Sub
    ''' <summary>
    '''  Agrega nuevas columnas a una tabla existente
    ''' </summary>
    ''' <param name="aColumnas">Nombres de las columnas a agregar</param>
    Public Sub AgregarColumnas(ByVal aColumnas() As String)
        Try
            For Each sColumna As String In aColumnas
                Columnas.Add(sColumna)
            Next
        Catch ex As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.AgregarColumna", False, Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Actualiza los datos de una tabla existente. Las instrucciónes SQL se conforman automáticamennte de sentencias asignadas por parámetros
    ''' </summary>
    ''' <param name="aSentencias">Sentencias a actualizar, Ejm. Nombres='valor nuevo'</param>
    ''' <param name="aFiltros">Sentencias a comparar, Ejm. Nombres='valor'</param>
    ''' <param name="sOperadorCondicional">Operadores condicionales admisibles: OR; AND</param>
    Public Sub Actualizar(ByVal aSentencias() As String, ByVal aFiltros() As String, Optional ByVal sOperadorCondicional As String = "Or")
        Dim sError As String = "No se pudo construir la instrucción SQL"
        Try
            ' Copies, so the caller's arrays keep their own text.
            aFiltros = CType(aFiltros.Clone, String())
            aSentencias = CType(aSentencias.Clone, String())
            Dim lContador As Long = 0
            For Each Elemento As String In aFiltros
                aFiltros(lContador) = "[" & Nombre & "]." & Elemento
                lContador += 1
            Next
            lContador = 0
            For Each Elemento As String In aSentencias
                aSentencias(lContador) = "[" & Nombre & "]." & Elemento
                lContador += 1
            Next

            Dim sUPDATE As String = GeneradorSQL.InUPDATE(Nombre, aSentencias)
            Dim sWHERE As String = GeneradorSQL.InWHERE(aFiltros, sOperadorCondicional)
            Dim sConstruccionInstruccion As String = GeneradorSQL.ConsultaActualizacion(sUPDATE, sWHERE)
            sError = "Instruccion: " & sConstruccionInstruccion
            ConexionActual.Comando(sConstruccionInstruccion, New String() {}, CommandType.Text).ExecuteNonQuery()
        Catch ex As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.Actualizar", False, sError, False)
        End Try
    End Sub
    ''' <summary>
    ''' Inserta registros a una tabla existente. La(s) instrucción(es) SQL se conforma(n) automáticamennte de sentencias asignadas por parámetros
    ''' </summary>
    ''' <param name="aSentencias">Sentencias a agregar, Ejm. Nombres='valor nuevo'</param>
    Public Sub Agregar(ByVal aSentencias() As String)
        Dim sError As String = "No se pudo construir la instrucción SQL"
        Try
            Dim aCampos(aSentencias.Length - 1) As String
            Dim aValor(aSentencias.Length - 1) As String
            Dim lCont As Long = 0
            For Each sSentencia As String In aSentencias
                Dim aSS() As String = sSentencia.Split(New Char() {"="c}, 2)
                If aSS.Length < 2 Then
                    Throw New Exception(sSentencia & " Sentencia no válida.")
                End If
                aCampos(lCont) = aSS(0)
                aValor(lCont) = aSS(1)
                lCont = lCont + 1
            Next
            Dim sINSERT As String = GeneradorSQL.InINSERT(Nombre, aCampos)
            Dim sSELECT As String = GeneradorSQL.InSELECT(aValor)
            Dim sConstruccionInstruccion As String = GeneradorSQL.ConsultaAgregado(sINSERT, sSELECT)
            sError = "Instruccion: " & sConstruccionInstruccion
            ConexionActual.Comando(sConstruccionInstruccion, New String() {}, CommandType.Text).ExecuteNonQuery()
        Catch ex As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.Agregar", False, sError, False)
        End Try
    End Sub
    ''' <summary>
    ''' Elimina registros a una tabla existente, La instrucción SQL se conforma automáticamennte de sentencias asignadas por parámetros
    ''' </summary>
    ''' <param name="aFiltros">Filtros que definen el o los registros que van a ser eliminados, Ejm. Nombres='valor'</param>
    ''' <param name="sOperadorCondicional">Alternativas: "OR", "AND"</param>
    Public Sub Eliminar(ByVal aFiltros() As String, Optional ByVal sOperadorCondicional As String = "Or")
        Dim sError As String = "No se pudo construir la instrucción SQL"
        Try
            Dim sDelete_From As String = GeneradorSQL.InDELETE_FROM(Nombre)
            Dim sWhere As String = GeneradorSQL.InWHERE(aFiltros, sOperadorCondicional)
            Dim sConstruccionInstruccion = GeneradorSQL.ConsultaEliminacion(sDelete_From, sWhere)
            sError = "Instruccion: " & sConstruccionInstruccion
            ConexionActual.Comando(sConstruccionInstruccion, New String() {}, CommandType.Text).ExecuteNonQuery()
        Catch ex As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.Eliminar", False, sError, False)
        End Try
    End Sub
    ''' <summary>
    ''' Busca el último registro insertado en una tabla
    ''' </summary>
    ''' <param name="sCampo">Nombre del campo a buscar</param>
    Public Function UltimoID(ByVal sCampo As String) As Long
        Try
            Dim sConsulta As String = String.Format("SELECT MAX({0}) FROM {1}", sCampo, Nombre)
            Return CLng(ConexionActual.Comando(sConsulta, New String() {}, CommandType.Text).ExecuteScalar.ToString)
        Catch ex As Exception
            Return LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.UltimoID", False, Nothing, False)
        End Try
    End Function
    ''' <summary>
    ''' Muestra el valor de una determinada columna
    ''' </summary>
    ''' <param name="aFiltros">Filtros que definen el o los registros que van a ser consultados</param>
    ''' <param name="sCampo">Columna que va ser visualizada</param>
    Public Function Buscar(ByVal aFiltros() As String, ByVal sCampo As String, Optional ByVal sOperadorCondicional As String = "OR") As String
        Try
            Dim sSELECT_FROM As String = GeneradorSQL.InSELECT_FROM(Nombre, New String() {sCampo})
            Dim sWhere As String = GeneradorSQL.InWHERE(aFiltros, sOperadorCondicional)
            Dim sConstruccionInstruccion As String = GeneradorSQL.ConsultaSeleccion(sSELECT_FROM, sWhere)
            If ConexionActual.Comando(sConstruccionInstruccion, New String() {}, CommandType.Text).ExecuteScalar Is Nothing Then
                Return ""
            End If
            Return ConexionActual.Comando(sConstruccionInstruccion, New String() {}, CommandType.Text).ExecuteScalar.ToString
        Catch ex As Exception
            Return LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.Buscar", False, Nothing, False)
        End Try
    End Function
    ''' <summary>
    ''' Muestra una lista con los valores de una determinada columna
    ''' </summary>
    ''' <param name="aFiltros">Filtros que definen el o los registros que van a ser jalados</param>
    ''' <param name="sCampo">Columna que va ser visualizada</param>
    ''' <param name="sOperadorCondicional">Alternativas: "OR", "AND"</param>
    Public Function ListaColumna(ByVal aFiltros() As String, ByVal sCampo As String, Optional ByVal sOperadorCondicional As String = "OR") As List(Of String)
        Try
            Dim Lista As New List(Of String)
            Dim dt As DataTable = CrearVista(aFiltros, sOperadorCondicional).Tabla
            For Each dr As DataRow In dt.Rows
                Lista.Add(dr.Item(sCampo).ToString)
            Next
            Return Lista
        Catch ex As Exception
            Return LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.ListaColumna", False, Nothing, False)
        End Try
    End Function
    ''' <summary>
    ''' Filtra los registros existentes
    ''' </summary>
    ''' <param name="aFiltros">Filtros que definen los registros a buscar</param>
    ''' <param name="sOperadorCondicional">Alternativas: "OR", "AND"</param>
    Public Function RegistroExiste(ByVal aFiltros() As String, Optional ByVal sOperadorCondicional As String = "AND") As Boolean
        Try
            Dim dt As DataTable = CrearVista(aFiltros, sOperadorCondicional).Tabla
            If dt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.RegistroExiste", False, Nothing, False)
        End Try
    End Function
    ''' <summary>
    ''' Obtener un grupo de datos de una determinada tabla. La instrucción SQL se conforma automáticamennte de sentencias asignadas por parámetros
    ''' </summary>
    ''' <param name="aFiltros">Sentencias a comparar, Ejm. Nombres='valor'</param>
    ''' <param name="sOperadorCondicional">Operadores condicionales admisibles: OR; AND</param>
    Public Function CrearVista(ByVal aFiltros() As String, Optional ByVal sOperadorCondicional As String = "Or") As Vista
        Dim sError As String = "No se pudo construir la instrucción SQL"
        Try
            Dim sSELECT_FROM As String = GeneradorSQL.InSELECT_FROM(Nombre)
            Dim sWhere As String = GeneradorSQL.InWHERE(aFiltros, sOperadorCondicional)
            Dim sConstruccionInstruccion As String = GeneradorSQL.ConsultaSeleccion(sSELECT_FROM, sWhere)
            sError = "Instruccion: " & sConstruccionInstruccion
            Dim dt As New DataTable()
            ConexionActual.Adaptador(sConstruccionInstruccion, New String() {}, CommandType.Text).Fill(dt)
            Return New Vista("ConsultaRapida", dt)
        Catch ex As Exception
            Return LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.CrearVista", False, sError, False)
        End Try
    End Function
    ''' <summary>
    ''' Obtener un grupo de datos de una determinada tabla. La instrucción SQL se conforma automáticamennte de sentencias asignadas por parámetros
    ''' </summary>
    ''' <param name="sColumna">Columna de la tabla a la que se le va a comparar el valor de sIDs</param>
    ''' <param name="sIDs">Valores a comparar con la columna</param>
    Public Function CrearVista(ByVal sIDs As String, ByVal sColumna As String) As Vista
        Dim sError As String = "No se pudo construir la instrucción SQL"
        Try
            Dim sSELECT_FROM As String = GeneradorSQL.InSELECT_FROM(Nombre)
            Dim sWhere As String = GeneradorSQL.InWHERE(GeneradorSQL.InCondicionIN(sColumna, sIDs))
            Dim sConstruccionInstruccion As String = GeneradorSQL.ConsultaSeleccion(sSELECT_FROM, sWhere)
            sError = "Instruccion: " & sConstruccionInstruccion
            Dim dt As New DataTable()
            ConexionActual.Adaptador(sConstruccionInstruccion, New String() {}, CommandType.Text).Fill(dt)
            Return New Vista("ConsultaRapida", dt)
        Catch ex As Exception
            Return LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.CrearVista", False, sError, False)
        End Try
    End Function
    ''' <summary>
    ''' Obtener un grupo de datos de una determinada tabla. La instrucción SQL se conforma automáticamennte de sentencias asignadas por parámetros
    ''' </summary>
    Public Function CrearVista() As Vista
        Dim sError As String = "No se pudo construir la instrucción SQL"
        Try
            Dim sSELECT_FROM As String = GeneradorSQL.InSELECT_FROM(Nombre)
            Dim sConstruccionInstruccion As String = GeneradorSQL.ConsultaSeleccion(sSELECT_FROM)
            sError = "Instruccion: " & sConstruccionInstruccion
            Dim dt As New DataTable()
            ConexionActual.Adaptador(sConstruccionInstruccion, New String() {}, CommandType.Text).Fill(dt)
            Return New Vista("ConsultaRapida", dt)
        Catch ex As Exception
            Return LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.CrearVista", False, sError, False)
        End Try
    End Function

    Public Shared Function s(ByVal sNombre As String) As TablaBase
        Try
            If sNombre = "" Then
                Throw New Exception("Para solicitar una tabla debe proporcionar un nombre de tabla.")
            End If
            For Each tabla As TablaBase In Tablas
                If tabla.Nombre = sNombre Then
                    Return tabla
                End If
            Next
            Return New TablaBase(sNombre, True)
        Catch ex As Exception
            Return LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "TablaBase.TablaBase", False, Nothing, False)
        End Try
    End Function
End Class
End Namespace
#End Region
