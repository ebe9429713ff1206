' Builds the runtime model of one configured application and runs its save and validation
' functions. The constructor records whether the given ID is an AppKey or an AppID, then
' CargarComponentes loads the matching parameter, control, function and data-table rows into typed
' lists, sorted by placing or execution order. CargarDatos turns the loaded IDs and the AppData
' table into TablaParametros, with one row per record and Par:, Ctl: and Fcn: columns whose order
' every row must repeat. EjecutarValidacion and Ejecutar call the functions against those rows and
' write each SQL-statement result back into its Fcn: column, so later functions can use it. The
' shared Aplicacion field is read by EjecutarFunciones, Ejecutar and ValidarProceso, so it must
' point at the working instance before they run. The Diseño region commits or rolls back design
' edits, using ObjetosPorEliminar for the objects removed during editing.
Imports LANMELIN.Base.NucleoLANMELIN
Imports LANMELIN.Base.NucleoBaseDatos

Public Class rtApplication
    Inherits xeEngRibbonControl

    ''' <summary>
    ''' Shared instance that EjecutarFunciones, Ejecutar and ValidarProceso read instead of Me; this
    ''' class never assigns it, so callers must set it before those methods run.
    ''' </summary>
    Public Shared Aplicacion As rtApplication

    ''' <summary>
    ''' Filled by CargarComponentes and sorted by PlacingOrder; this order also fixes the order of
    ''' the Ctl: columns and values in TablaParametros.
    ''' </summary>
    Public Property Controles As List(Of rtAppControl)
    ''' <summary>
    ''' Every loaded function, sorted by ExecutionOrder; ErrorEjecucion scans this list, and each
    ''' named SQL-statement function gets a Fcn: column.
    ''' </summary>
    Public Property Funciones As List(Of rtAppFunction)
    Public Property Parametros As List(Of rtAppParameter)
    Public Property TablasDatos As List(Of rtAppData)
    ''' <summary>
    ''' Holds the same objects that are in Funciones, chosen by EventFunctionID, so a state change
    ''' on one is seen through both lists.
    ''' </summary>
    Public Property FuncionesGuardar As List(Of rtAppFunction)
    Public Property FuncionesValidar As List(Of rtAppFunction)
    ''' <summary>
    ''' Set to True by ValidarProceso once the user answers Yes or no message is configured; while
    ''' it stays False, every call shows the prompt again.
    ''' </summary>
    Public Property ProcesoValidado As Boolean = False
    ''' <summary>
    ''' Built by CargarDatos with one row per record to process; it stays Nothing before CargarDatos
    ''' runs and is not rebuilt in AppLightweight mode.
    ''' </summary>
    Public Property TablaParametros As DataTable
    Public Property ObjetoClsMain As xeClsMain
    ''' <summary>
    ''' Either "AppKey" or "AppID", set in the constructor and used as the column name by
    ''' FiltroAplicacion and SentenciaAplicacion.
    ''' </summary>
    Public Property ColumnaAplicacion As String

    ''' <summary>
    ''' Answer from the last prompt, returned unchanged by later ValidarProceso calls once
    ''' ProcesoValidado is True.
    ''' </summary>
    Private _ProcesoAceptado As Boolean = False

    ''' <summary>
    ''' Worked out again on each read, so creating or deleting the file takes effect without
    ''' reloading the application.
    ''' </summary>
    Public ReadOnly Property EsDepuracion() As Boolean
        Get
            ' Debug mode needs both the dep.rt file in the LANMELIN directory and group ID 1.
            If IO.File.Exists(IO.Path.Combine(DirectorioLANMELIN(), "dep.rt")) AndAlso xeClsMain.IDGrupo = 1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Handler attached to every control's ValorActualizado. When TablaParametros has a LanzarFcn
    ''' column, each row receives the result of the FuncionesLANMELIN method named by AppThrowFcn,
    ''' called late-bound after the row's values are put into the text. A name with no matching
    ''' method fails only at run time and ends in ProcesarExcepcion.
    ''' </summary>
    Public Sub Control_ValorActualizado()
        Try
            'assert se estan lanzando cuando tiene el ThrowFunction
            If TablaParametros IsNot Nothing AndAlso TablaParametros.Columns.Contains("LanzarFcn") Then
                ' AppThrowFcn is read and expanded again for each row, so the same template can
                ' give different calls for different rows.
                For Each row As DataRow In TablaParametros.Rows
                    Dim sFuncion = ObtenerParametroValor("AppThrowFcn")
                    sFuncion = ProcesarCadena(sFuncion, row, "AccesoFacil")
                    ' Funcion splits the expanded text into a method name and an argument list,
                    ' and CallByName uses both.
                    Dim oEvento = New Funcion(sFuncion)
                    Dim oFcn As New FuncionesLANMELIN
                    ' The LanzarFcn cell is overwritten on every value change, so it holds the
                    ' result from the latest control values.
                    row("LanzarFcn") = CallByName(oFcn, oEvento.Nombre, CallType.Method, oEvento.ObtenerArgumentos())

                Next

            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, NameOf(Control_ValorActualizado))
        End Try
    End Sub

    Public Sub New(ByVal sAppID As String, ByVal oClsMain As xeClsMain, Optional bIsAppKey As Boolean = False)
        ' The base control gets one condition built by InCondicion from ControlExecute and the
        ' text "AccesoFacil." followed by the ID, quoted with single quotes.
        MyBase.New(New String() {CStr(InCondicion("ControlExecute", "AccesoFacil." & sAppID, "'", "="))})

        Try
            ObjetoClsMain = oClsMain
            ' The key flag and the ID must be set before CargarComponentes, because
            ' FiltroAplicacion reads both to choose the column and the quoting.
            _IsAppKey = bIsAppKey
            _AppID = sAppID
            If _IsAppKey Then
                ColumnaAplicacion = "AppKey"
            Else
                ColumnaAplicacion = "AppID"
            End If

            CargarComponentes()
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.New")
        End Try
    End Sub
    ''' <summary>
    ''' Reads every component row that matches FiltroAplicacion, wraps each in its object, handles
    ''' special parameter keys, turns an AppFunctionToRead setting into a data-table record, and
    ''' hands TablasDatos to NucleoDatos. The lists are created again here, so a second call
    ''' replaces what was loaded before.
    ''' </summary>
    Private Sub CargarComponentes()
        Try
            'assert se obtienen los parametros
            Dim tabParams As DataTable = rtAppParameter.TablaBase.CrearVista(New String() {FiltroAplicacion()}, "Or").Tabla
            Dim tabControls As DataTable = rtAppControl.TablaBase.CrearVista(New String() {FiltroAplicacion()}, "Or").Tabla
            Dim tabFunctions As DataTable = rtAppFunction.TablaBase.CrearVista(New String() {FiltroAplicacion()}, "Or").Tabla
            Dim tabData As DataTable = rtAppData.TablaBase.CrearVista(New String() {FiltroAplicacion()}, "Or").Tabla

            ' The lists are created only after all four views are read; if a read throws, they
            ' stay Nothing and MostrarVentana returns False.
            Parametros = New List(Of rtAppParameter)()
            Controles = New List(Of rtAppControl)()
            Funciones = New List(Of rtAppFunction)()
            TablasDatos = New List(Of rtAppData)()
            FuncionesGuardar = New List(Of rtAppFunction)()
            FuncionesValidar = New List(Of rtAppFunction)()
            For Each drRow As DataRow In tabParams.Rows
                    Dim pjParameter As New rtAppParameter(Me, drRow)
                    ' Both sides are upper-cased, so the parameter keys match here regardless of
                    ' case.
                    Select Case UCase(pjParameter.ParameterKey)
                        ' The four flag parameters are deleted and skipped when LogicoValido
                        ' rejects their value. Later lookups then treat them as absent, because
                        ' ObtenerParametroValor gives an empty string for a missing key.
                        Case UCase("AppAllowOnlyOneRecord")
                            If LogicoValido(pjParameter.Value) = False Then
                                pjParameter.EliminarParametro()
                                Continue For
                            End If
                        Case UCase("AppThrowBusinessEntityID")
                            If LogicoValido(pjParameter.Value) = False Then
                                pjParameter.EliminarParametro()
                                Continue For
                            End If
                        Case UCase("AppThrowUserID")
                            If LogicoValido(pjParameter.Value) = False Then
                                pjParameter.EliminarParametro()
                                Continue For
                            End If
                        Case UCase("AppShowCancel")
                            If LogicoValido(pjParameter.Value) = False Then
                                pjParameter.EliminarParametro()
                                Continue For
                            End If
                        Case UCase("AppModuleID")
                            ' Val reads only the leading number, so "12abc" sets IDModulo to 12,
                            ' while text that does not start with a positive number leaves
                            ' IDModulo as it was. The parameter is still added to the list.
                            If Val(pjParameter.Value) > 0 Then
                                xeClsMain.IDModulo = CLng(Val(pjParameter.Value))
                            End If
                    End Select

                    Parametros.Add(pjParameter)
                Next

                ' This step runs after every parameter is loaded, because it looks up
                ' AppFunctionToRead through Parametros. When that names an existing view and a
                ' filter field is also set, the pair is replaced by an rtAppData record that reads
                ' the view.
                If CBool(BaseDatos.ConexionActual.VistaExiste(ObtenerParametroValor("AppFunctionToRead"))) Then
                    Dim pjData As New rtAppData(Me)

                    Dim parFcnToRead As rtAppParameter = ParametroClave("AppFunctionToRead")
                    Dim parFld = ParametroClave("AppFunctionToReadFilterField")
                    If Not IsNothing(parFcnToRead) AndAlso Not IsNothing(parFld) Then
                        ' The filter field becomes the primary key that CargarDatos uses to
                        ' restrict the view to the loaded IDs and to fill Par:ID.
                        pjData.PrimaryKey = parFld.Value
                        ' For example, a view named V gives a data table named V_Datos whose
                        ' source is V.
                        pjData.Name = parFcnToRead.Value & "_Datos"
                        pjData.DataValue = parFcnToRead.Value
                        pjData.DataTypeID = EnumTipoDatoFuente.VisualizacionDeDatos
                        pjData.GuardarTabla()
                        TablasDatos.Add(pjData)

                        ' The read-function parameter is turned into an integer AppData parameter
                        ' that holds the new record's DataID, which CargarDatos later finds
                        ' through TablaDatosID; the filter-field parameter is then removed.
                        parFcnToRead.d_ParameterKey = "AppData"
                        parFcnToRead.d_Value = CStr(pjData.DataID)
                        parFcnToRead.d_ParameterTypeID = EnumTipoParametro.ParametroDeEnteros
                        parFcnToRead.DetenerDiseño(True)

                        parFld.EliminarParametro()
                    End If
                End If

            For Each drRow As DataRow In tabControls.Rows
                    Dim pjControl As New rtAppControl(Me, drRow)
                    ' Every control's ValorActualizado event is wired to Control_ValorActualizado,
                    ' so any value change refreshes the LanzarFcn cells.
                    AddHandler pjControl.ValorActualizado, AddressOf Control_ValorActualizado
                    Controles.Add(pjControl)
                Next

            For Each drRow As DataRow In tabFunctions.Rows
                    Dim pjFunction As New rtAppFunction(Me, drRow)

                    Funciones.Add(pjFunction)
                    ' EventFunctionID has one value, so a function joins at most one of the two
                    ' subsets; functions of other kinds stay only in Funciones.
                    If pjFunction.EventFunctionID = EnumEventoFuncion.FuncionDeGuardado Then
                        FuncionesGuardar.Add(pjFunction)
                    End If
                    If pjFunction.EventFunctionID = EnumEventoFuncion.FuncionDeValidacion Then
                        FuncionesValidar.Add(pjFunction)
                    End If
                Next

            ' Data tables read from storage are added after any table created above from
            ' AppFunctionToRead.
            For Each drRow As DataRow In tabData.Rows
                Dim pjTableData As New rtAppData(Me, drRow)
                TablasDatos.Add(pjTableData)
            Next

            ' OrderBy is a stable sort, so items with the same order key keep their load order.
            Controles = Controles.OrderBy(Function(x) x.PlacingOrder).ToList()
            Funciones = Funciones.OrderBy(Function(x) x.ExecutionOrder).ToList()
            FuncionesGuardar = FuncionesGuardar.OrderBy(Function(x) x.ExecutionOrder).ToList()
            FuncionesValidar = FuncionesValidar.OrderBy(Function(x) x.ExecutionOrder).ToList()

            ' NucleoDatos gets the same list object, so later Add and Remove calls on TablasDatos
            ' are seen there; assigning a new list to TablasDatos would end that sharing.
            NucleoDatos.TablasDatos = TablasDatos
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.CargarComponentes")
        End Try
    End Sub

    ''' <summary>
    ''' Set once in the constructor; it chooses the column name and whether the value is quoted.
    ''' </summary>
    Private _IsAppKey As Boolean
    Private _AppID As String
    ''' <summary>
    ''' Filled on first use by Modulo and reused after that.
    ''' </summary>
    Private _Modulo As xeEngModule
    Public ReadOnly Property AppID As String
        Get
            Return _AppID
        End Get
    End Property

    ''' <summary>
    ''' Gives the condition that selects this application's rows, with the value in single quotes
    ''' only when it is an AppKey.
    ''' </summary>
    Public Function FiltroAplicacion() As String
        Try
            If _IsAppKey Then
                Return InCondicion(ColumnaAplicacion, AppID, "'", "=")
            End If
            Return InCondicion(ColumnaAplicacion, AppID, "", "=")
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.FiltroAplicacion")
        End Try
    End Function

    ''' <summary>
    ''' Uses the same choice of column and quoting as FiltroAplicacion, but builds the text through
    ''' InSentencia.
    ''' </summary>
    Public Function SentenciaAplicacion() As String
        Try
            If _IsAppKey Then
                Return InSentencia(ColumnaAplicacion, AppID, "'")
            End If
            Return InSentencia(ColumnaAplicacion, AppID, "")
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.FiltroAplicacion")
        End Try
    End Function
    ''' <summary>
    ''' Linear search that returns the first table whose Name equals sNombre, or Nothing when none
    ''' does.
    ''' </summary>
    Public Function TablaDatosNombre(ByVal sNombre As String) As rtAppData
        For Each pjTableData As rtAppData In TablasDatos
            If pjTableData.Name = sNombre Then
                Return pjTableData
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first table whose DataID equals lID, or Nothing; CargarDatos uses it to resolve
    ''' the AppData parameter.
    ''' </summary>
    Public Function TablaDatosID(ByVal lID As Long) As rtAppData
        For Each pjTableData As rtAppData In TablasDatos
            If pjTableData.DataID = lID Then
                Return pjTableData
            End If
        Next
        Return Nothing
    End Function
    Public Function TablaDatosNombreExiste(ByVal sNombre As String) As Boolean
        Try
            For Each pjTableData As rtAppData In TablasDatos
                If pjTableData.Name = sNombre Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.TablaDatosNombreExiste")
        End Try
    End Function

    ''' <summary>
    ''' Splits the global comma-separated IDs into a list; when the split gives only one empty
    ''' entry, an empty list is returned instead.
    ''' </summary>
    Public Function ListaIDs() As List(Of String)
        Try
            Dim ArrIDs() As String = Split(xeClsMain.IDs, ",")
            If ArrIDs.Length = 1 AndAlso ArrIDs(0) = "" Then
                Return New List(Of String)
            End If
            ' Spaces are removed before this second split, so "1, 2,3" gives the entries 1, 2 and
            ' 3.
            Return Lista(Split(Replace(xeClsMain.IDs, " ", ""), ","))
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.ListaIDs")
        End Try
    End Function

    ''' <summary>
    ''' Creates the module object only once and only when ObjetoClsMain.ModuleID is positive;
    ''' otherwise it returns the cached value, which may be Nothing.
    ''' </summary>
    Public Function Modulo() As xeEngModule
        Try
            If _Modulo Is Nothing And ObjetoClsMain.ModuleID > 0 Then
                _Modulo = New xeEngModule(ObjetoClsMain.ModuleID)
            End If

            Return _Modulo
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.Modulo")
        End Try
    End Function

    ''' <summary>
    ''' Builds TablaParametros in two steps: columns first, then rows. The columns are Par:ID, the
    ''' enabled optional Par: values, one Ctl: column per control plus an ID column for
    ''' specific-type controls, and one Fcn: column per named SQL-statement function. Each row's
    ''' values must follow that same order, because Rows.Add fills the columns by position.
    ''' </summary>
    Public Sub CargarDatos()
        Try
            ' In lightweight mode no table is built, and Ejecutar and EjecutarValidacion call the
            ' functions without a parameter row.
            If LogicoValido(ObtenerParametroValor("AppLightweight")) Then
                Return
            End If
            TablaParametros = New DataTable
            With TablaParametros
                ' Par:ID always comes first, and the optional Par: columns follow in a fixed order
                ' that all three row-building branches below repeat.
                .Columns.Add("Par:ID")
                If ObtenerParametroValor("AppUseItemID") <> "" Then
                    .Columns.Add("Par:ItemID")
                End If
                If LogicoValido(ObtenerParametroValor("AppThrowUserID")) Then
                    .Columns.Add("Par:UserID")
                End If
                If LogicoValido(ObtenerParametroValor("AppThrowModuleID")) Then
                    .Columns.Add("Par:ModuleID")
                End If
                If LogicoValido(ObtenerParametroValor("AppThrowBusinessEntityID")) Then
                    .Columns.Add("Par:BusinessEntityID")
                End If
                If LogicoValido(ObtenerParametroValor("AppThrowDepotID")) Then
                    .Columns.Add("Par:DepotID")
                End If

                For Each pjControl As rtAppControl In Controles
                    ' Control captions become column names, so two controls with the same caption
                    ' make Columns.Add throw a DuplicateNameException.
                    .Columns.Add("Ctl:" & pjControl.ControlCaption)
                    If pjControl.TypeControlID = EnumTipoDeControl.TiposEspecificos Then
                        .Columns.Add("Ctl:" & pjControl.ControlCaption & "ID")
                    End If
                Next

                For Each pjFunction As rtAppFunction In Funciones
                    ' Only SQL-statement functions that have a name get a Fcn: column to hold
                    ' their result.
                    If pjFunction.FunctionName <> "" Then
                        If pjFunction.CommandTypeID = EnumTipoComando.SentenciaSql Then
                            .Columns.Add("Fcn:" & pjFunction.FunctionName)
                        End If
                    End If
                Next
            End With

            Dim ListaParams As List(Of String)
            ' There are three cases. The AppData table plus loaded IDs gives one row per table
            ' row. IDs alone give one row per ID with empty control values. No IDs give a single
            ' row whose ID is -1.
            If Not IsNothing(TablaDatosID(CLng(Val(ObtenerParametroValor("AppData"))))) AndAlso ListaIDs.Count > 0 Then
                Dim pjTableData As rtAppData = TablaDatosID(CLng(Val(ObtenerParametroValor("AppData"))))
                Dim tabVal As DataTable
                ' With no primary key the whole source is read; otherwise ObtenerTablaIn gets
                ' AllIDs with spaces removed, to fetch only the loaded records.
                If pjTableData.PrimaryKey = "" Then
                    tabVal = pjTableData.ObtenerTabla()
                Else
                    tabVal = pjTableData.ObtenerTablaIn(Replace(ObjetoClsMain.AllIDs, " ", ""))
                End If
                For Each dRow As DataRow In tabVal.Rows
                    ListaParams = New List(Of String)

                    ' If the key column is missing from the result, the row's Par:ID becomes -1.
                    If tabVal.Columns.Contains(pjTableData.PrimaryKey) Then
                        ListaParams.Add(CStr(dRow(pjTableData.PrimaryKey)))
                    Else
                        ListaParams.Add("-1")
                    End If

                    ' AppUseItemID names the source column for the item ID; if that column is
                    ' missing, -1 is used instead.
                    If ObtenerParametroValor("AppUseItemID") <> "" Then
                        If tabVal.Columns.Contains(ObtenerParametroValor("AppUseItemID")) Then
                            ListaParams.Add(CStr(dRow(ObtenerParametroValor("AppUseItemID"))))
                        Else
                            ListaParams.Add("-1")
                        End If
                    End If
                    If LogicoValido(ObtenerParametroValor("AppThrowUserID")) Then
                        ListaParams.Add(CStr(xeClsMain.IDUsuario))
                    End If
                    If LogicoValido(ObtenerParametroValor("AppThrowModuleID")) Then
                        ListaParams.Add(CStr(xeClsMain.IDModulo))
                    End If
                    If LogicoValido(ObtenerParametroValor("AppThrowBusinessEntityID")) Then
                        ListaParams.Add(CStr(xeClsMain.IDEmpresa))
                    End If
                    ' The depot value is always the constant "0", not a value read from a global.
                    If LogicoValido(ObtenerParametroValor("AppThrowDepotID")) Then
                        ListaParams.Add("0")
                    End If

                    ' Each control takes its value from the source column with the same caption,
                    ' or an empty string when there is none; specific-type controls also take a
                    ' caption+ID column.
                    For Each pjControl As rtAppControl In Controles
                        If tabVal.Columns.Contains(pjControl.ControlCaption) Then
                            ListaParams.Add(dRow(pjControl.ControlCaption).ToString)
                        Else
                            ListaParams.Add("")
                        End If
                        If pjControl.TypeControlID = EnumTipoDeControl.TiposEspecificos Then
                            If tabVal.Columns.Contains(pjControl.ControlCaption & "ID") Then
                                ListaParams.Add(dRow(pjControl.ControlCaption & "ID").ToString)
                            Else
                                ListaParams.Add("")
                            End If
                        End If
                    Next

                    ' Fcn: cells start empty and are filled later by Ejecutar or
                    ' EjecutarValidacion.
                    For Each pjFunction As rtAppFunction In Funciones
                        If pjFunction.FunctionName <> "" Then
                            If pjFunction.CommandTypeID = EnumTipoComando.SentenciaSql Then
                                ListaParams.Add("")
                            End If
                        End If
                    Next

                    ' Arreglo turns the list into the array given to Rows.Add; an array longer
                    ' than the column count makes Rows.Add throw, so each flag check here must
                    ' match the one that built the columns.
                    TablaParametros.Rows.Add(Arreglo(ListaParams))
                Next
            ElseIf ListaIDs.Count > 0 Then

                ' For example, IDs "5,7" give two rows with Par:ID 5 and 7, and ItemID -1 when
                ' item IDs are used.
                For Each strID As String In ListaIDs()
                    ListaParams = New List(Of String)

                    ListaParams.Add(strID)
                    If ObtenerParametroValor("AppUseItemID") <> "" Then
                        ListaParams.Add("-1")
                    End If
                    If LogicoValido(ObtenerParametroValor("AppThrowUserID")) Then
                        ListaParams.Add(CStr(xeClsMain.IDUsuario))
                    End If
                    If LogicoValido(ObtenerParametroValor("AppThrowModuleID")) Then
                        ListaParams.Add(CStr(xeClsMain.IDModulo))
                    End If
                    If LogicoValido(ObtenerParametroValor("AppThrowBusinessEntityID")) Then
                        ListaParams.Add(CStr(xeClsMain.IDEmpresa))
                    End If
                    If LogicoValido(ObtenerParametroValor("AppThrowDepotID")) Then
                        ListaParams.Add("0")
                    End If

                    For Each pjControl As rtAppControl In Controles
                        ListaParams.Add("")
                        If pjControl.TypeControlID = EnumTipoDeControl.TiposEspecificos Then
                            ListaParams.Add("")
                        End If
                    Next

                    For Each pjFunction As rtAppFunction In Funciones
                        If pjFunction.FunctionName <> "" Then
                            If pjFunction.CommandTypeID = EnumTipoComando.SentenciaSql Then
                                ListaParams.Add("")
                            End If
                        End If
                    Next

                    TablaParametros.Rows.Add(Arreglo(ListaParams))
                Next
            Else
                ' With no IDs, one placeholder row with ID -1 still lets row-based functions run
                ' once.
                ListaParams = New List(Of String)

                ListaParams.Add("-1")
                If ObtenerParametroValor("AppUseItemID") <> "" Then
                    ListaParams.Add("-1")
                End If
                If LogicoValido(ObtenerParametroValor("AppThrowUserID")) Then
                    ListaParams.Add(CStr(xeClsMain.IDUsuario))
                End If
                If LogicoValido(ObtenerParametroValor("AppThrowModuleID")) Then
                    ListaParams.Add(CStr(xeClsMain.IDModulo))
                End If
                If LogicoValido(ObtenerParametroValor("AppThrowBusinessEntityID")) Then
                    ListaParams.Add(CStr(xeClsMain.IDEmpresa))
                End If
                If LogicoValido(ObtenerParametroValor("AppThrowDepotID")) Then
                    ListaParams.Add("0")
                End If

                For Each pjControl As rtAppControl In Controles
                    ListaParams.Add("")
                    If pjControl.TypeControlID = EnumTipoDeControl.TiposEspecificos Then
                        ListaParams.Add("")
                    End If
                Next

                For Each pjFunction As rtAppFunction In Funciones
                    If pjFunction.FunctionName <> "" Then
                        If pjFunction.CommandTypeID = EnumTipoComando.SentenciaSql Then
                            ListaParams.Add("")
                        End If
                    End If
                Next

                TablaParametros.Rows.Add(Arreglo(ListaParams))
            End If
            ListaParams = Nothing

        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.CargarDatos")
        End Try
    End Sub
    ''' <summary>
    ''' When bMostrarDep is True, this method only shows the vnaEstadoFunciones window. Otherwise,
    ''' an application with controls runs Ejecutar on the calling thread, and one without controls
    ''' queues Ejecutar on a thread owned by the loading window.
    ''' </summary>
    Public Sub EjecutarFunciones(ByVal bMostrarDep As Boolean)
        Try
            Dim frmDep As New vnaEstadoFunciones
            If bMostrarDep Then
                frmDep.ShowDialog()
            Else
                If Aplicacion.MostrarVentana() Then
                    Ejecutar(New lanmelinTarea())
                Else
                    Dim frmCarga As New vnaCarga
                    ' Ejecutar binds to the thread delegate through relaxed conversion. It checks
                    ' ctTarea for Nothing before every status update, so it still works if the
                    ' thread starts without a task argument.
                    frmCarga.Proceso.AgregarTarea(New System.Threading.Thread(AddressOf Ejecutar))
                    frmCarga.ShowDialog()
                End If

            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.EjecutarFunciones")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the save functions in ExecutionOrder, shows each function's name as the task status,
    ''' and stops with an exception as soon as any function in Funciones reports an error.
    ''' </summary>
    Public Sub Ejecutar(ctTarea As lanmelinTarea)
        ' Holds the function being run, so the catch block can add its Command text to the error
        ' report.
        Dim pjCurrentFunction As rtAppFunction = Nothing
        Try
            ' Lightweight mode calls each function with no parameter row, since CargarDatos built
            ' no table.
            If LogicoValido(ObtenerParametroValor("AppLightweight")) Then
                For Each pjFunction In FuncionesGuardar
                    If Not IsNothing(ctTarea) Then
                        ctTarea.Estado = pjFunction.FunctionName
                    End If

                    ' The error check runs before each call, so an error left by a validation
                    ' function, which is also in Funciones, stops the save run before its first
                    ' function.
                    If Aplicacion.ErrorEjecucion() Then
                        Throw New Exception("Error al ejecutar")
                    End If
                    pjCurrentFunction = pjFunction
                    pjFunction.EjecutarFuncion()

                Next
            Else
                For Each pjFunction In FuncionesGuardar
                    ' A RunOnce function runs once against the first row, and its result is copied
                    ' into every row's Fcn: column. Any other function runs once per row and
                    ' stores each result in that row.
                    If pjFunction.RunOnce Then
                        If Not IsNothing(ctTarea) Then
                            ctTarea.Estado = pjFunction.FunctionName
                        End If

                        If Aplicacion.ErrorEjecucion() Then
                            Throw New Exception("Error al ejecutar")
                        End If
                        pjCurrentFunction = pjFunction
                        Dim valSal = pjFunction.EjecutarFuncion(TablaParametros.Rows(0))
                        If pjFunction.CommandTypeID = EnumTipoComando.SentenciaSql Then
                            If TablaParametros.Columns.Contains("Fcn:" & pjFunction.FunctionName) Then
                                For Each row As DataRow In TablaParametros.Rows
                                    row("Fcn:" & pjFunction.FunctionName) = valSal
                                Next
                            End If
                        End If

                    Else
                        For Each row As DataRow In TablaParametros.Rows
                            If Not IsNothing(ctTarea) Then
                                ctTarea.Estado = pjFunction.FunctionName
                            End If

                            If Aplicacion.ErrorEjecucion() Then
                                Throw New Exception("Error al ejecutar")
                            End If
                            pjCurrentFunction = pjFunction
                            ' Rows are processed in order and each result is written back at once,
                            ' so a later function can read earlier Fcn: results from the same row.
                            Dim valSal = pjFunction.EjecutarFuncion(row)
                            If pjFunction.CommandTypeID = EnumTipoComando.SentenciaSql Then
                                If TablaParametros.Columns.Contains("Fcn:" & pjFunction.FunctionName) Then
                                    row("Fcn:" & pjFunction.FunctionName) = valSal
                                End If
                            End If
                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            ' The instruction text is added only when a function had already started, so the
            ' report names the command that failed.
            Dim sAdc As String = ""
            If Not IsNothing(pjCurrentFunction) Then
                sAdc = vbCrLf & "Instruccion:" & pjCurrentFunction.Command
            End If
            ProcesarExcepcion(ex, "rtApplication.EjecutarFunciones", , sAdc)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True if any function is in the ConError state, whether it is a save, validation or
    ''' other function; it only reads Estado and never resets it.
    ''' </summary>
    Public Function ErrorEjecucion() As Boolean
        For Each pjFunction As rtAppFunction In Funciones
            If pjFunction.Estado = EnumEstadoEvento.ConError Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the first parameter object with exactly this key, or Nothing; unlike
    ''' ObtenerParametroValor, it gives the object itself so its fields can be changed.
    ''' </summary>
    Public Function ParametroClave(ByVal sClave As String) As rtAppParameter
        For Each pjParam As rtAppParameter In Parametros
            If pjParam.ParameterKey = sClave Then
                Return pjParam
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Exact-key search that returns the first match's Value; an absent key, including a flag
    ''' parameter dropped in CargarComponentes, gives an empty string.
    ''' </summary>
    Public Function ObtenerParametroValor(ByVal sClave As String) As String
        Try
            For Each pjParam As rtAppParameter In Parametros
                If pjParam.ParameterKey = sClave Then
                    Return pjParam.Value
                End If
            Next
            Return ""
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.ObtenerParametroValor")
        End Try

    End Function

    ''' <summary>
    ''' Returns True as soon as one control is marked Detailed.
    ''' </summary>
    Public Function EsDetallado() As Boolean
        Try
            For Each pjControl As rtAppControl In Controles
                If pjControl.Detailed = True Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.EsDetallado")
        End Try
    End Function

    ''' <summary>
    ''' EjecutarFunciones uses this to choose between running Ejecutar directly and running it
    ''' behind the loading window.
    ''' </summary>
    Public Function MostrarVentana() As Boolean
        Try
            If IsNothing(Controles) Then Return False
            Return (Controles.Count > 0)
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.MostrarVentana")
        End Try
    End Function

    ''' <summary>
    ''' When the module's TableName or PrimaryKey parameter is empty, asks for both in
    ''' vnaParametrosModulo and stores them. True means they were just saved and the application
    ''' must be run again; False means nothing was missing or the user cancelled.
    ''' </summary>
    Public Function ValidarParametrosModulo(ByVal lModuleID As Long) As Boolean
        Try
            If xeEngModuleParameter.ParametroModuloValor(lModuleID, "TableName") = "" OrElse
                        xeEngModuleParameter.ParametroModuloValor(lModuleID, "PrimaryKey") = "" Then
                Dim vnaPMod As New vnaParametrosModulo()
                vnaPMod.ShowDialog()
                If Not vnaPMod.Cancelado Then

                    xeEngModuleParameter.EstablecerParametro(lModuleID, "Módulo", "TableName", "Tabla", vnaPMod.Tabla)
                    xeEngModuleParameter.EstablecerParametro(lModuleID, "Módulo", "PrimaryKey", "Llave Primaria", vnaPMod.Campo)

                    MsgBox("Vuelva a ejecutar la aplicación")
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.ValidarParametrosModulo", True)
        End Try
    End Function
    ''' <summary>
    ''' The prompt can repeat: a No answer leaves ProcesoValidado False, so the next call asks
    ''' again, while a Yes answer or a missing message fixes the result for all later calls.
    ''' </summary>
    Public Function ValidarProceso() As Boolean
        Try
            'en caso de q no se haya iniciado la validacion
            If Not ProcesoValidado Then
                'en caso de q tenga un mensaje de validacion
                If Aplicacion.ObtenerParametroValor("AppUserValidationMsg") <> "" Then
                    'asumo q no puede volver a ser ejecutada esta misma funcion de validacion, una vez validada
                    If MsgBox(Aplicacion.ObtenerParametroValor("AppUserValidationMsg"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        _ProcesoAceptado = True
                        ProcesoValidado = True
                    Else
                        _ProcesoAceptado = False
                        ProcesoValidado = False
                    End If
                Else
                    'Si no se necesita validacion del usuario, entonces es valido
                    ProcesoValidado = True
                    _ProcesoAceptado = True
                End If
            End If
            Return _ProcesoAceptado
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.ValidarProceso", True)
        End Try
    End Function
    ''' <summary>
    ''' Runs the validation functions in ExecutionOrder and returns False at the first one that
    ''' throws or ends in ConError, after reporting it through ProcesarExcepcion; True means every
    ''' function passed.
    ''' </summary>
    Public Function EjecutarValidacion() As Boolean
        Try
            If LogicoValido(ObtenerParametroValor("AppLightweight")) Then
                For Each pjFunction In FuncionesValidar
                    Try
                        pjFunction.EjecutarFuncion()
                        If pjFunction.Estado = EnumEstadoEvento.ConError Then

                            ' A function that fails without throwing is turned into an exception
                            ' carrying its Resultado, so both kinds of failure go through the same
                            ' report-and-return path.
                            Throw New Exception(pjFunction.Resultado)
                        End If
                    Catch ex As Exception
                        ProcesarExcepcion(ex, "rtApplication.Validar", True)
                        Return False
                    End Try
                Next
            Else
                For Each ofuncion In FuncionesValidar
                    If ofuncion.RunOnce Then
                        ' valSal is declared outside the Try, so the result can be stored after
                        ' the error check has passed.
                        Dim valSal = Nothing
                        Try
                            valSal = ofuncion.EjecutarFuncion(TablaParametros.Rows(0))
                            If ofuncion.Estado = EnumEstadoEvento.ConError Then
                                Throw New Exception(ofuncion.Resultado)
                            End If
                        Catch ex As Exception
                            ProcesarExcepcion(ex, "rtApplication.Validar", True)
                            Return False
                        End Try
                        ' As in Ejecutar, a RunOnce result is copied into every row's Fcn: column.
                        If ofuncion.CommandTypeID = EnumTipoComando.SentenciaSql Then
                            If TablaParametros.Columns.Contains("Fcn:" & ofuncion.FunctionName) Then
                                For Each row As DataRow In TablaParametros.Rows
                                    row("Fcn:" & ofuncion.FunctionName) = valSal
                                Next
                            End If
                        End If

                    Else
                        ' For functions that are not RunOnce, the first failing row ends the whole
                        ' validation, and rows after it are not checked.
                        For Each row As DataRow In TablaParametros.Rows
                            Dim valSal = Nothing
                            Try
                                valSal = ofuncion.EjecutarFuncion(row)
                                If ofuncion.Estado = EnumEstadoEvento.ConError Then
                                    Throw New Exception(ofuncion.Resultado)
                                End If
                            Catch ex As Exception
                                ProcesarExcepcion(ex, "rtApplication.Validar", True)
                                Return False
                            End Try
                            If ofuncion.CommandTypeID = EnumTipoComando.SentenciaSql Then
                                If TablaParametros.Columns.Contains("Fcn:" & ofuncion.FunctionName) Then
                                    row("Fcn:" & ofuncion.FunctionName) = valSal
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtApplication.ValidarProceso", True)
        End Try
    End Function

    Public Sub EjecutarValorCambio()
        Try

        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.EjecutarValorCambio", True)
        End Try
    End Sub

