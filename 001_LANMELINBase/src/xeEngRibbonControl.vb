' Holds one engRibbonControl row as public fields. The ID, filter-array, DataRow and XML-file
' constructors each end in CargarRegistro. Guardar writes the fields back, either by updating the
' row with the same ControlID or by adding a new one, and AgregarElementoXML writes them out as
' attributes of one XML element. The shared TablaBase property is created on first use and then
' serves every instance. Each method sends exceptions to Excepciones.ProcesarExcepcion and returns
' normally, so a failed load leaves the object partly or wholly at default values. Option Strict
' Off allows the implicit Double-to-Long, String-to-Boolean and number-to-String conversions used
' below.
Option Strict Off
Option Explicit On

Public Class xeEngRibbonControl

    ''' <summary>
    ''' ControlID is the key Guardar filters on. It is not part of Guardar's value list or the XML
    ''' attributes, and CargarRegistro fills it only when bLocal is True.
    ''' </summary>
    Public ControlID As Long
    Public ControlIDBase As Long
    Public ProductID As Long
    Public ModuleID As Long
    Public ControlCaption As String
    Public ControlDescription As String
    Public ControlExecute As String
    Public IconFile As String
    Public SystemButton As Boolean
    Public SystemButtonOrder As Long
    Public SystemButtonBeginGroup As Boolean
    Public SystemButtonParentID As Long
    Public QuickAccessShow As Boolean
    Public QuickAccessSection As String
    Public QuickAccessCaption As String
    Public QuickAccessOrder As Long
    Public Shortcut As String
    Public ResID As Long
    Public ResIDDescription As Long

    ''' <summary>
    ''' Declared without a type, so it is an Object. The property converts it back to TablaBase on
    ''' return, which compiles only because Option Strict is Off.
    ''' </summary>
    Private Shared _TablaBase
    Public Shared ReadOnly Property TablaBase() As LANMELIN.Base.NucleoBaseDatos.TablaBase
        Get
            ' On first access, the table object is fetched by name and kept in the shared field,
            ' so later calls from any instance reuse that same object.
            If IsNothing(_TablaBase) Then
                _TablaBase = NucleoBaseDatos.TablaBase.s("engRibbonControl")
            End If
            Return _TablaBase
        End Get
    End Property

    ''' <summary>
    ''' Leaves all fields at their defaults: 0 for numbers, False for flags and Nothing for strings.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal lDataID As Long)
        Try
            Dim sFiltros(0) As String
            Dim dtDatos As DataTable

            'Obtener la vista con los datos
            sFiltros(0) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ControlID", lDataID, "", "=")
            ' Only the first returned row is loaded. CargarRegistro is called with bLocal left
            ' False, so ControlID stays 0 even when a row with the requested ID is found.
            dtDatos = TablaBase.CrearVista(sFiltros, "Or").Tabla

            ' An empty result is not treated as an error; the object simply keeps its default
            ' values.
            If dtDatos.Rows.Count > 0 Then
                CargarRegistro(dtDatos.Rows(0))
            End If

        Catch oe As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(oe, "xeEngRibbonControl.New", False, Nothing, False)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' The caller's conditions are joined with "Or", so a row matching any one of them qualifies,
    ''' and only the first such row is loaded.
    ''' </summary>
    Public Sub New(aFiltros() As String)
        Try
            Dim dtDatos As DataTable

            'Obtener la vista con los datos
            dtDatos = TablaBase.CrearVista(aFiltros, "Or").Tabla

            If dtDatos.Rows.Count > 0 Then
                CargarRegistro(dtDatos.Rows(0))
            End If

        Catch oe As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(oe, "xeEngRibbonControl.New", False, Nothing, False)
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' bCargarAppID is passed on as bLocal and decides whether the row's ControlID column is read.
    ''' With the default False, the row need not contain that column.
    ''' </summary>
    Public Sub New(ByVal drRegistro As DataRow, Optional ByVal bCargarAppID As Boolean = False)

        Try
            CargarRegistro(drRegistro, bCargarAppID)

        Catch oe As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(oe, "xeEngRibbonControl.New", False, Nothing, False)
            Exit Sub
        End Try

    End Sub

    Public Sub New(ByVal sArchivoXML As String)
        Try
            Dim myXmlDoc As New System.Xml.XmlDocument
            Dim myDs As New DataSet
            Dim myDt As New DataTable

            ' The file is first parsed as an XmlDocument only to check the root element name, then
            ' read a second time by DataSet.ReadXml to obtain the rows.
            myXmlDoc.Load(sArchivoXML)

            ' The name comparison ignores case because both sides go through UCase, so a root
            ' named XEENGRIBBONCONTROL is also accepted.
            If UCase(myXmlDoc.DocumentElement.Name) = UCase("xeEngRibbonControl") Then
                myDs.ReadXml(sArchivoXML)
            Else
                ' Both this throw and the one for an empty file land in the Catch below, so the
                ' caller gets a default-valued object rather than an exception.
                Throw New Exception("Estructura inválida para el objeto 'xeEngRibbonControl")
            End If

            ' Only the first table and its first row are used; any further rows in the file are
            ' ignored.
            If myDs.Tables(0).Rows.Count > 0 Then
                ' ControlID is loaded only when the file has that column. A file produced by
                ' AgregarElementoXML has no ControlID attribute, so loading it gives ControlID 0.
                CargarRegistro(myDs.Tables(0).Rows(0), myDs.Tables(0).Columns.Contains("ControlID"))
            Else
                Throw New Exception("El archivo tiene la estructura correcta, pero no contiene información.")
            End If

        Catch oe As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(oe, "xeEngRibbonControl.New", False, Nothing, False)
            Exit Sub

        End Try
    End Sub

    Public Sub Guardar()
        Try
            Dim sFiltros(0) As String

            'Obtener la vista con los datos
            sFiltros(0) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("ControlID", ControlID, "", "=")

            'agregar valores a la lista de sentencias
            Dim sListValores(17) As String
            ' The third argument is a quote character for text fields and empty for numeric and
            ' Boolean fields. The array runs from index 0 to 17, with one entry for every field
            ' except ControlID.
            sListValores(0) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ControlIDBase", ControlIDBase, "")
            sListValores(1) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ProductID", ProductID, "")
            sListValores(2) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ModuleID", ModuleID, "")
            sListValores(3) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ControlCaption", ControlCaption, "'")
            sListValores(4) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ControlDescription", ControlDescription, "'")
            sListValores(5) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ControlExecute", ControlExecute, "'")
            sListValores(6) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("IconFile", IconFile, "'")
            sListValores(7) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("SystemButton", SystemButton, "")
            sListValores(8) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("SystemButtonOrder", SystemButtonOrder, "")
            sListValores(9) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("SystemButtonBeginGroup", SystemButtonBeginGroup, "")
            sListValores(10) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("SystemButtonParentID", SystemButtonParentID, "")
            sListValores(11) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("QuickAccessShow", QuickAccessShow, "")
            sListValores(12) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("QuickAccessSection", QuickAccessSection, "'")
            sListValores(13) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("QuickAccessCaption", QuickAccessCaption, "'")
            sListValores(14) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("QuickAccessOrder", QuickAccessOrder, "")
            sListValores(15) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("Shortcut", Shortcut, "'")
            sListValores(16) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ResID", ResID, "")
            sListValores(17) = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InSentencia("ResIDDescription", ResIDDescription, "")

            ' Looks up the row first. If any row has this ControlID, it is updated in place using
            ' the same filter. Otherwise a new row is added with the listed values, which do not
            ' include ControlID.
            If TablaBase.CrearVista(sFiltros, "Or").Tabla.Rows.Count > 0 Then
                TablaBase.Actualizar(sListValores, sFiltros, "Or")
            Else
                TablaBase.Agregar(sListValores)
            End If
        Catch oe As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(oe, "xeEngRibbonControl.Guardar", False, Nothing, False)
            Exit Sub
        End Try

    End Sub

    Public Sub AgregarElementoXML(ByVal xmdDocuentoXML As System.Xml.XmlDocument)
        Try
            Dim myElement As System.Xml.XmlElement = xmdDocuentoXML.CreateElement("xeEngRibbonControl")
            ' SetAttribute takes strings, and with Option Strict Off the Long and Boolean fields
            ' are converted implicitly, so a flag is written as True or False.
            myElement.SetAttribute("ControlIDBase", ControlIDBase)
            myElement.SetAttribute("ProductID", ProductID)
            myElement.SetAttribute("ModuleID", ModuleID)
            myElement.SetAttribute("ControlCaption", ControlCaption)
            myElement.SetAttribute("ControlDescription", ControlDescription)
            myElement.SetAttribute("ControlExecute", ControlExecute)
            myElement.SetAttribute("IconFile", IconFile)
            myElement.SetAttribute("SystemButton", SystemButton)
            myElement.SetAttribute("SystemButtonOrder", SystemButtonOrder)
            myElement.SetAttribute("SystemButtonBeginGroup", SystemButtonBeginGroup)
            myElement.SetAttribute("SystemButtonParentID", SystemButtonParentID)
            myElement.SetAttribute("QuickAccessShow", QuickAccessShow)
            myElement.SetAttribute("QuickAccessSection", QuickAccessSection)
            myElement.SetAttribute("QuickAccessCaption", QuickAccessCaption)
            myElement.SetAttribute("QuickAccessOrder", QuickAccessOrder)
            myElement.SetAttribute("Shortcut", Shortcut)
            myElement.SetAttribute("ResID", ResID)
            myElement.SetAttribute("ResIDDescription", ResIDDescription)
            ' The element is appended to the document itself, which makes it the root. An
            ' XmlDocument allows only one root element, so a second call on the same document
            ' fails, and that error is only passed to ProcesarExcepcion.
            xmdDocuentoXML.AppendChild(myElement)
        Catch oe As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(oe, "xeEngRibbonControl.AgregarElementoXML", False, Nothing, False)
        End Try
    End Sub

    Public Sub CargarRegistro(ByVal drRegistro As DataRow, Optional ByVal bLocal As Boolean = False)

        Try
            With drRegistro
                ' Val on the text form turns DBNull, which becomes empty text, into 0, and it
                ' reads only a leading number, so "12abc" gives 12. The Double result is then
                ' converted to Long implicitly.
                If bLocal Then ControlID = Val(.Item("ControlID").ToString)
                ControlIDBase = Val(.Item("ControlIDBase").ToString)
                ProductID = Val(.Item("ProductID").ToString)
                ModuleID = Val(.Item("ModuleID").ToString)
                ControlCaption = .Item("ControlCaption").ToString
                ControlDescription = .Item("ControlDescription").ToString
                ControlExecute = .Item("ControlExecute").ToString
                IconFile = .Item("IconFile").ToString
                ' The text is converted to Boolean implicitly. "True", "False" and numeric text
                ' all convert, but an empty value from DBNull throws. That stops the load and
                ' leaves every field below this line at its earlier value.
                SystemButton = .Item("SystemButton").ToString
                SystemButtonOrder = Val(.Item("SystemButtonOrder").ToString)
                SystemButtonBeginGroup = .Item("SystemButtonBeginGroup").ToString
                SystemButtonParentID = Val(.Item("SystemButtonParentID").ToString)
                QuickAccessShow = .Item("QuickAccessShow").ToString
                QuickAccessSection = .Item("QuickAccessSection").ToString
                QuickAccessCaption = .Item("QuickAccessCaption").ToString
                QuickAccessOrder = Val(.Item("QuickAccessOrder").ToString)
                Shortcut = .Item("Shortcut").ToString
                ResID = Val(.Item("ResID").ToString)
                ResIDDescription = Val(.Item("ResIDDescription").ToString)
            End With
        Catch oe As Exception
            LANMELIN.Base.NucleoLANMELIN.Excepciones.ProcesarExcepcion(oe, "xeEngRibbonControl.CargarRegistro", False, Nothing, False)
            Exit Sub
        End Try

    End Sub


End Class
