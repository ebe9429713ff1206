' Wraps one database connection: an Access file through OLE DB, or SQL Server through SqlClient,
' chosen from the connection string. Through it the code builds commands, data adapters and schema
' lookups. The constructor parses the string into its parts, and Conectar opens the provider
' connection, which GetSchema needs for the existence checks and the Tablas property. Comando
' builds a positional parameter list, Adaptador wraps that command for filling, and ObtenerTabla
' fills a table through it. Vistas, Procedimientos, TablasVistas and Consultas load lazily through
' a separate late-bound ADO connection and ADOX catalog, which ConectarEsquema opens,
' LiberarEsquema reopens during long loops and DesconectarEsquema releases.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Namespace NucleoBaseDatos

#Region "ConexionBaseDatos"
    ''' <summary>
    ''' As a Structure, assignment copies the fields. Copies share the same connection objects, but
    ''' a schema table cached through one copy's property is not seen by a copy made before that
    ''' load.
    ''' </summary>
    Public Structure ConexionBaseDatos
        ''' <summary>
        ''' Backing fields for the lazy properties below. Each stays Nothing until its property is
        ''' first read, and stays Nothing if the load throws before assigning it, so the next read
        ''' tries again.
        ''' </summary>
        Private _Tablas As DataTable
        Private _Vistas As DataTable
        Private _Procedimientos As DataTable
        Private _TablasVistas As DataTable
        Private _Consultas As DataTable
        ''' <summary>
        ''' Kept exactly as given. Access opens with it unchanged, while Conectar rebuilds a
        ''' SqlClient string from the parsed parts for SQL Server.
        ''' </summary>
        Public CadenaConexion As String
        Public Nombre As String
        ''' <summary>
        ''' Set only by the constructor. Every provider-specific branch below reads it.
        ''' </summary>
        Public Tipo As TipoConexion
        Public OrigenDatos As String
        Public Catalogo As String
        Public Usuario As String
        Public Contraseña As String
        ''' <summary>
        ''' Filled from the provider's own GetSchema, so the connection opened by Conectar must be
        ''' open on the first read.
        ''' </summary>
        Public ReadOnly Property Tablas As DataTable
            Get
                If IsNothing(_Tablas) Then CargarTablas()
                Return _Tablas
            End Get
        End Property
        ''' <summary>
        ''' Loaded through ADOX rather than GetSchema so that each row carries the view's SQL text.
        ''' </summary>
        Public ReadOnly Property Vistas As DataTable
            Get
                If IsNothing(_Vistas) Then CargarVistas()
                Return _Vistas
            End Get
        End Property
        Public ReadOnly Property Procedimientos As DataTable
            Get
                If IsNothing(_Procedimientos) Then CargarProcedimientos()
                Return _Procedimientos
            End Get
        End Property
        Public ReadOnly Property TablasVistas As DataTable
            Get
                If IsNothing(_TablasVistas) Then CargarTablasVistas()
                Return _TablasVistas
            End Get
        End Property
        ''' <summary>
        ''' Combines procedures and views in one table; its loader reopens the schema connection
        ''' after every single object.
        ''' </summary>
        Public ReadOnly Property Consultas As DataTable
            Get
                If IsNothing(_Consultas) Then CargarConsultas()
                Return _Consultas
            End Get
        End Property
        ' Enumeradores.
        Public Enum TipoConexion As Integer
            ''' <summary>
            ''' Access is 0, so a structure created without the constructor counts as Access.
            ''' </summary>
            MSAccess = 0
            MSSqlServer
        End Enum
        ' Manejo de la conexión.
        Private ConexionAccess As OleDb.OleDbConnection
        ''' <summary>
        ''' Both connection objects are created in the constructor whatever Tipo is; only the one
        ''' matching Tipo is ever opened.
        ''' </summary>
        Private ConexionSQLServer As SqlClient.SqlConnection
        ''' <summary>
        ''' An empty string throws before any field is set, leaving both connection objects Nothing.
        ''' </summary>
        Public Sub New(ByVal sNombre As String, ByVal sCadenaConexion As String)
            Try ' Se crea una nueva conexión a la base de datos.
                If sCadenaConexion = "" Then
                    Throw New System.Exception("Cadena de conexión vacia.")
                End If
                ConexionAccess = New OleDb.OleDbConnection
                ConexionSQLServer = New SqlClient.SqlConnection
                Nombre = sNombre
                CadenaConexion = sCadenaConexion
                ' Case-sensitive substring test: any string without that exact text, whatever its
                ' provider, is treated as Access.
                If CadenaConexion.Contains("Provider=SQLOLEDB") Then
                    Tipo = TipoConexion.MSSqlServer
                Else
                    Tipo = TipoConexion.MSAccess
                End If
                ' Se listan las llaves de conexión.
                Dim aConexion As List(Of String) = NucleoLANMELIN.Matrices.Lista(sCadenaConexion, ";")
                ' Keys are matched by substring and the prefix is stripped, so "User ID=sa" gives
                ' "sa", and a space after the semicolon survives (" User ID=sa" gives " sa").
                ' Matching is case-sensitive, so "User Id=" is not picked up.
                For Each sLlaveConexion As String In aConexion
                    If sLlaveConexion.Contains("Password=") Then Contraseña = sLlaveConexion.Replace("Password=", "")
                    If sLlaveConexion.Contains("User ID=") Then Usuario = sLlaveConexion.Replace("User ID=", "")
                    If sLlaveConexion.Contains("Data Source=") Then OrigenDatos = sLlaveConexion.Replace("Data Source=", "")
                    If sLlaveConexion.Contains("Initial Catalog=") Then Catalogo = sLlaveConexion.Replace("Initial Catalog=", "")
                Next
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.New", False, Nothing, False)
            End Try
        End Sub
        ''' <summary>
        ''' Builds a Jet OLE DB string from OrigenDatos alone; the function name serves as its
        ''' return variable.
        ''' </summary>
        Private Function CadenaConexionAccess()
            Try
                CadenaConexionAccess = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}", OrigenDatos)
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.CadenaConexionAccess", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Leaves out the Provider key, which SqlConnection does not accept, so the OLE DB style
        ''' CadenaConexion is never handed to SqlClient directly.
        ''' </summary>
        Private Function CadenaConexionSql()
            Try
                CadenaConexionSql = String.Format("Data Source={0};Initial Catalog={1};User ID={2};Password={3};", OrigenDatos, Catalogo, Usuario, Contraseña)
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.CadenaConexionSql", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Produces the OLE DB form that ADO needs for SQL Server. It re-parses CadenaConexion
        ''' instead of reading the public fields, so changes made to Usuario or Catalogo afterwards
        ''' do not reach it.
        ''' </summary>
        Private Function CadenaConexionEsquemaSql()
            Try
                Dim sProveedor As String = "SQLOLEDB.1"
                Dim sCadena As String = "Provider=SQLOLEDB;Data Source={0};Initial Catalog={1};User Id={2};Password={3}"
                Dim sServidor As String = ""
                Dim sCatalogo As String = ""
                Dim sUsuario As String = ""
                Dim sContraseña As String = ""

                ' Se listan las llaves de conexión.
                Dim aConexion As List(Of String) = NucleoLANMELIN.Matrices.Lista(Me.CadenaConexion, ";")
                For Each sLlaveConexion As String In aConexion
                    If sLlaveConexion.Contains("Password=") Then sContraseña = sLlaveConexion.Replace("Password=", "")
                    If sLlaveConexion.Contains("User ID=") Then sUsuario = sLlaveConexion.Replace("User ID=", "")
                    If sLlaveConexion.Contains("Data Source=") Then sServidor = sLlaveConexion.Replace("Data Source=", "")
                    If sLlaveConexion.Contains("Initial Catalog=") Then sCatalogo = sLlaveConexion.Replace("Initial Catalog=", "")
                Next
                CadenaConexionEsquemaSql = String.Format(sCadena, sServidor, sCatalogo, sUsuario, sContraseña)
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.CadenaConexionEsquemaSql", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Late binding through Object lets one ConnectionString and Open pair serve both
        ''' providers. This is the only place ConnectionString is set, so commands and adapters need
        ''' it to have run at least once.
        ''' </summary>
        Public Sub Conectar()
            Try
                Dim oConexion As Object = Nothing
                Dim sCadenaConexion As String = ""
                If Me.Tipo = TipoConexion.MSAccess Then
                    oConexion = ConexionAccess
                    sCadenaConexion = CadenaConexion
                ElseIf Me.Tipo = TipoConexion.MSSqlServer Then
                    oConexion = ConexionSQLServer
                    sCadenaConexion = CadenaConexionSql()
                Else
                    Throw New System.Exception("No se reconoce el tipo de base de datos.")
                End If
                oConexion.ConnectionString = sCadenaConexion
                oConexion.Open()
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.Conectar", False, Nothing, False)
            End Try
        End Sub
        Public Sub Desconectar()
            Try
                If Me.Tipo = TipoConexion.MSSqlServer Then
                    ConexionSQLServer.Close()
                Else
                    ConexionAccess.Close()
                End If
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.Desconectar", False, Nothing, False)
            End Try
        End Sub
        ''' <summary>
        ''' Returns an OleDbCommand or SqlCommand bound to this structure's connection; the caller
        ''' executes it.
        ''' </summary>
        Public Function Comando(ByVal sInstruccionSQL As String, ByVal aParametros() As String, Optional ByVal eTipoComando As CommandType = CommandType.StoredProcedure)
            Try
                Dim sInstruccionSQL_InteroperabilidadTextoAccess As String = sInstruccionSQL
                If eTipoComando = CommandType.Text Then
                    ' For text commands only, the exact words True and False become 1 and 0
                    ' wherever they appear. For example, "WHERE Activo = True" runs as "WHERE
                    ' Activo = 1", while lowercase "true" is left alone.
                    sInstruccionSQL_InteroperabilidadTextoAccess = sInstruccionSQL_InteroperabilidadTextoAccess.Replace("True", 1)
                    sInstruccionSQL_InteroperabilidadTextoAccess = sInstruccionSQL_InteroperabilidadTextoAccess.Replace("False", 0)
                End If
                Dim oCmd As Object
                ' Instruciones de inserción.
                If Me.Tipo = TipoConexion.MSAccess Then
                    oCmd = New OleDb.OleDbCommand(sInstruccionSQL_InteroperabilidadTextoAccess, ConexionAccess)
                ElseIf Me.Tipo = TipoConexion.MSSqlServer Then
                    oCmd = New SqlClient.SqlCommand(sInstruccionSQL_InteroperabilidadTextoAccess, ConexionSQLServer)
                Else
                    Throw New System.Exception("No se reconoce el tipo de base de datos.")
                End If
                oCmd.CommandType = eTipoComando
                ' Parameters are named @1, @2 and so on in array order. OLE DB binds by position,
                ' so for Access the placeholders in the SQL must follow the array order; SQL
                ' Server binds by these names.
                Dim iParametro As Long = 1
                ' aParametros must be an array, since a For Each over Nothing throws; an empty
                ' array adds no parameters, which is what ObtenerTabla passes.
                For Each sParametro As String In aParametros
                    ' An empty string becomes DBNull, so the database receives NULL rather than an
                    ' empty text.
                    Dim oValorParametro As Object = IIf(sParametro <> "", sParametro, DBNull.Value)
                    Dim oParametro As Object = Nothing
                    ' This local shadows the Tipo field, which is why the provider tests in this
                    ' loop use Me.Tipo.
                    Dim Tipo As SqlDbType = SqlDbType.NVarChar
                    ' A value is sent as Date only if IsDate accepts it and it also contains a
                    ' slash or a hyphen. Anything else, numbers included, goes as NVarChar and the
                    ' server converts it.
                    If Me.Tipo = TipoConexion.MSSqlServer AndAlso IsDate(oValorParametro) AndAlso (oValorParametro.ToString.Contains("/") OrElse oValorParametro.ToString.Contains("-")) Then Tipo = SqlDbType.Date
                    If Me.Tipo = TipoConexion.MSAccess Then
                        ' Every Access parameter is a BSTR string, whatever the target column
                        ' type.
                        oParametro = New OleDb.OleDbParameter("@" & iParametro.ToString, OleDb.OleDbType.BSTR)
                        oParametro.Value = oValorParametro
                    ElseIf Me.Tipo = TipoConexion.MSSqlServer Then
                        oParametro = New SqlClient.SqlParameter("@" & iParametro.ToString, Tipo)
                        oParametro.Value = oValorParametro
                    End If
                    oCmd.Parameters.Add(oParametro)
                    iParametro += 1
                Next
                Return oCmd
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.Comando", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Defaults to StoredProcedure, unlike ObtenerTabla, which defaults to Text. Fill on the
        ''' returned adapter opens a closed connection and closes it again, provided Conectar has
        ''' already set its ConnectionString.
        ''' </summary>
        Public Function Adaptador(sInstruccionSQL As String, ByVal aParametros() As String, Optional ByVal eTipoComando As CommandType = CommandType.StoredProcedure)
            Try
                Dim oCmd As Object = Comando(sInstruccionSQL, aParametros, eTipoComando)
                ' Instrucciones de inserción.
                If Me.Tipo = TipoConexion.MSAccess Then
                    Dim oDA As New System.Data.OleDb.OleDbDataAdapter(oCmd)
                    Return oDA
                ElseIf Me.Tipo = TipoConexion.MSSqlServer Then
                    Return New System.Data.SqlClient.SqlDataAdapter(oCmd)
                Else
                    Throw New System.Exception("No se reconoce el tipo de base de datos.")
                End If
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.Adaptador", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Restrictions follow catalog, schema, name and type; only the name is fixed, so a match
        ''' in any schema counts. Declared without a return type, it returns a Boolean on success
        ''' and the handler's result on failure.
        ''' </summary>
        Public Function TablaExiste(ByVal sNombreTabla As String)
            Try
                Dim aRestricciones() As String = New String() {Nothing, Nothing, sNombreTabla, Nothing}
                Dim tbTabla As New DataTable
                If Me.Tipo = TipoConexion.MSSqlServer Then
                    tbTabla = ConexionSQLServer.GetSchema("Tables", aRestricciones)
                Else
                    tbTabla = ConexionAccess.GetSchema("Tables", aRestricciones)
                End If
                Return tbTabla.Rows.Count > 0
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.TablaExiste", False, Nothing, False)
            End Try
        End Function
        Public Function VistaExiste(ByVal sNombreVista As String)
            Try
                ' Views take three restriction values: catalog, schema and view name.
                Dim aRestricciones() As String = New String() {Nothing, Nothing, sNombreVista}
                Dim tbVista As New DataTable
                If Me.Tipo = TipoConexion.MSSqlServer Then
                    tbVista = ConexionSQLServer.GetSchema("Views", aRestricciones)
                Else
                    tbVista = ConexionAccess.GetSchema("Views", aRestricciones)
                End If
                Return tbVista.Rows.Count > 0
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.VistaExiste", False, Nothing, False)
            End Try
        End Function
        Public Function ColumnaTablaExiste(ByVal sNombreTabla As String, ByVal sNombreColumna As String) As Boolean
            Try
                ' The fourth restriction narrows the columns schema to one column name within the
                ' table.
                Dim aRestricciones() As String = New String() {Nothing, Nothing, sNombreTabla, sNombreColumna}
                Dim tbColumna As New DataTable
                If Me.Tipo = TipoConexion.MSSqlServer Then
                    tbColumna = ConexionSQLServer.GetSchema("Columns", aRestricciones)
                Else
                    tbColumna = ConexionAccess.GetSchema("Columns", aRestricciones)
                End If
                Return tbColumna.Rows.Count > 0
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.ColumnaTablaExiste", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Returns a single quote when the column's type is textual or a date, and otherwise an
        ''' empty string, telling a caller whether a value for that column must be quoted in literal
        ''' SQL.
        ''' </summary>
        Public Function ObtenerContextoCampo(ByVal sNombreTabla As String, ByVal sNombreColumna As String) As String
            Try
                Dim aRestricciones() As String = New String() {Nothing, Nothing, sNombreTabla, sNombreColumna}
                Dim tbColumna As New DataTable
                Dim sContextoCampo As String = ""
                Dim sContextoValor As String = ""
                If Me.Tipo = TipoConexion.MSSqlServer Then
                    tbColumna = ConexionSQLServer.GetSchema("Columns", aRestricciones)
                Else
                    tbColumna = ConexionAccess.GetSchema("Columns", aRestricciones)
                End If
                If tbColumna.Rows.Count > 0 Then
                    ' DataRow lookup by column name ignores case, so this also reads the DATA_TYPE
                    ' column of the OLE DB schema.
                    sContextoCampo = tbColumna.Rows(0).Item("data_type").ToString
                    ' Each pattern matches any four consecutive letters from its set. "char",
                    ' "varchar" and "nvarchar" match the first; "date", "datetime" and
                    ' "smalldatetime" match the second. "int", "text" and "time" match neither.
                    ' OLE DB reports DATA_TYPE as a numeric code, whose digits never match, so
                    ' Access columns give "".
                    If Regex.Match(sContextoCampo, "[charCHAR]{4}").Success OrElse Regex.Match(sContextoCampo, "[dateDATE]{4}").Success Then
                        Return "'"
                    End If
                End If
                Return sContextoValor
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.ObtenerContextoCampo", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' The query runs on this connection with the given command type and no parameters.
        ''' </summary>
        Public Function ObtenerTabla(ByVal sInstruccion As String, Optional ByVal ctTipoComando As CommandType = CommandType.Text) As DataTable
            Try
                Dim tbResultado As New DataTable
                ' The empty parameter array means every value has to be written into the statement
                ' text itself.
                Me.Adaptador(sInstruccion, New String() {}, ctTipoComando).Fill(tbResultado)
                Return tbResultado
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.ObtenerTabla", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Returns one row per column: Nombre, plus Miembro counting from 0 in the order the
        ''' provider lists the columns. For example, three columns get 0, 1 and 2.
        ''' </summary>
        Public Function ColumnasTabla(ByVal sNombreTabla As String) As DataTable
            Try
                Dim aRestricciones() As String = New String() {Nothing, Nothing, sNombreTabla, Nothing}
                Dim tbColumna As New DataTable
                If Me.Tipo = TipoConexion.MSSqlServer Then
                    tbColumna = ConexionSQLServer.GetSchema("Columns", aRestricciones)
                Else
                    tbColumna = ConexionAccess.GetSchema("Columns", aRestricciones)
                End If
                Dim tbColumnas As New DataTable With {.TableName = "Columnas"}
                With tbColumnas
                    .Columns.Add("Nombre")
                    .Columns.Add("Miembro")
                    Dim iEsquema As Long = 0
                    For Each drColumna As DataRow In tbColumna.Rows
                        If Me.Tipo = TipoConexion.MSSqlServer Then
                            ' The two branches differ only in the case of the schema column name.
                            .Rows.Add(drColumna("column_name"), iEsquema)
                        Else
                            .Rows.Add(drColumna("COLUMN_NAME"), iEsquema)
                        End If
                        iEsquema += 1
                    Next
                End With
                Return tbColumnas
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.ColumnasTabla", False, Nothing, False)
            End Try

        End Function
        ''' <summary>
        ''' Lists every entry of the Tables schema with no restriction. Each row gets the name, a
        ''' running Miembro from 0, Tipo 1 and an empty DefinicionSQL.
        ''' </summary>
        Private Sub CargarTablas()
            Try
                Dim aRestricciones() As String = New String() {Nothing, Nothing, Nothing, Nothing}
                Dim tbTablas As New DataTable
                If Me.Tipo = TipoConexion.MSSqlServer Then
                    tbTablas = ConexionSQLServer.GetSchema("Tables", aRestricciones)
                Else
                    tbTablas = ConexionAccess.GetSchema("Tables", aRestricciones)
                End If
                _Tablas = New DataTable With {.TableName = "Tablas"}
                With _Tablas

                    ' Especificación Columnas:
                    ' NOMBRE: Nombre de la tabla.
                    ' MIEMBRO: Indica el número de miembro del esquema.
                    ' TIPO: 1=Tabla, 2=Vista, 3=Procedimiento, 4=Tabla y Vista, 5=Agenda, 6=Consultas, 7=Informes.
                    ' DEFINICIONSQL: Código SQL de la tabla/vista.

                    .Columns.Add("Nombre")
                    .Columns.Add("Miembro")
                    .Columns.Add("Tipo")
                    .Columns.Add("DefinicionSQL")

                    Dim iEsquema As Long = 0
                    For Each drTabla As DataRow In tbTablas.Rows
                        ' ToString turns a null name into an empty string instead of storing
                        ' DBNull.
                        .Rows.Add(drTabla("TABLE_NAME").ToString, iEsquema, 1, "")
                        iEsquema += 1
                    Next
                End With
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.CargarTablas", False, Nothing, False)
            End Try
        End Sub
        ''' <summary>
        ''' Reads each view's SQL from Command.CommandText. The Finally block closes the schema
        ''' connection even on failure; if the loop throws partway, _Vistas keeps the rows added so
        ''' far and is not reloaded.
        ''' </summary>
        Private Sub CargarVistas()
            Try
                ' Se utiliza el esquema de la base de datos ya que el archivo Access no tiene visibles las definiciones de las vistas.
                ConectarEsquema()
                _Vistas = New DataTable With {.TableName = "Vistas"}
                With _Vistas

                    ' Especificación Columnas:
                    ' NOMBRE: Nombre de la vista.
                    ' MIEMBRO: Indica el número de miembro del esquema.
                    ' TIPO: 1=Tabla, 2=Vista, 3=Procedimiento, 4=Tabla y Vista, 5=Agenda, 6=Consultas, 7=Informes.
                    ' DEFINICIONSQL: Código SQL de la tabla/vista.

                    .Columns.Add("Nombre")
                    .Columns.Add("Miembro")
                    .Columns.Add("Tipo")
                    .Columns.Add("DefinicionSQL")

                    Dim iEsquema As Long = 0
                    For Each oVista As Object In CatalogoEsquema.Views
                        .Rows.Add(oVista.Name, iEsquema, 2, oVista.Command.CommandText)
                        iEsquema += 1
                        ' Reopens every 200 objects. With 450 views, the connection is reopened
                        ' after the 200th and the 400th.
                        If iEsquema Mod 200 = 0 Then LiberarEsquema()
                    Next

                End With

            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.CargarVistas", False, Nothing, False)
            Finally
                DesconectarEsquema()
            End Try
        End Sub
        ''' <summary>
        ''' Same flow as CargarVistas but over the catalog's procedures, with Tipo 3.
        ''' </summary>
        Private Sub CargarProcedimientos()
            Try
                ' Se utiliza el esquema de la base de datos ya que el archivo Access no tiene visibles las definiciones de las vistas.
                ConectarEsquema()
                _Procedimientos = New DataTable With {.TableName = "Procedimientos"}
                With _Procedimientos

                    ' Especificación Columnas:
                    ' NOMBRE: Nombre de la vista.
                    ' MIEMBRO: Indica el número de miembro del esquema.
                    ' TIPO: 1=Tabla, 2=Vista, 3=Procedimiento, 4=Tabla y Vista, 5=Agenda, 6=Consultas, 7=Informes.
                    ' DEFINICIONSQL: Código SQL de la tabla/vista.

                    .Columns.Add("Nombre")
                    .Columns.Add("Miembro")
                    .Columns.Add("Tipo")
                    .Columns.Add("DefinicionSQL")

                    Dim iEsquema As Long = 0
                    For Each oProcedimiento As Object In CatalogoEsquema.Procedures
                        .Rows.Add(oProcedimiento.Name, iEsquema, 3, oProcedimiento.Command.CommandText)
                        iEsquema += 1
                        If iEsquema Mod 200 = 0 Then LiberarEsquema()
                    Next

                End With

            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.CargarProcedimientos", False, Nothing, False)
            Finally
                DesconectarEsquema()
            End Try
        End Sub
        ''' <summary>
        ''' Tables come first, then views, with Miembro running on across both. Three tables and two
        ''' views give Miembro 0 to 2 with Tipo 1, then 3 and 4 with Tipo 2 and their SQL text.
        ''' </summary>
        Private Sub CargarTablasVistas()
            Try

                ConectarEsquema()
                _TablasVistas = New DataTable With {.TableName = "TablasVistas"}
                With _TablasVistas

                    ' Especificación Columnas:
                    ' NOMBRE: Nombre de la tabla.
                    ' MIEMBRO: Indica el número de miembro del esquema.
                    ' TIPO: 1=Tabla, 2=Vista, 3=Procedimiento, 4=Tabla y Vista, 5=Agenda, 6=Consultas, 7=Informes.
                    ' DEFINICIONSQL: Código SQL de la tabla/vista.

                    .Columns.Add("Nombre")
                    .Columns.Add("Miembro")
                    .Columns.Add("Tipo")
                    .Columns.Add("DefinicionSQL")

                    Dim iEsquema As Long = 0

                    For Each oTabla As Object In CatalogoEsquema.Tables
                        ' ADOX tables carry no SQL text, so DefinicionSQL stays empty for them.
                        .Rows.Add(oTabla.Name, iEsquema, 1, "")
                        iEsquema += 1
                        If iEsquema Mod 200 = 0 Then LiberarEsquema()
                    Next

                    For Each oVista As Object In CatalogoEsquema.Views
                        .Rows.Add(oVista.Name, iEsquema, 2, oVista.Command.CommandText)
                        iEsquema += 1
                        If iEsquema Mod 200 = 0 Then LiberarEsquema()
                    Next

                End With

            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.CargarTablasVistas", False, Nothing, False)
            Finally
                DesconectarEsquema()
            End Try
        End Sub
        Private Sub CargarConsultas()
            Try
                ConectarEsquema()
                _Consultas = New DataTable With {.TableName = "Consultas"}
                ' This goes through the Consultas property, which returns the _Consultas just
                ' assigned instead of loading again.
                With Consultas
                    ' Especificación Columnas:
                    ' NOMBRE: Nombre de la tabla.
                    ' MIEMBRO: Indica el número de miembro del esquema.
                    ' TIPO: 1=Tabla, 2=Vista, 3=Procedimiento, 4=Tabla y Vista, 5=Agenda, 6=Consultas, 7=Informes.
                    ' DEFINICIONSQL: Código SQL de la vista/procedimiento.
                    .Columns.Add("Nombre")
                    .Columns.Add("Miembro")
                    .Columns.Add("Tipo")
                    .Columns.Add("DefinicionSQL")
                    Dim iEsquema As Long = 0
                    ' Se cargan los procedimientos almacenados.
                    For Each oProcedimiento As Object In CatalogoEsquema.Procedures
                        .Rows.Add(oProcedimiento.Name, iEsquema, 3, oProcedimiento.Command.CommandText)
                        iEsquema += 1
                        ' Here the connection is reopened after every object rather than every
                        ' 200, which costs one close and open per procedure and view.
                        LiberarEsquema()
                    Next
                    ' Se cargan las vistas.
                    For Each oVista As Object In CatalogoEsquema.Views
                        .Rows.Add(oVista.Name, iEsquema, 2, oVista.Command.CommandText)
                        iEsquema += 1
                        LiberarEsquema()
                    Next
                End With
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.CargarConsultas", False, Nothing, False)
            Finally
                DesconectarEsquema()
            End Try
        End Sub
        ' Esquemas Access.
        Private ConexionEsquema As Object
        Private CatalogoEsquema As Object
        ''' <summary>
        ''' Linear search by exact name that returns the COM view object, or Nothing when no view
        ''' matches. It also reopens the schema connection every 200 views visited.
        ''' </summary>
        Private Function VistaEsquema(ByVal sNombre As String)
            Try
                Dim iEsquema As Long = 0

                For Each oVista As Object In CatalogoEsquema.Views
                    If oVista.Name = sNombre Then
                        Return oVista
                    End If
                    iEsquema += 1
                    ' Si se leen más de 200 objetos sin limpiar el objeto de conexión al esquema, se arroja la excepción "No hay suficiente memoria en el archivo para completar esta operación".
                    If iEsquema Mod 200 = 0 Then LiberarEsquema()
                Next
                Return Nothing
            Catch ex As Exception
                Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.VistaEsquema", False, Nothing, False)
            End Try
        End Function
        ''' <summary>
        ''' Closes the schema connection and reopens it with the same string, then attaches the
        ''' catalog to it so iteration continues on the fresh connection. It does nothing when no
        ''' schema connection exists.
        ''' </summary>
        Private Sub LiberarEsquema()
            Try
                If Not IsNothing(ConexionEsquema) Then
                    ConexionEsquema.Close()
                    If Me.Tipo = TipoConexion.MSAccess Then
                        ' Access reopens with the stored string; SQL Server uses the OLE DB form
                        ' that ADO can open.
                        ConexionEsquema.Open(CadenaConexion)
                    Else
                        ConexionEsquema.Open(CadenaConexionEsquemaSql)
                    End If
                    CatalogoEsquema.ActiveConnection = ConexionEsquema
                End If
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.LiberarEsquema", False, Nothing, False)
            End Try
        End Sub
        Private Sub ConectarEsquema()
            Try
                ' CreateObject needs the ADO and ADOX COM classes registered on the machine.
                ConexionEsquema = CreateObject("ADODB.Connection")
                CatalogoEsquema = CreateObject("ADOX.Catalog")
                If Me.Tipo = TipoConexion.MSAccess Then
                    ConexionEsquema.Open(CadenaConexion)
                Else
                    ConexionEsquema.Open(CadenaConexionEsquemaSql)
                End If
                ' The catalog is given the connection string rather than ConexionEsquema, so it
                ' opens its own connection until LiberarEsquema first attaches it to
                ' ConexionEsquema.
                CatalogoEsquema.ActiveConnection = CadenaConexion
                ' Waits, pumping Windows Forms messages so the UI keeps responding, until the ADO
                ' State reads 1, the open state. The string from ToString is compared with 1
                ' numerically.
                While ConexionEsquema.State.ToString <> 1
                    System.Windows.Forms.Application.DoEvents()
                End While
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.ConectarEsquema", False, Nothing, False)
            End Try
        End Sub
        ''' <summary>
        ''' The Nothing check lets the Finally blocks call this even when ConectarEsquema failed
        ''' before creating the connection. The catalog reference is dropped before the connection
        ''' is closed.
        ''' </summary>
        Private Sub DesconectarEsquema()
            Try
                If Not IsNothing(ConexionEsquema) Then
                    CatalogoEsquema = Nothing
                    ConexionEsquema.Close()
                    ConexionEsquema = Nothing
                End If
            Catch ex As Exception
                NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "ConexionBaseDatos.DesconectarEsquema", False, Nothing, False)
            End Try
        End Sub

    End Structure
#End Region

End Namespace