#Region "Diseño"
    ''' <summary>
    ''' Holds the objects removed during design editing; each AplicarDiseño method casts every entry
    ''' to its own type, so an entry of another kind makes DirectCast throw.
    ''' </summary>
    Public Property ObjetosPorEliminar As List(Of rtAppObject) = New List(Of rtAppObject)

    ''' <summary>
    ''' With bGuardar True, removed parameters are deleted from storage and the kept ones are
    ''' committed. With False, removed parameters that still have an Aplicacion are put back, those
    ''' without one are dropped, and every parameter's design edits are undone.
    ''' </summary>
    Public Sub AplicarDiseñoParametros(ByVal bGuardar As Boolean)
        Try
            If bGuardar Then
                For Each pjObject As rtAppObject In ObjetosPorEliminar
                    Dim pjElemento = DirectCast(pjObject, rtAppParameter)
                    ' Entries with no Aplicacion are skipped, both when deleting here and when
                    ' restoring below.
                    If Not IsNothing(pjElemento.Aplicacion) Then
                        pjElemento.Eliminar(rtAppParameter.TablaBase, pjElemento.FiltrosSql(), "And")
                    End If
                Next
                ObjetosPorEliminar.Clear()
                For Each pjParam As rtAppParameter In Parametros
                    ' Each kept parameter is linked back to this application before its design is
                    ' committed.
                    pjParam.Aplicacion = Me
                    pjParam.DetenerDiseño(True)
                Next
            Else
                For Each pjObject As rtAppObject In ObjetosPorEliminar
                    Dim pjElemento = DirectCast(pjObject, rtAppParameter)
                    If Not IsNothing(pjElemento.Aplicacion) Then
                        Parametros.Add(pjElemento)
                    End If
                Next
                ObjetosPorEliminar.Clear()
                ' ToList loops over a copy, so Remove can change Parametros inside the loop.
                For Each pjParam As rtAppParameter In Parametros.ToList()
                    If IsNothing(pjParam.Aplicacion) Then
                        Parametros.Remove(pjParam)
                    End If
                    ' DetenerDiseño(False) is also called on a parameter that was just removed
                    ' above.
                    pjParam.DetenerDiseño(False)
                Next
            End If

        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.AplicarDiseñoParametros", True)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same commit-or-rollback steps as AplicarDiseñoParametros, but for controls, and
    ''' re-sorts the list afterwards.
    ''' </summary>
    Public Sub AplicarDiseñoControles(ByVal bGuardar As Boolean)
        Try
            If bGuardar Then
                For Each pjObject As rtAppObject In ObjetosPorEliminar
                    Dim pjElemento = DirectCast(pjObject, rtAppControl)
                    If Not IsNothing(pjElemento.Aplicacion) Then
                        pjElemento.Eliminar(rtAppControl.TablaBase, pjElemento.FiltrosSql(), "And")
                    End If
                Next
                ObjetosPorEliminar.Clear()
                For Each pjCtrl As rtAppControl In Controles
                    pjCtrl.Aplicacion = Me
                    pjCtrl.DetenerDiseño(True)
                Next
            Else
                For Each pjObject As rtAppObject In ObjetosPorEliminar
                    Dim pjElemento = DirectCast(pjObject, rtAppControl)
                    If Not IsNothing(pjElemento.Aplicacion) Then
                        Controles.Add(pjElemento)
                    End If
                Next
                ObjetosPorEliminar.Clear()
                For Each pjCtrl As rtAppControl In Controles.ToList()
                    If IsNothing(pjCtrl.Aplicacion) Then
                        Controles.Remove(pjCtrl)
                    End If
                    pjCtrl.DetenerDiseño(False)
                Next
            End If
            ' Re-sorted because placing orders may have changed and restored controls were added
            ' at the end.
            Controles = Controles.OrderBy(Function(x) x.PlacingOrder).ToList()
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.AplicarDiseñoControles", True)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same commit-or-rollback steps as AplicarDiseñoParametros, but for functions.
    ''' </summary>
    Public Sub AplicarDiseñoFunciones(ByVal bGuardar As Boolean)
        Try
            If bGuardar Then
                For Each pjObject As rtAppObject In ObjetosPorEliminar
                    Dim pjElemento = DirectCast(pjObject, rtAppFunction)
                    If Not IsNothing(pjElemento.Aplicacion) Then
                        pjElemento.Eliminar(rtAppFunction.TablaBase, pjElemento.FiltrosSql(), "And")
                    End If
                Next
                ObjetosPorEliminar.Clear()
                For Each pjFunction As rtAppFunction In Funciones
                    pjFunction.Aplicacion = Me
                    pjFunction.DetenerDiseño(True)
                Next
            Else
                For Each pjObject As rtAppObject In ObjetosPorEliminar
                    Dim pjElemento = DirectCast(pjObject, rtAppFunction)
                    If Not IsNothing(pjElemento.Aplicacion) Then
                        Funciones.Add(pjElemento)
                    End If
                Next
                ObjetosPorEliminar.Clear()
                For Each pjFunction As rtAppFunction In Funciones.ToList()
                    If IsNothing(pjFunction.Aplicacion) Then
                        Funciones.Remove(pjFunction)
                    End If
                    pjFunction.DetenerDiseño(False)
                Next
            End If
            ' Re-sorted by ExecutionOrder; FuncionesGuardar and FuncionesValidar are not rebuilt
            ' here.
            Funciones = Funciones.OrderBy(Function(x) x.ExecutionOrder).ToList()
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.AplicarDiseñoFunciones", True)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same commit-or-rollback steps for data tables. It changes TablasDatos in place,
    ''' so the list shared with NucleoDatos sees the same changes.
    ''' </summary>
    Public Sub AplicarDiseñoDatos(ByVal bGuardar As Boolean)
        Try
            If bGuardar Then
                For Each pjObject As rtAppObject In ObjetosPorEliminar
                    Dim pjElemento = DirectCast(pjObject, rtAppData)
                    If Not IsNothing(pjElemento.Aplicacion) Then
                        pjElemento.Eliminar(rtAppData.TablaBase, pjElemento.FiltrosSql(), "And")
                    End If
                Next
                ObjetosPorEliminar.Clear()
                For Each pjData As rtAppData In TablasDatos
                    pjData.Aplicacion = Me
                    pjData.DetenerDiseño(True)
                Next
            Else
                For Each pjObject As rtAppObject In ObjetosPorEliminar
                    Dim pjElemento = DirectCast(pjObject, rtAppData)
                    If Not IsNothing(pjElemento.Aplicacion) Then
                        TablasDatos.Add(pjElemento)
                    End If
                Next
                ObjetosPorEliminar.Clear()
                For Each pjData As rtAppData In TablasDatos.ToList()
                    If IsNothing(pjData.Aplicacion) Then
                        TablasDatos.Remove(pjData)
                    End If
                    pjData.DetenerDiseño(False)
                Next
            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtApplication.AplicarDiseñoDatos", True)
        End Try
    End Sub
    ''' <summary>
    ''' Calls RevertirDiseño on parameters, controls, functions and data tables, in that order.
    ''' </summary>
    Public Sub CargarDiseño()
        Try
            For Each pjParam As rtAppParameter In Parametros
                pjParam.RevertirDiseño()
            Next
            For Each pjParam As rtAppControl In Controles
                pjParam.RevertirDiseño()
            Next
            For Each pjParam As rtAppFunction In Funciones
                pjParam.RevertirDiseño()
            Next
            For Each pjParam As rtAppData In TablasDatos
                pjParam.RevertirDiseño()
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
