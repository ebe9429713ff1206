''' <summary>
''' Functions called by name, the parsing of their text, the error trail, the selected IDs, the
''' designer pick-lists and the runtime objects loaded from their rows.
''' </summary>
Public Class PruebasFunciones

    ''' <summary>
    ''' Builds a one-row table from name, value pairs: Fila("Importe", "21000") has one text column
    ''' Importe holding "21000"; every column is String typed, so loaders must coerce.
    ''' </summary>
    Private Shared Function Fila(ParamArray aColumnasValores() As String) As DataRow
        Dim dt As New DataTable
        For i As Integer = 0 To aColumnasValores.Length - 1 Step 2
            dt.Columns.Add(aColumnasValores(i))
        Next
        Return dt.Rows.Add(Enumerable.Range(0, aColumnasValores.Length \ 2).Select(Function(i) aColumnasValores(i * 2 + 1)).ToArray)
    End Function

    ''' <summary>
    ''' Every column that rtAppFunction reads is present; only the command type and the command text
    ''' vary between tests.
    ''' </summary>
    Private Shared Function FilaFuncion(sTipo As String, sComando As String) As DataRow
        Return Fila("FunctionID", "1", "EventFunctionID", "1", "ExecutionOrder", "1", "Description", "", "FunctionName", "Prueba",
                    "CommandTypeID", sTipo, "Command", sComando, "StoredProcedure", "", "RunOnce", "False")
    End Function

    ''' <summary>
    ''' 21000 uses VEINTIUN before MIL, 31000 splits into TREINTA Y UN, and the cents always show
    ''' two digits over 100: 0.5 gives 50/100 and whole amounts 00/100.
    ''' </summary>
    <Theory>
    <InlineData("1234567.5", "UN MILLON DOSCIENTOS TREINTA Y CUATRO MIL QUINIENTOS SESENTA Y SIETE PESOS 50/100 M.N")>
    <InlineData("1000", "MIL PESOS 00/100 M.N")>
    <InlineData("11000", "ONCE MIL PESOS 00/100 M.N")>
    <InlineData("21000", "VEINTIUN MIL PESOS 00/100 M.N")>
    <InlineData("31000", "TREINTA Y UN MIL PESOS 00/100 M.N")>
    <InlineData("101000", "CIENTO UN MIL PESOS 00/100 M.N")>
    <InlineData("0.5", "CERO PESOS 50/100 M.N")>
    Public Sub ImporteEnLetras(sCifra As String, sLetras As String)
        Assert.Equal(sLetras, New FuncionesLANMELIN().ImporteLetras(sCifra))
    End Sub

    <Fact>
    Public Sub FuncionSeLlamaPorSuNombreConLosValoresDeLaFila()
        ' The command names a FuncionesLANMELIN method; [AccesoFacil:Importe] is filled from the
        ' row given to EjecutarFuncion, so the method receives "21000".
        Dim oFuncion As New rtAppFunction(Nothing, FilaFuncion("4", "ImporteLetras([AccesoFacil:Importe])"))
        Assert.Equal("VEINTIUN MIL PESOS 00/100 M.N", oFuncion.EjecutarFuncion(Fila("Importe", "21000")))
        Assert.Equal(("Ejecución Correcta", CInt(rtAppFunction.EstadoEjecucion.Correcto), "Valid"), (oFuncion.Resultado, oFuncion.Estado, oFuncion.IconoEstado))
    End Sub

    <Fact>
    Public Sub FuncionQueFallaQuedaConErrorSinLanzarlo()
        Dim oFuncion As New rtAppFunction(Nothing, FilaFuncion("3", "MensajeSiEs([AccesoFacil:Serie],A|C,Serie cerrada)"))
        ' MensajeSiEs throws for C, which is in A|C; EjecutarFuncion catches the error, returns
        ' Nothing and records the message and the ConError state.
        Assert.Null(oFuncion.EjecutarFuncion(Fila("Serie", "C")))
        Assert.Equal(CInt(EnumEstadoEvento.ConError), oFuncion.Estado)
        Assert.StartsWith("Serie cerrada", oFuncion.Resultado)
        ' An unknown command type does not throw either; it reports "No implementado" with the
        ' Cancelled icon.
        oFuncion.CommandTypeID = 9
        oFuncion.EjecutarFuncion(Fila("Serie", "B"))
        Assert.StartsWith("No implementado", oFuncion.Resultado)
        Assert.Equal("Cancelled", oFuncion.IconoEstado)
    End Sub

    <Fact>
    Public Sub FuncionesPurasPorNombre()
        Dim oFunciones As New FuncionesLANMELIN
        ' MensajeSiEs returns True when the value is outside the |-separated list and throws its
        ' message when the value is inside it.
        Assert.True(oFunciones.MensajeSiEs("B", "A|C", "Serie cerrada"))
        Dim ex = Assert.Throws(Of rtExcepcion)(Function() oFunciones.MensajeSiEs("C", "A|C", "Serie cerrada"))
        Assert.Equal("Serie cerrada", ex.Message)
        ' CallByName reaches a method whose name contains ñ; it returns the two-digit current
        ' year.
        Assert.Equal(Format(Now, "yy"), CallByName(oFunciones, "AñoActualYY", CallType.Method))
    End Sub

    <Fact>
    Public Sub TextoDeLaFuncionSeSeparaEnNombreYArgumentos()
        ' Only top-level commas split arguments: the comma inside Igual(a,b) and the one inside
        ' the quotes stay put, and the quotes are kept in the argument text.
        Dim oFuncion As New NucleoDatos.Funcion("Si(Igual(a,b),'x, y')")
        Assert.Equal("Si", oFuncion.Nombre)
        Assert.Equal(New Object() {"Igual(a,b)", "'x, y'"}, oFuncion.ObtenerArgumentos())
        ' A nested call is parsed into the argument's Funciones, so Igual and its two arguments
        ' are reachable from the outer Si.
        Dim oAnidada As NucleoDatos.Funcion = oFuncion.Argumentos(0).Funciones.Single
        Assert.Equal(("Igual", "a", "b"), (oAnidada.Nombre, oAnidada.ObtenerArgumentos(0), oAnidada.ObtenerArgumentos(1)))
        Assert.Empty(New NucleoDatos.Funcion("Hoy()").ObtenerArgumentos())
        Assert.Equal("Si", New NucleoDatos.Argumento("Si(a)").Funciones.Single.Nombre)
    End Sub

    <Fact>
    Public Sub TextoDeLaFuncionSinCerrarFalla()
        ' Parsing happens in the constructor, which fails on an unclosed parenthesis or quote and
        ' quotes the whole text in the message.
        Assert.Equal("se esperaba ) en: Suma(a", Assert.Throws(Of rtExcepcion)(Function() New NucleoDatos.Argumento("Suma(a")).Message)
        Assert.Equal("se esperaba "" o ' en: Suma('a", Assert.Throws(Of rtExcepcion)(Function() New NucleoDatos.Argumento("Suma('a")).Message)
    End Sub

    <Fact>
    Public Sub ExcepcionSeEnvuelveYAcumulaSuRastreo()
        ' A plain exception is wrapped: its message is kept, and both Origen and Deteccion take
        ' the first method name.
        Dim exPrimera = Assert.Throws(Of rtExcepcion)(Function() Excepciones.ProcesarExcepcion(New InvalidOperationException("falla"), "A"))
        Assert.Equal(("falla", "A", "A"), (exPrimera.Message, exPrimera.Origen, exPrimera.Deteccion))
        ' An rtExcepcion passed again is rethrown as the same object; Origen stays A, the new
        ' method is appended to the trail, and the fourth argument sets MensajeExtra.
        Dim exSegunda = Assert.Throws(Of rtExcepcion)(Function() Excepciones.ProcesarExcepcion(exPrimera, "B", False, "extra"))
        Assert.Same(exPrimera, exSegunda)
        Assert.Equal(("A", "extra", " >A >B"), (exSegunda.Origen, exSegunda.MensajeExtra, exSegunda.Trazabilidad()))
        ' True as the last argument returns the exception instead of throwing it; an empty extra
        ' message leaves the earlier one in place.
        Dim oDevuelta As rtExcepcion = Excepciones.ProcesarExcepcion(exPrimera, "C", False, "", True)
        Assert.Same(exPrimera, oDevuelta)
        Assert.Equal(("extra", " >A >B >C"), (oDevuelta.MensajeExtra, oDevuelta.Trazabilidad()))
    End Sub

    <Fact>
    Public Sub IdsSeleccionadosSeConviertenEnNumeros()
        ' ObtenerListaIDs is Shared yet reads what was set through oMain, so AllIDs outlives this
        ' instance; the Finally puts the earlier value back for other tests.
        Dim oMain As New xeClsMain
        Dim sAnterior As String = oMain.AllIDs
        Try
            oMain.AllIDs = " 3, 15,8"
            Assert.Equal({3L, 15L, 8L}, xeClsMain.ObtenerListaIDs())
            ' Spaces around items are ignored, an empty item between commas becomes 0, and a text
            ' of only spaces gives no IDs.
            oMain.AllIDs = "5,,7"
            Assert.Equal({5L, 0L, 7L}, xeClsMain.ObtenerListaIDs())
            oMain.AllIDs = " "
            Assert.Empty(xeClsMain.ObtenerListaIDs())
        Finally
            oMain.AllIDs = sAnterior
        End Try
    End Sub

    Private Shared Function Claves(dtTabla As DataTable, sColumna As String) As String()
        Return dtTabla.Rows.Cast(Of DataRow).Select(Function(r) r(sColumna).ToString).ToArray
    End Function

    ''' <summary>
    ''' The designer's pick-lists and the runtime enums are kept in step by number; renumbering
    ''' either side makes this test fail.
    ''' </summary>
    <Fact>
    Public Sub ListasDelDisenadorConcuerdanConLosTiposDelRuntime()
        Assert.Equal({"1", "2", "3", "4"}, Claves(rtAppControl.TablaTipos(), "ID"))
        Assert.Equal("2", CInt(EnumTipoDeControl.TiposEspecificos).ToString)
        Assert.Contains("3", Claves(rtAppControl.TablaEstilos(), "ID"))
        Assert.Equal({"ID", "Nombre"}, rtAppControl.TablaOperaciones().Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        For Each eTipo As rtAppFunction.CommandType In [Enum].GetValues(GetType(rtAppFunction.CommandType))
            Assert.Contains(CInt(eTipo).ToString, Claves(rtAppFunction.TablaTipos(), "ID"))
        Next
        Assert.Equal(CInt(rtAppFunction.CommandType.SQL), CInt(EnumTipoComando.SentenciaSql))
        Assert.Equal({"1", "2", "3"}, Claves(Menus.DataSourceTypeMenu(), "ID"))
        ' In the data source menu, the row whose ID equals the SQL command type is the one named
        ' for SQL instructions.
        Assert.Equal("Instrucción SQL", Menus.DataSourceTypeMenu().Select("ID = '" & CInt(rtAppFunction.CommandType.SQL) & "'").Single()("Nombre"))
        Assert.Equal(CInt(rtAppFunction.EventFunction.OnAccept), CInt(EnumEventoFuncion.FuncionDeGuardado))
        Assert.Equal(CInt(rtAppFunction.EventFunction.OnValidate), CInt(EnumEventoFuncion.FuncionDeValidacion))
        Assert.Contains(CInt(EnumEventoFuncion.FuncionDeValidacion).ToString, Claves(rtAppFunction.TablaEventos(), "ID"))
        Assert.Equal(CInt(rtAppFunction.EstadoEjecucion.ConError), CInt(EnumEstadoEvento.ConError))
        Assert.Contains(CInt(EnumTipoDatoFuente.VisualizacionDeDatos).ToString, Claves(rtAppData.TablaTipos(), "ID"))
        Assert.Equal(CInt(rtAppParameter.ParameterType.Parametro), CInt(EnumTipoParametro.ParametroDeEnteros))
        Dim aClaves As String() = Claves(rtAppParameter.TablaTiposAccesoFacil(), "Clave")
        For Each sClave In {"AppData", "AppUseItemID", "AppModuleID", "AppLightweight", "AppAllowOnlyOneRecord", "AppShowCancel", "AppUserValidationMsg",
                            "AppThrowUserID", "AppThrowModuleID", "AppThrowBusinessEntityID", "AppThrowDepotID", "AppGridHeight", "AppFormWidth", "AppAllowDeleteRows"}
            Assert.Contains(sClave, aClaves)
        Next
    End Sub

    <Fact>
    Public Sub ControlSeCargaDeSuFilaYSuDisenoSeRevierte()
        ' DataID "" loads as 0 through Val and Detailed "True" as True; RevertirDiseño then
        ' overwrites the edited caption and clears the deletion mark.
        Dim oControl As New rtAppControl(Nothing, Fila("ControlID", "4", "PlacingOrder", "2", "ControlCaption", "Fecha", "TypeControlID", "3", "ControlStyleID", "1",
                                                      "DataID", "", "Width", "120", "Format", "d", "Detailed", "True", "OperationID", "1", "Filter", "Zona='N'"))
        With oControl
            Assert.Equal((4L, 2L, "Fecha", 3, 1, 0L, 120.0, "d", True, 1, "Zona='N'"),
                         (.ControlID, .PlacingOrder, .ControlCaption, .TypeControlID, .ControlStyleID, .DataID, .Width, .Format, .Detailed, .OperationID, .Filter))
            .d_ControlCaption = "Otro"
            .d_Eliminado = True
            .RevertirDiseño()
            Assert.Equal(("Fecha", 3, 120.0, True, "Zona='N'", False), (.d_ControlCaption, .d_TypeControlID, .d_Width, .d_Detailed, .d_Filter, .d_Eliminado))
        End With
        Dim iAvisos As Integer = 0
        AddHandler oControl.ValorActualizado, Sub() iAvisos += 1
        ' Assigning the same value twice still raises the event twice.
        oControl.Valor = "x"
        oControl.Valor = "x"
        Assert.Equal(2, iAvisos)
    End Sub

End Class
