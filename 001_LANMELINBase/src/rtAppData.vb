' Describes one data definition of an application: its DataSourceID, key, display, value and
' filter columns, its kind, and a DataValue that is used to reach the rows to read. Records are
' loaded from a DataRow and saved through the inherited Guardar, using SQL fragments built by
' GeneradorSQL. The rows behind the definition are read and cached per instance by ObtenerTabla
' and ObtenerTablaIn. Editing goes through the d_ properties: RevertirDiseño copies the committed
' values into them, the editor changes them, and DetenerDiseño either writes them to the database
' and back into the committed properties or discards them.
Imports LANMELIN.Base.NucleoBaseDatos

Public Class rtAppData
    Inherits rtAppObject
    Implements iAppObject

    ''' <summary>
    ''' Shared by every instance. GuardarTabla and GuardarDiseño save to it, and they read UltimoID
    ''' from it when the instance has no DataID yet.
    ''' </summary>
    Public Shared TablaBase As TablaBase = New TablaBase("rtAppData", True)

    Public Property DataID As Long Implements iAppObject.ID
    Property DataSourceID As Long = 0
    Property PrimaryKey As String
    Property Name As String
    Property DisplayMember As String
    Property ValueMember As String
    Property FilterMember As String
    Property DataTypeID As Integer = 0
    Property DataValue As String


    ''' <summary>
    ''' Numeric kinds stored in DataTypeID. The parameterless constructor defaults the design copy
    ''' to StoredProcedure (1).
    ''' </summary>
    Public Enum DataType
        StoredProcedure = 1
        SQLValue = 2
        LANMELINFunction = 3
    End Enum

    ''' <summary>
    ''' Defaults are set on the d_ design copies only, so Name stays Nothing and DataTypeID stays 0
    ''' until GuardarDiseño copies the design values across.
    ''' </summary>
    Public Sub New()
        d_Name = "NuevaTabla"
        d_DataTypeID = DataType.StoredProcedure
    End Sub

    Public Sub New(AppAplicacion As rtApplication)
        MyBase.New(AppAplicacion)
    End Sub

    Public Sub New(AppAplicacion As rtApplication, drRegistro As DataRow)
        MyBase.New(AppAplicacion)
        CargarObjetoRegistro(drRegistro)
    End Sub

    ''' <summary>
    ''' Each numeric column goes through Val on its text, so DBNull or an empty value becomes 0 and
    ''' text such as "12abc" becomes 12. A missing column throws inside the Try, and the fields read
    ''' before it stay set.
    ''' </summary>
    Public Sub CargarObjetoRegistro(drRegistro As DataRow) Implements iAppObject.CargarObjetoRegistro
        Try
            With drRegistro
                DataID = Val(.Item("DataID").ToString)
                PrimaryKey = .Item("PrimaryKey").ToString
                DataSourceID = Val(.Item("DataSourceID").ToString)
                ValueMember = .Item("ValueMember").ToString
                DisplayMember = .Item("DisplayMember").ToString
                FilterMember = .Item("FilterMember").ToString
                Name = .Item("Name").ToString
                DataTypeID = Val(.Item("DataTypeID").ToString)
                DataValue = .Item("DataValue").ToString
            End With
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppData.CargarRegistro", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the field assignments for a save from the committed properties, with
    ''' Aplicacion.SentenciaAplicacion first. Numeric fields get an empty quote string and text
    ''' fields get a single quote.
    ''' </summary>
    Public Function SentenciasSql() As String()
        Try
            Return {Aplicacion.SentenciaAplicacion,
                    GeneradorSQL.InSentencia("DataSourceID", DataSourceID, ""),
                    GeneradorSQL.InSentencia("PrimaryKey", PrimaryKey, "'"),
                    GeneradorSQL.InSentencia("Name", Name, "'"),
                    GeneradorSQL.InSentencia("ValueMember", ValueMember, "'"),
                    GeneradorSQL.InSentencia("DisplayMember", DisplayMember, "'"),
                    GeneradorSQL.InSentencia("FilterMember", FilterMember, "'"),
                    GeneradorSQL.InSentencia("DataTypeID", DataTypeID, ""),
                    GeneradorSQL.InSentencia("DataValue", DataValue, "'")
                    }
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppData.SentenciasSql", False, Nothing, False)
        End Try

    End Function

    Public Function FiltrosSql() As String()
        Try

            ' Rows are matched on DataID equality alone, so the save is aimed at this instance's
            ' DataID.
            Return {GeneradorSQL.InCondicion("DataID", DataID, "", "=")}


        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppData.SentenciasSql", False, Nothing, False)
        End Try
    End Function

    Public Sub GuardarTabla()
        Try
            Guardar(TablaBase, SentenciasSql, FiltrosSql, "And")
            ' This must run after Guardar. A DataID below 1 means the instance had no id, so the
            ' newest DataID is read back; without it, a second save would again filter on the
            ' unset id.
            If DataID < 1 Then DataID = TablaBase.UltimoID("DataID")
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppData.GuardarTabla", False, Nothing, False)
        End Try
    End Sub

    Private _TablaDatos As DataTable
    Private _IdsTablaDatos As String

    ''' <summary>
    ''' The loaded table is cached. The cache is shared with ObtenerTablaIn, so a table loaded
    ''' by either method is returned here until bRecargar is True; ObtenerTablaIn returns it only
    ''' for the same id list.
    ''' </summary>
    Public Function ObtenerTabla(Optional bRecargar As Boolean = False) As DataTable
        Try
            If _TablaDatos IsNot Nothing AndAlso bRecargar = False Then
                Return _TablaDatos
            End If
            Dim tbNodoDatos As TablaBase
            ' DataValue is handed to TablaBase.s, and the view of the TablaBase it returns
            ' supplies the rows. Changing DataValue therefore has no effect on an already cached
            ' table until bRecargar is True.
            tbNodoDatos = TablaBase.s(DataValue)
            _TablaDatos = tbNodoDatos.CrearVista().Tabla
            ' Clearing the id list marks the cache as the unfiltered table, so a later
            ' ObtenerTablaIn with a non-empty id list reloads instead of returning it.
            _IdsTablaDatos = Nothing
            Return _TablaDatos
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppData.ObtenerTabla", False, Nothing, False)
        End Try

    End Function

    Public Function ObtenerTablaIn(lIds As String, Optional bRecargar As Boolean = False) As DataTable
        Try
            ' String.Equals treats Nothing and "" as different. After ObtenerTabla, a call with
            ' Nothing returns the full cached table, while a call with "" falls through to the
            ' empty-table case.
            If _TablaDatos IsNot Nothing AndAlso bRecargar = False AndAlso String.Equals(_IdsTablaDatos, lIds) Then
                Return _TablaDatos
            End If
            ' An empty list returns a fresh empty table and leaves the cache and the stored id
            ' list untouched.
            If lIds = "" Then
                Return New DataTable
            End If
            Dim tbNodoDatos As TablaBase
            tbNodoDatos = TablaBase.s(DataValue)
            ' The id list is passed with the PrimaryKey column name to CrearVista. Storing the
            ' list afterwards lets a repeat call with the same text be served from the cache.
            _TablaDatos = tbNodoDatos.CrearVista(lIds, PrimaryKey).Tabla
            _IdsTablaDatos = lIds
            Return _TablaDatos
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppData.ObtenerTablaIn", False, Nothing, False)
        End Try

    End Function

    Public Function ObtenerDatos() As DataView
        ' Uses the cached table when there is one, so the view reflects whatever ObtenerTabla or
        ' ObtenerTablaIn last loaded, including a table read for an id list.
        Return ObtenerTabla().DefaultView
    End Function

    ''' <summary>
    ''' Columns added without a type are String columns, so the IDs come back as the text "1" to
    ''' "4". Convert them before comparing with the numeric DataTypeID.
    ''' </summary>
    Public Shared Function TablaTipos() As System.Data.DataTable
        Try
            Dim dtTabla As New System.Data.DataTable
            With dtTabla
                .Columns.Add("ID")
                .Columns.Add("Nombre")
                .Rows.Add(1, "Procedimiento almacenado")
                .Rows.Add(2, "Instruccion SQL")
                .Rows.Add(3, "Archivo XML")
                .Rows.Add(4, "Libro excel")
            End With
            Return dtTabla
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppData.TablaTipos", False, Nothing, False)
        End Try
    End Function

#Region "Propiedades temporales"


    Public Property d_DataSourceID As Long
    Public Property d_PrimaryKey As String
    Public Property d_Name As String
    Public Property d_DisplayMember As String
    Public Property d_ValueMember As String
    Public Property d_FilterMember As String
    Public Property d_DataTypeID As Long
    Public Property d_DataValue As String
    Public Property d_Eliminado As Boolean

    ''' <summary>
    ''' Ends an edit session. True persists the d_ values; False copies the committed values back
    ''' over them.
    ''' </summary>
    Public Sub DetenerDiseño(bGuardar As Boolean)
        Try
            If bGuardar Then
                GuardarDiseño()
            Else : RevertirDiseño()
            End If
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppFunction.DetenerDiseño", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the d_ values with the same columns as SentenciasSql, then copies them into the
    ''' committed properties. The copy comes after Guardar inside the Try, so if the save throws,
    ''' the committed values keep their old state and the design values stay pending.
    ''' </summary>
    Private Sub GuardarDiseño()
        Try
            Dim lwhere As String() = {GeneradorSQL.InCondicion("DataID", DataID, "", "=")}
            Dim lsent As String() = {Aplicacion.SentenciaAplicacion,
                                     GeneradorSQL.InSentencia("DataSourceID", d_DataSourceID, ""),
                                     GeneradorSQL.InSentencia("PrimaryKey", d_PrimaryKey, "'"),
                                     GeneradorSQL.InSentencia("Name", d_Name, "'"),
                                     GeneradorSQL.InSentencia("DisplayMember", d_DisplayMember, "'"),
                                     GeneradorSQL.InSentencia("ValueMember", d_ValueMember, "'"),
                                     GeneradorSQL.InSentencia("FilterMember", d_FilterMember, "'"),
                                     GeneradorSQL.InSentencia("DataTypeID", d_DataTypeID, ""),
                                     GeneradorSQL.InSentencia("DataValue", d_DataValue, "'")}
            Guardar(TablaBase, lsent, lwhere, "And")
            ' The id is read back before the copy, as in GuardarTabla, so the next save filters on
            ' the real DataID.
            If DataID < 1 Then DataID = TablaBase.UltimoID("DataID")
            With Me
                .DataSourceID = .d_DataSourceID
                .PrimaryKey = .d_PrimaryKey
                .Name = .d_Name
                .DisplayMember = .d_DisplayMember
                .ValueMember = .d_ValueMember
                .FilterMember = .d_FilterMember
                ' d_DataTypeID is a Long narrowed into the Integer DataTypeID. A value beyond the
                ' Integer range raises an overflow that the Catch handles, after the earlier
                ' fields were already copied and before DataValue is.
                .DataTypeID = .d_DataTypeID
                .DataValue = .d_DataValue
            End With
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppFunction.GuardarDiseño", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Calling this before editing fills the d_ properties from the committed ones. It also clears
    ''' d_Eliminado, which GuardarDiseño does not read.
    ''' </summary>
    Public Sub RevertirDiseño()
        Try
            d_Eliminado = False
            With Me
                .d_DataSourceID = .DataSourceID
                .d_PrimaryKey = .PrimaryKey
                .d_Name = .Name
                .d_DisplayMember = .DisplayMember
                .d_ValueMember = .ValueMember
                .d_FilterMember = .FilterMember
                .d_DataTypeID = .DataTypeID
                .d_DataValue = .DataValue
            End With
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "rtAppFunction.RevertirDiseño", False, Nothing, False)
        End Try
    End Sub

#End Region

End Class
