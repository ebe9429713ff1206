' Holds the connection details of one data source (type, source, catalog, user, password) and
' moves them between the rtAppDataSource table, DataRows and XML. The constructors that take input
' load through CargarRegistro, which copies one row into the public fields. Guardar writes the
' fields back as an update or an insert, depending on whether a row with the same DataSourceID
' exists. The shared TablaBase is resolved by name on first use and reused, and the shared
' OrigenesDatos and TablaOrigenesDatos list the stored sources.
Imports System.Xml
Imports LANMELIN.Base.NucleoBaseDatos

Public Class rtAppDataSource

    Public DataSourceID As Long
    Enum DataSourceType
        MSAccess = 1
        MSSQLServer = 2
    End Enum
    Public DataSourceTypeID As DataSourceType
    Public DataSource As String
    Public Catalog As String
    Public User As String
    Public Password As String

    Private Shared _TablaBase
    Public Shared ReadOnly Property TablaBase As TablaBase
        Get
            ' Resolved on first access and kept in a shared field, so every instance and every
            ' shared method uses the same TablaBase.
            If IsNothing(_TablaBase) Then _TablaBase = TablaBase.s("rtAppDataSource")
            Return _TablaBase
        End Get
    End Property

    Sub New()

    End Sub

    ''' <summary>
    ''' Loads the row whose DataSourceID matches. When none matches, the fields keep their defaults:
    ''' numeric fields 0 and strings Nothing.
    ''' </summary>
    Public Sub New(lDataSourceID As Long)
        Try
            Dim sWhere = {GeneradorSQL.InCondicion("DataSourceID", lDataSourceID, "", "=")}
            Dim dtData = TablaBase.CrearVista(sWhere, "Or").Tabla
            If dtData.Rows.Count > 0 Then CargarRegistro(dtData.Rows(0))
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppDataSource.New", False, Nothing, False)
        End Try
    End Sub

    Public Sub New(drRegistro As DataRow)
        Try
            CargarRegistro(drRegistro)
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppDataSource.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The root element name is compared case-insensitively, and only the first row of the first
    ''' table the DataSet infers is read. Both checks throw inside the Try, so their errors reach
    ''' ProcesarExcepcion and the fields stay at their defaults.
    ''' </summary>
    Public Sub New(sArchivoXML As String)
        Try
            Dim xmlDocumento As XmlDocument = New XmlDocument
            Dim dsDatos As DataSet = New DataSet
            Dim dtTabla As DataTable = New DataTable
            ' With no resolver, the document does not fetch external resources such as DTDs
            ' referenced by the file.
            xmlDocumento.XmlResolver = Nothing
            xmlDocumento.Load(sArchivoXML)
            If UCase(xmlDocumento.DocumentElement.Name) = UCase("rtAppDataSource") Then
                dsDatos.ReadXml(New XmlNodeReader(xmlDocumento))
            Else : Throw New Exception("Estructura invalida para el objeto 'rtAppDataSource'")
            End If
            If dsDatos.Tables(0).Rows.Count > 0 Then
                CargarRegistro(dsDatos.Tables(0).Rows(0))
            Else : Throw New Exception("El archivo tiene la estructura correcta, pero no contiene información.")
            End If
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppDataSource.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' DataSourceTypeID takes whatever number Val produces. Values other than 1 or 2 are kept as
    ''' undeclared enum values, and blanks become 0.
    ''' </summary>
    Private Sub CargarRegistro(drRegistro As DataRow)
        Try
            With drRegistro
                DataSourceID = Val(.Item("DataSourceID").ToString)
                DataSourceTypeID = Val(.Item("DataSourceTypeID").ToString)
                DataSource = .Item("DataSource").ToString
                Catalog = .Item("Catalog").ToString
                User = .Item("User").ToString
                Password = .Item("Password").ToString
            End With
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppDataSource.CargarRegistro", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' DataSourceID appears only in the filter and not among the written fields. An insert
    ''' therefore does not set it from this instance, and the instance's DataSourceID is not updated
    ''' afterwards.
    ''' </summary>
    Public Sub Guardar()
        Try
            Dim sWhere = {GeneradorSQL.InCondicion("DataSourceID", DataSourceID, "", "=")}
            Dim sCampos = {
                GeneradorSQL.InSentencia("DataSourceTypeID", DataSourceTypeID, ""),
                GeneradorSQL.InSentencia("DataSource", DataSource, """"),
                GeneradorSQL.InSentencia("Catalog", Catalog, """"),
                GeneradorSQL.InSentencia("User", User, """"),
                GeneradorSQL.InSentencia("Password", Password, """")
                }
            ' Reading first chooses between Actualizar and Agregar, so saving twice with the same
            ' id updates the row rather than adding another.
            Dim dtData = TablaBase.CrearVista(sWhere, "Or").Tabla
            If dtData.Rows.Count > 0 Then
                TablaBase.Actualizar(sCampos, sWhere, "Or")
            Else : TablaBase.Agregar(sCampos)
            End If
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppDataSource.Guardar", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The element is appended to the document itself, so it becomes the root. XmlDocument allows
    ''' only one root element, so calling this on a document that already has one throws, and
    ''' ProcesarExcepcion receives the error.
    ''' </summary>
    Public Sub AgregarElementoXML(xmdDocuentoXML As XmlDocument)
        Try
            Dim xmlElemento As XmlElement = xmdDocuentoXML.CreateElement("rtAppDataSource")
            With xmlElemento
                .SetAttribute("DataSourceID", DataSourceID)
                .SetAttribute("DataSourceTypeID", DataSourceTypeID)
                .SetAttribute("DataSource", DataSource)
                .SetAttribute("Catalog", Catalog)
                .SetAttribute("User", User)
                .SetAttribute("Password", Password)
            End With
            xmdDocuentoXML.AppendChild(xmlElemento)
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppDataSource.AgregarElementoXML", False, Nothing, False)
        End Try
    End Sub

    Public Shared Function OrigenesDatos() As List(Of rtAppDataSource)
        Try
            Dim lOrigenesDatos As New List(Of rtAppDataSource)
            ' Each row returned for an empty condition list becomes one instance through the
            ' DataRow constructor.
            Dim dtArchivos = TablaBase.CrearVista({}, "Or").Tabla
            For Each dr As DataRow In dtArchivos.Rows
                lOrigenesDatos.Add(New rtAppDataSource(dr))
            Next
            Return lOrigenesDatos
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppDataSource.OrigenesDatos", False, Nothing, False)
        End Try
    End Function

    Public Shared Function TablaOrigenesDatos() As DataTable
        Try
            ' Returns the table view as rows rather than as rtAppDataSource objects.
            Return TablaBase.CrearVista().Tabla
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppDataSource.OrigenesDatos", False, Nothing, False)
        End Try
    End Function


End Class
