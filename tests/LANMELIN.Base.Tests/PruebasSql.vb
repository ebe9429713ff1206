Imports LANMELIN.Base.NucleoBaseDatos.GeneradorSQL

''' <summary>
''' SQL text built by GeneradorSQL, TablaBase and their callers, and the connection strings of
''' BaseDatos. No connection is opened: only the type and catalog of BaseDatos.ConexionActual
''' are read.
''' </summary>
Public Class PruebasSql

    ''' <summary>
    ''' Runs with the current connection type unchanged, so no USE prefix appears and a doubled
    ''' apostrophe escapes quotes.
    ''' </summary>
    <Fact>
    Public Sub ArmaConsultasDeAccess()
        ' InCondicion takes the column, the value, the quote and the operator. "x'y" becomes
        ' 'x''y', and B uses "=" without quotes.
        Assert.Equal("SELECT A,B FROM T WHERE [A]='x''y' AND [B]=5",
                     ConsultaSeleccion(InSELECT_FROM("T", {"A", "B"}), InWHERE({InCondicion("A", "x'y", "'", "="), InCondicion("B", "5")}, "AND")))
        Assert.Equal("SELECT * FROM T;", ConsultaSeleccion(InSELECT_FROM("T")))
        ' Only the statement forms built here end in ";", while the SELECT with WHERE and the
        ' DELETE do not.
        Assert.Equal("INSERT INTO T ( [A],[B] )  SELECT 'x',2;", ConsultaAgregado(InINSERT("T", {"[A]", "[B]"}), InSELECT({"'x'", "2"})))
        Assert.Equal("UPDATE T SET [A]=1 WHERE [B]=2;", ConsultaActualizacion(InUPDATE("T", {"[A]=1"}), InWHERE({"[B]=2"})))
        ' When no joiner is given, InWHERE joins the conditions with "Or".
        Assert.Equal("DELETE FROM T WHERE [B]=2 Or [C]=3", ConsultaEliminacion(InDELETE_FROM("T"), InWHERE({"[B]=2", "[C]=3"})))
        Assert.Equal("WHERE ID IN ( 1,2 )", InWHERE(InCondicionIN("ID", "1,2")))
        Assert.Equal("[N] like '%a''b%'", InCondicionLike("N", "a'b"))
        ' An empty quote and the " is " operator turn the value into a null test.
        Assert.Equal("[DeletedOn] is Null", InCondicion("DeletedOn", "Null", "", " is "))
    End Sub

    <Fact>
    Public Sub AsignacionesConComillasSeConcatenanSegunElMotor()
        ' With a quote, InSentencia splits an apostrophe into chr(39) concatenation instead of
        ' doubling it. Without one, the value goes in raw. Nothing becomes ''.
        Assert.Equal("[A]='O' & chr(39) & 'Neil'", InSentencia("A", "O'Neil", "'"))
        Assert.Equal("[A]=O'Neil", InSentencia("A", "O'Neil", ""))
        Assert.Equal("[A]=''", InSentencia("A", Nothing, "'"))
        Dim oAnterior As ConexionBaseDatos = BaseDatos.ConexionActual
        Try
            ' ConexionActual is shared state. Switching it to SQL Server changes the concatenation
            ' to + char(39) and prefixes statements with USE.
            BaseDatos.ConexionActual.Tipo = ConexionBaseDatos.TipoConexion.MSSqlServer
            BaseDatos.ConexionActual.Catalogo = "db"
            Assert.Equal("[A]='O' + char(39) + 'Neil'", InSentencia("A", "O'Neil", "'"))
            ' SELECT writes the catalog bare, while INSERT (below) brackets it as [db].
            Assert.Equal("USE db SELECT * FROM T WHERE [B]=2", ConsultaSeleccion(InSELECT_FROM("T"), InWHERE({"[B]=2"})))
            Assert.Equal("USE [db] INSERT INTO T ( [A] )  SELECT 1;", ConsultaAgregado(InINSERT("T", {"[A]"}), InSELECT({"1"})))
        Finally
            BaseDatos.ConexionActual = oAnterior
        End Try
    End Sub

    ''' <summary>
    ''' Runs the call on a connection of no known type: the instruction is built but never sent,
    ''' and comes back in the error's MensajeExtra.
    ''' </summary>
    Private Shared Function InstruccionSinEnviar(aLlamada As Action) As String
        Dim oAnterior As ConexionBaseDatos = BaseDatos.ConexionActual
        Try
            ' A type value outside the known ones makes the call build the SQL and then throw
            ' instead of sending it.
            BaseDatos.ConexionActual.Tipo = CType(9, ConexionBaseDatos.TipoConexion)
            Return Assert.Throws(Of rtExcepcion)(aLlamada).MensajeExtra
        Finally
            BaseDatos.ConexionActual = oAnterior
        End Try
    End Function

    <Fact>
    Public Sub InstruccionesConservanSusValoresYUnenSusFiltros()
        ' Agregar splits each "[Col]=value" pair into the column list and the SELECT values,
        ' keeping the @ placeholders and the doubled quotes.
        Assert.Equal("Instruccion: INSERT INTO rtAppFunction ( [Command],[Filter] )  SELECT 'UPDATE T SET A=@2 WHERE B=@1','Zona=''N''';",
                     InstruccionSinEnviar(Sub() TablaBase.s("rtAppFunction").Agregar({"[Command]='UPDATE T SET A=@2 WHERE B=@1'", "[Filter]='Zona=''N'''"})))
        ' Existe joins its two key conditions with "And".
        Assert.Equal("Instruccion: SELECT * FROM engModuleParameter WHERE [ModuleID]=3 And [ParameterKey]='Serie'",
                     InstruccionSinEnviar(Sub() xeEngModuleParameter.Existe(3, "Serie")))
        ' The constructor with no key looks up the row with ID 0.
        Assert.Equal("Instruccion: SELECT * FROM engUserMailConfig WHERE [UserMailConfigID]=0",
                     InstruccionSinEnviar(Function() New xeEngUserMailConfig()))
    End Sub

    ''' <summary>
    ''' "(Validaciones)" lists, for each table, the columns to filter on. Vacia has no validations,
    ''' and the one Clientes row yields an unquoted WHERE joined with "And".
    ''' </summary>
    <Fact>
    Public Sub ProcesadorBuscaCadaTablaDeDatosPorTodasSusValidaciones()
        Dim dsDatos As New DataSet
        Dim dtValidaciones As DataTable = dsDatos.Tables.Add("(Validaciones)")
        dtValidaciones.Columns.Add("tabla")
        dtValidaciones.Columns.Add("columna")
        dtValidaciones.Rows.Add("Clientes", "id")
        dtValidaciones.Rows.Add("Clientes", "zona")
        dsDatos.Tables.Add("Vacia").Columns.Add("id")
        Dim dtClientes As DataTable = dsDatos.Tables.Add("Clientes")
        dtClientes.Columns.Add("id")
        dtClientes.Columns.Add("zona")
        dtClientes.Rows.Add("5", "N")
        Assert.Equal("Instruccion: SELECT * FROM Clientes WHERE id=5 And zona=N",
                     InstruccionSinEnviar(Sub() Call New lanmelinProcesadorDatos(dsDatos).ProcesarBaseDatos("id")))
    End Sub

    <Fact>
    Public Sub CadenasDeConexion()
        ' The SQL Server string uses the SQLOLEDB provider, and the Access string uses Jet 4.0
        ' with the file as Data Source.
        Assert.Equal("Provider=SQLOLEDB; Data Source=srv;Initial Catalog=db;User ID=u;Password=p;", BaseDatos.CadenaConexionSql("srv", "db", "u", "p"))
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=datos.mdb", BaseDatos.CadenaConexionAccess("datos.mdb"))
    End Sub

End Class
