Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Text cleaning, coercion, templates, lists, rows to objects, text files and item data.
''' </summary>
Public Class PruebasCadenas

    ''' <summary>
    ''' The two "N" rows are not adjacent, so the grouping test shows that rows are gathered by
    ''' value, not by position.
    ''' </summary>
    Private Shared Function TablaClientes() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Zona")
        dt.Columns.Add("Cliente")
        dt.Rows.Add("N", "Ana")
        dt.Rows.Add("S", "Beto")
        dt.Rows.Add("N", "Caro")
        Return dt
    End Function

    Private Shared Function ArchivoTemporal(sContenido As String) As String
        Dim sArchivo As String = Path.GetTempFileName()
        File.WriteAllText(sArchivo, sContenido)
        Return sArchivo
    End Function

    <Fact>
    Public Sub LimpiaYEncierraTexto()
        ' RFC drops the hyphen and the space and upper-cases the rest; RazonSocial drops the
        ' commas and the periods of "S.A." and "C.V.".
        Assert.Equal("ABC010101XY1", Cadenas.RFC("abc-010101 xy1"))
        Assert.Equal("Empresa SA de CV", Cadenas.RazonSocial("Empresa, S.A. de C.V."))
        Assert.Equal("abc", Cadenas.SinEspacios(" a b c "))
        Assert.Equal("a b", Cadenas.SinEspaciosAD("  a b  "))
        Assert.Equal("", Cadenas.SinEspaciosAD("   "))
        Assert.Equal("ab", Cadenas.SinSaltos("a" & vbCrLf & "b"))
        Assert.Equal("'x'", Cadenas.CadenaComillaSimple("x"))
        Assert.Equal("'O''Neil'", Cadenas.CadenaComillaSimple("O'Neil"))
        Assert.Equal("""x""", Cadenas.CadenaComillas("x"))
        Assert.Equal("[x]", Cadenas.CadenaCorchetes("x"))
    End Sub

    <Fact>
    Public Sub LogicoValidoSoloAceptaValoresVerdaderos()
        For Each oValor As Object In {"true", " Verdadero ", True, 1, -1, "1"}
            Assert.True(Cadenas.LogicoValido(oValor), CStr(oValor))
        Next
        ' Among numbers only 1 and -1 are true, so 2 is false; If(oValor, "Nothing") keeps the
        ' message readable when the value is Nothing.
        For Each oValor As Object In {Nothing, DBNull.Value, "", "  ", "no", False, 0, 2}
            Assert.False(Cadenas.LogicoValido(oValor), CStr(If(oValor, "Nothing").ToString))
        Next
    End Sub

    <Fact>
    Public Sub NumerosYFechasTomanUnValorSeguro()
        Assert.Equal(0.0, Cadenas.NumeroValido(Nothing))
        Assert.Equal(0.0, Cadenas.NumeroValido(DBNull.Value))
        ' Surrounding spaces are ignored and only the leading digits count, so " 12abc " gives 12.
        Assert.Equal(12.0, Cadenas.NumeroValido(" 12abc "))

        Dim dFecha As New Date(2024, 3, 5, 10, 30, 0)
        Assert.Equal(dFecha, Cadenas.FechaValido(dFecha))
        Assert.Equal(New Date(2024, 3, 5), Cadenas.FechaValido("2024-03-05"))
        ' DBNull gives Date.MinValue, but Nothing, an empty text or an unparsable text give the
        ' current time, hence the five-second tolerance below.
        Assert.Equal(Date.MinValue, Cadenas.FechaValido(DBNull.Value))
        For Each oValor As Object In {Nothing, "", "no es fecha"}
            Assert.True(Math.Abs((Cadenas.FechaValido(oValor) - Now).TotalSeconds) < 5)
        Next
        Assert.Null(Cadenas.FechaValidoBD("no es fecha"))
        Assert.Equal(New Date(2024, 3, 5), Cadenas.FechaValidoBD("2024-03-05"))
    End Sub

    <Fact>
    Public Sub PlantillasSeLlenanConConsultasYFilas()
        Dim dt As DataTable = TablaClientes()
        ' Only the first row fills the template: Ana and N both come from row 0.
        Assert.Equal("Ana en N", Cadenas.ReemplazarConsulta(dt, "[Cliente] en [Zona]"))
        ' The detail form repeats the template once per row, each copy preceded by vbCrLf, so
        ' three rows start with a line break.
        Assert.Equal(vbCrLf & "Ana" & vbCrLf & "Beto" & vbCrLf & "Caro", Cadenas.ReemplazarConsultaDetalle(dt, "[Cliente]"))
        Assert.Equal("", Cadenas.ReemplazarConsulta(dt.Clone, "[Cliente]"))
        Assert.Equal("Hola Ana [Otro:Zona]", NucleoDatos.ProcesarCadena("Hola [Cli:Cliente] [Otro:Zona]", dt.Rows(0), "Cli"))
    End Sub

    <Fact>
    Public Sub PlantillasSeLlenanConXml()
        Dim sArchivo As String = ArchivoTemporal("<Migracion><Tabla Nombre=""Clientes""><Columna Nombre=""ID""/><Columna Nombre=""RFC""/></Tabla></Migracion>")
        Try
            Assert.Equal("Clientes:ID", Cadenas.ReemplazarXML(sArchivo, "[Tabla.Nombre]:[Columna.Nombre]"))
            Assert.Equal(vbCrLf & "Clientes.ID" & vbCrLf & "Clientes.RFC",
                         Cadenas.ReemplazarXMLDetalle(sArchivo, "Tabla", "Columna", "[Tabla.Nombre].[Columna.Nombre]"))
            Assert.Equal("", Cadenas.ReemplazarXMLDetalle(sArchivo, "Tabla", "Columna", "[Columna.Nombre]", False))
            Assert.Equal("[Tabla.Nombre]", Cadenas.ReemplazarXML(sArchivo & ".no", "[Tabla.Nombre]"))
        Finally
            File.Delete(sArchivo)
        End Try
    End Sub

    <Fact>
    Public Sub AgrupacionRepiteSuPlantillaPorValorYSuDetallePorFila()
        ' Trace: N is seen first, so its block is "Z=N", then "Ana;" and "Caro;", each followed by
        ' a newline, and one more newline closes the group; S follows with "Z=S", "Beto;" and its
        ' two newlines.
        Dim oAgrupacion As New NucleoDatos.Agrupacion("Zona", "Zona", "Z=[Zona:Zona]<detail>[Zona:Cliente];</detail>")
        Dim nl As String = Environment.NewLine
        Assert.Equal("Z=NAna;" & nl & "Caro;" & nl & nl & "Z=SBeto;" & nl & nl,
                     oAgrupacion.Resultado(TablaClientes()))
        Dim sPlantilla As String = "<group nombre=""A"" columna=""Zona"">a</group>|<group nombre=""B"" columna=""Zona"">b<group columna=""Cliente"">c</group></group>"
        ' ObtenerAgrupaciones rewrites the template it is passed: each named top-level group
        ' becomes <[gpo]> plus its name.
        Dim lsAgrupaciones As List(Of NucleoDatos.Agrupacion) = NucleoDatos.Agrupacion.ObtenerAgrupaciones(sPlantilla)
        Assert.Equal("<[gpoA]>|<[gpoB]>", sPlantilla)
        ' The unnamed inner group of B becomes B's only sub-group, with template "c", and its
        ' place in B's template is marked with B's placeholder.
        Assert.Equal({"a", "b<[gpoB]>"}, lsAgrupaciones.Select(Function(g) g.Plantilla))
        Assert.Equal("c", lsAgrupaciones(1).SubAgrupaciones.Single.Plantilla)
    End Sub

    <Fact>
    Public Sub DocumentoConAgrupacionSinNombreFallaConSuRastreo()
        ' A top-level group without a name fails, whereas the nested unnamed group above is
        ' accepted; the trail lists methods from where the error arose outward.
        Dim ex = Assert.Throws(Of rtExcepcion)(Function() NucleoDatos.GenerarDocumento("<group columna=""Zona"">x</group>"))
        Assert.Contains("debe tener nombre", ex.Message)
        Assert.Equal({"Agrupacion.ObtenerAgrupaciones", "DocumentoReferenciado.New", "NucleoDatos.GenerarDocumento"}, ex.Rastreo)
    End Sub

    <Fact>
    Public Sub ListasYArreglos()
        Dim dt As DataTable = TablaClientes()
        Assert.Equal("a,b,c", Matrices.ListaDelimitada({"a", "b", "c"}, ","))
        Assert.Equal("", Matrices.ListaDelimitada(New String() {}, ","))
        Assert.Equal("N|Ana", Matrices.ListaDelimitada(dt.Rows(0), "|"))
        Assert.Equal("Ana;Beto;Caro", Matrices.ListaDelimitada(dt, "Cliente", ";"))
        ' Lista keeps empty items: "a;b;;c" gives four entries, and joining them back reproduces
        ' the empty one.
        Dim lLista As List(Of String) = Matrices.Lista("a;b;;c", ";")
        Assert.Equal({"a", "b", "", "c"}, lLista)
        Assert.Equal("a-b--c", Matrices.ListaDelimitada(lLista, "-"))
        Assert.Equal({"a", "b", "", "c"}, Matrices.Arreglo(lLista))
    End Sub

    <Fact>
    Public Sub ListaDeUnaColumnaQueNoExisteFalla()
        ' A missing column raises an rtExcepcion with a fixed message, and a Nothing row fails in
        ' the same way.
        Dim ex = Assert.Throws(Of rtExcepcion)(Function() Matrices.ListaDelimitada(TablaClientes(), "Edad", ","))
        Assert.Equal("No existe la columna establecida, en la tabla establecida.", ex.Message)
        Assert.Throws(Of rtExcepcion)(Function() Matrices.ListaDelimitada(CType(Nothing, DataRow), ","))
    End Sub

    Public Class Registro
        Public Property Nombre As String
        Public Property Cantidad As Integer
        Public Property ID As Long
        Public Property Precio As Double
        Public Property Activo As Boolean
        Public Property Fecha As Date
        ''' <summary>
        ''' No column has this name, so the default "igual" must survive both loads.
        ''' </summary>
        Public Property SinColumna As String = "igual"
    End Class

    <Fact>
    Public Sub FilaLlenaLasPropiedadesDeSuNombre()
        Dim dt As New DataTable
        For Each sColumna In {"Nombre", "Cantidad", "ID", "Precio", "Activo", "Fecha"}
            dt.Columns.Add(sColumna)
        Next
        ' Row 0 is all text, coerced by property type: "12abc" to 12, "7" to 7L, "2.5" to 2.5, "1"
        ' to True and the date text to that day at midnight.
        dt.Rows.Add("Ana", "12abc", "7", "2.5", "1", "2024-03-05")
        ' Row 1 gives each type its empty value: DBNull Nombre becomes "", "" and DBNull become 0,
        ' "x" becomes 0.0, "no" becomes False and a DBNull date becomes Date.MinValue.
        dt.Rows.Add(DBNull.Value, "", DBNull.Value, "x", "no", DBNull.Value)
        Dim oRegistro As New Registro
        Datos.ObjetoRegistro(oRegistro, dt.Rows(0))
        With oRegistro
            Assert.Equal(("Ana", 12, 7L, 2.5, True, New Date(2024, 3, 5), "igual"), (.Nombre, .Cantidad, .ID, .Precio, .Activo, .Fecha, .SinColumna))
        End With
        Datos.ObjetoRegistro(oRegistro, dt.Rows(1))
        With oRegistro
            Assert.Equal(("", 0, 0L, 0.0, False, Date.MinValue), (.Nombre, .Cantidad, .ID, .Precio, .Activo, .Fecha))
        End With
        Dim dtPrecio As New DataTable
        dtPrecio.Columns.Add("Precio", GetType(Double))
        dtPrecio.Rows.Add(3.5)
        ' Under es-ES a comma is the decimal separator, yet a Double column must still load as
        ' 3.5; the culture is restored in Finally so the tests that run after this one see the
        ' original culture.
        Dim oCultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
            Datos.ObjetoRegistro(oRegistro, dtPrecio.Rows(0))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oCultura
        End Try
        Assert.Equal(3.5, oRegistro.Precio)
    End Sub

    <Fact>
    Public Sub FiltroTablaCopiaLasFilasQueCumplen()
        Dim dt As DataTable = TablaClientes()
        Dim dtFiltro As DataTable = Datos.FiltroTabla(dt, "Zona='N'")
        Assert.Equal("Ana;Caro", Matrices.ListaDelimitada(dtFiltro, "Cliente", ";"))
        dtFiltro.Rows(0)("Cliente") = "Otra"
        Assert.Equal("Ana", dt.Rows(0)("Cliente"))
        Assert.Equal(3, Datos.FiltroTabla(dt, "").Rows.Count)
        Assert.Throws(Of rtExcepcion)(Function() Datos.FiltroTabla(dt, "Zona = = 'N'"))
    End Sub

    <Fact>
    Public Sub ArchivoDeTextoSeEscribeYSeLee()
        ' The file starts with 100 bytes, so the test proves that CrearArchivoTexto truncates:
        ' "Año", CR, LF and "fin" take 9 bytes, two of them for ñ, with no byte-order mark in
        ' front.
        Dim sArchivo As String = ArchivoTemporal(New String("x"c, 100))
        Try
            Archivos.CrearArchivoTexto(sArchivo, "Año" & vbCrLf & "fin")
            Assert.Equal({AscW("A"c), &HC3, &HB1, AscW("o"c)}, File.ReadAllBytes(sArchivo).Take(4).Select(Function(b) CInt(b)).ToArray)
            Assert.Equal(9, File.ReadAllBytes(sArchivo).Length)
            Assert.Equal("utf-8", Archivos.Codificacion(sArchivo).WebName)
            Archivos.CrearArchivoTexto(sArchivo, "linea1" & vbCrLf & "linea2")
            Assert.Equal("linea1" & vbCrLf & "linea2", Cadenas.DesdeArchivo(sArchivo))
            ' A UTF-16 file written with its byte-order mark must be told apart from UTF-8.
            File.WriteAllText(sArchivo, "x", Text.Encoding.Unicode)
            Assert.Equal("utf-16", Archivos.Codificacion(sArchivo).WebName)
        Finally
            File.Delete(sArchivo)
        End Try
        ' The file was deleted in the Finally, so reading it now fails with the not-found message.
        Dim ex = Assert.Throws(Of rtExcepcion)(Function() Cadenas.DesdeArchivo(sArchivo))
        Assert.StartsWith("No se encontro el archivo", ex.Message)
    End Sub

    <Fact>
    Public Sub ContrasenaSeEncriptaYSeRecupera()
        ' The ñ checks that the round trip keeps non-ASCII text; text that is not base64 fails
        ' with an rtExcepcion.
        Dim sCifrada As String = Cadenas.Encriptar("Clave ñ 123")
        Assert.NotEqual("Clave ñ 123", sCifrada)
        Assert.Equal("Clave ñ 123", Cadenas.Desencriptar(sCifrada))
        Assert.Throws(Of rtExcepcion)(Function() Cadenas.Desencriptar("no es base64"))
    End Sub

    <Fact>
    Public Sub CarpetasDelAnfitrionSiguenAProgramFiles()
        ' ProgramFiles is pointed at a fresh random folder, so the results depend only on what the
        ' test creates; the variable is restored and the (x86) folder removed in Finally.
        Dim sAnterior As String = Environment.GetEnvironmentVariable("ProgramFiles")
        Dim sProgramas As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim sProgramasX86 As String = sProgramas & " (x86)"
        Try
            Environment.SetEnvironmentVariable("ProgramFiles", sProgramas)
            Dim sInstalacion As String = XEngine.CarpetaInstalacion()
            Assert.StartsWith(sProgramas & Path.DirectorySeparatorChar, sInstalacion)
            Dim sSubcarpeta As String = sInstalacion.Substring(sProgramas.Length + 1)
            Assert.Equal("C:\" & sSubcarpeta, XEngine.CarpetaDatos())
            Dim sInstalacionX86 As String = Path.Combine(sProgramasX86, sSubcarpeta)
            ' Once the " (x86)" sibling exists, CarpetaInstalacion prefers it, and CarpetaIconos
            ' follows to its Icons folder.
            Directory.CreateDirectory(sInstalacionX86)
            Assert.Equal(sInstalacionX86, XEngine.CarpetaInstalacion())
            Assert.Equal(Path.Combine(sInstalacionX86, "Icons"), XEngine.CarpetaIconos())
        Finally
            Environment.SetEnvironmentVariable("ProgramFiles", sAnterior)
            If Directory.Exists(sProgramasX86) Then Directory.Delete(sProgramasX86, True)
        End Try
    End Sub

    <Fact>
    Public Sub DatosDeLaPartidaVanYVuelvenDeSuTexto()
        ' Pairs are split on ";" and "=": "basura" has no "=" and is dropped, and "X=1=2" keeps
        ' only "1"; CadenaRetorno rebuilds the text from the parsed columns in order.
        Dim oDatos As New rtDocumentItemData("Folio=15;Serie=A;basura;X=1=2")
        Assert.Equal({"Folio", "Serie", "X"}, oDatos.Datos.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal("1", oDatos.ObtenerValor("X"))
        Assert.Equal("Folio=15;Serie=A;X=1", oDatos.CadenaRetorno())
        ' Reading an absent key fails, and so does a text that repeats a key.
        Assert.Throws(Of rtExcepcion)(Function() oDatos.ObtenerValor("NoExiste"))
        Assert.Throws(Of rtExcepcion)(Function() New rtDocumentItemData("A=1;A=2"))
    End Sub

End Class
