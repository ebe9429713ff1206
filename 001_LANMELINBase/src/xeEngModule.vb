' Represents one row of the engModule table: both constructors hand the table name "engModule",
' the key column "ModuleID" and an ID to the xeObject base. Every property setter first stores the
' value in its private backing field and then passes the property name and the new value to
' EstablecerPropiedad. Reads therefore come straight from the field, while every write also goes
' through the base. ObtenerParametro reads the engModuleParameter table through TablaBase, uses
' FiltroBase as its only condition, and returns the Value of the first row whose ParameterKey
' equals the requested key.
Imports LANMELIN.Base.NucleoLANMELIN
Imports LANMELIN.Base.NucleoBaseDatos

Public Class xeEngModule
    Inherits xeObject

    ''' <summary>
    ''' ModuleID has the same name as the key column given to the base constructor, and within this
    ''' class only its setter changes the backing field.
    ''' </summary>
    Property ModuleID As Long
        Get
            Return _ModuleID
        End Get
        Set(value As Long)
            _ModuleID = value
            ' Each setter works in this order: it stores the field first, then calls
            ' EstablecerPropiedad with a hand-written name string equal to the property name.
            ' Renaming a property does not update that string, so the two have to be changed
            ' together.
            EstablecerPropiedad("ModuleID", _ModuleID)
        End Set
    End Property
    Private _ModuleID As Long

    Property ModuleIDBase As Long
        Get
            Return _ModuleIDBase
        End Get
        Set(value As Long)
            _ModuleIDBase = value
            EstablecerPropiedad("ModuleIDBase", _ModuleIDBase)
        End Set
    End Property
    Private _ModuleIDBase As Long

    Property ParentModuleID As Long
        Get
            Return _ParentModuleID
        End Get
        Set(value As Long)
            _ParentModuleID = value
            EstablecerPropiedad("ParentModuleID", _ParentModuleID)
        End Set
    End Property
    Private _ParentModuleID As Long

    Property ProductID As Long
        Get
            Return _ProductID
        End Get
        Set(value As Long)
            _ProductID = value
            EstablecerPropiedad("ProductID", _ProductID)
        End Set
    End Property
    Private _ProductID As Long

    Property ModuleTypeID As Integer
        Get
            Return _ModuleTypeID
        End Get
        Set(value As Integer)
            _ModuleTypeID = value
            EstablecerPropiedad("ModuleTypeID", _ModuleTypeID)
        End Set
    End Property
    Private _ModuleTypeID As Integer

    Property ModuleName As String
        Get
            Return _ModuleName
        End Get
        Set(value As String)
            _ModuleName = value
            EstablecerPropiedad("ModuleName", _ModuleName)
        End Set
    End Property
    Private _ModuleName As String

    Property Icon As String
        Get
            Return _Icon
        End Get
        Set(value As String)
            _Icon = value
            EstablecerPropiedad("Icon", _Icon)
        End Set
    End Property
    Private _Icon As String

    Property PrintQuery As String
        Get
            Return _PrintQuery
        End Get
        Set(value As String)
            _PrintQuery = value
            EstablecerPropiedad("PrintQuery", _PrintQuery)
        End Set
    End Property
    Private _PrintQuery As String

    Property ModuleOrder As Integer
        Get
            Return _ModuleOrder
        End Get
        Set(value As Integer)
            _ModuleOrder = value
            EstablecerPropiedad("ModuleOrder", _ModuleOrder)
        End Set
    End Property
    Private _ModuleOrder As Integer

    Property Drl As String
        Get
            Return _Drl
        End Get
        Set(value As String)
            _Drl = value
            EstablecerPropiedad("Drl", _Drl)
        End Set
    End Property
    Private _Drl As String

    Property DLL As String
        Get
            Return _DLL
        End Get
        Set(value As String)
            _DLL = value
            EstablecerPropiedad("DLL", _DLL)
        End Set
    End Property
    Private _DLL As String

    Property DLLVersion As String
        Get
            Return _DLLVersion
        End Get
        Set(value As String)
            _DLLVersion = value
            EstablecerPropiedad("DLLVersion", _DLLVersion)
        End Set
    End Property
    Private _DLLVersion As String

    Property FctOnSelect As String
        Get
            Return _FctOnSelect
        End Get
        Set(value As String)
            _FctOnSelect = value
            EstablecerPropiedad("FctOnSelect", _FctOnSelect)
        End Set
    End Property
    Private _FctOnSelect As String

    Property FctOnRefresh As String
        Get
            Return _FctOnRefresh
        End Get
        Set(value As String)
            _FctOnRefresh = value
            EstablecerPropiedad("FctOnRefresh", _FctOnRefresh)
        End Set
    End Property
    Private _FctOnRefresh As String

    Property FctOnSave As String
        Get
            Return _FctOnSave
        End Get
        Set(value As String)
            _FctOnSave = value
            EstablecerPropiedad("FctOnSave", _FctOnSave)
        End Set
    End Property
    Private _FctOnSave As String

    Property FctOnPrint As String
        Get
            Return _FctOnPrint
        End Get
        Set(value As String)
            _FctOnPrint = value
            EstablecerPropiedad("FctOnPrint", _FctOnPrint)
        End Set
    End Property
    Private _FctOnPrint As String

    Property FctOnDblClick As String
        Get
            Return _FctOnDblClick
        End Get
        Set(value As String)
            _FctOnDblClick = value
            EstablecerPropiedad("FctOnDblClick", _FctOnDblClick)
        End Set
    End Property
    Private _FctOnDblClick As String

    Property FctOnDelete As String
        Get
            Return _FctOnDelete
        End Get
        Set(value As String)
            _FctOnDelete = value
            EstablecerPropiedad("FctOnDelete", _FctOnDelete)
        End Set
    End Property
    Private _FctOnDelete As String

    ''' <summary>
    ''' CreatedOn and DeletedOn are held as String rather than a date type, so whatever text form
    ''' the caller assigns is what reaches EstablecerPropiedad. CreatedBy and DeletedBy, by
    ''' contrast, are Long.
    ''' </summary>
    Property CreatedOn As String
        Get
            Return _CreatedOn
        End Get
        Set(value As String)
            _CreatedOn = value
            EstablecerPropiedad("CreatedOn", _CreatedOn)
        End Set
    End Property
    Private _CreatedOn As String

    Property CreatedBy As Long
        Get
            Return _CreatedBy
        End Get
        Set(value As Long)
            _CreatedBy = value
            EstablecerPropiedad("CreatedBy", _CreatedBy)
        End Set
    End Property
    Private _CreatedBy As Long

    Property DeletedOn As String
        Get
            Return _DeletedOn
        End Get
        Set(value As String)
            _DeletedOn = value
            EstablecerPropiedad("DeletedOn", _DeletedOn)
        End Set
    End Property
    Private _DeletedOn As String

    Property DeletedBy As Long
        Get
            Return _DeletedBy
        End Get
        Set(value As Long)
            _DeletedBy = value
            EstablecerPropiedad("DeletedBy", _DeletedBy)
        End Set
    End Property
    Private _DeletedBy As Long

    Property ModuleDescription As String
        Get
            Return _ModuleDescription
        End Get
        Set(value As String)
            _ModuleDescription = value
            EstablecerPropiedad("ModuleDescription", _ModuleDescription)
        End Set
    End Property
    Private _ModuleDescription As String

    Property CountryID As Long
        Get
            Return _CountryID
        End Get
        Set(value As Long)
            _CountryID = value
            EstablecerPropiedad("CountryID", _CountryID)
        End Set
    End Property
    Private _CountryID As Long

    Property Application As String
        Get
            Return _Application
        End Get
        Set(value As String)
            _Application = value
            EstablecerPropiedad("Application", _Application)
        End Set
    End Property
    Private _Application As String

    Property VersionSync As Long
        Get
            Return _VersionSync
        End Get
        Set(value As Long)
            _VersionSync = value
            EstablecerPropiedad("VersionSync", _VersionSync)
        End Set
    End Property
    Private _VersionSync As Long

    Property ResID As Long
        Get
            Return _ResID
        End Get
        Set(value As Long)
            _ResID = value
            EstablecerPropiedad("ResID", _ResID)
        End Set
    End Property
    Private _ResID As Long

    Property ResIDModuleDescription As Long
        Get
            Return _ResIDModuleDescription
        End Get
        Set(value As Long)
            _ResIDModuleDescription = value
            EstablecerPropiedad("ResIDModuleDescription", _ResIDModuleDescription)
        End Set
    End Property
    Private _ResIDModuleDescription As Long

    Property CPDocType As Integer
        Get
            Return _CPDocType
        End Get
        Set(value As Integer)
            _CPDocType = value
            EstablecerPropiedad("CPDocType", _CPDocType)
        End Set
    End Property
    Private _CPDocType As Integer

    ''' <summary>
    ''' Custom is the only Boolean property. Like the others, it holds its type default, here False,
    ''' until a caller sets it.
    ''' </summary>
    Property Custom As Boolean
        Get
            Return _Custom
        End Get
        Set(value As Boolean)
            _Custom = value
            EstablecerPropiedad("Custom", _Custom)
        End Set
    End Property
    Private _Custom As Boolean

    Sub New()
        ' Passes 0 as the ID, which is the same value _ModuleID already holds by default.
        MyBase.New("engModule", "ModuleID", 0)
    End Sub

    Sub New(ByVal lModuleID As Long)
        ' Passes the caller's ID to the base along with the table and key names. The _ModuleID
        ' field itself is not assigned here, so ModuleID reads 0 unless the base or a caller sets
        ' the property.
        MyBase.New("engModule", "ModuleID", lModuleID)
    End Sub

    ''' <summary>
    ''' Obtiene el valor del parámetro de configuración cuya ModuleParameterKey corresponda con la clave enviada.
    ''' </summary>
    ''' <param name="sClave">EngModuleParameter.ModuleParameterKey</param>
    ''' <returns>EngModuleParameter.value</returns>
    Public Function ObtenerParametro(ByVal sClave As String) As String
        Try
            ' TablaBase.s and CrearVista are called again on every lookup, so each call builds a
            ' fresh view and this object caches no parameter values.
            Dim tEngModuleParameter = TablaBase.s("engModuleParameter")
            ' FiltroBase is the single filter. With only one element, the "Or" combiner passed to
            ' CrearVista has nothing to join, so the view holds exactly the rows FiltroBase
            ' selects.
            Dim aFiltros() As String = {FiltroBase}
            Dim dtModuleParameter As DataTable = tEngModuleParameter.CrearVista(aFiltros, "Or").Tabla
            ' Scans in row order and returns on the first row whose key matches, so when two rows
            ' share a key the later one is never seen. For example, rows (A,1) then (A,2) give "1"
            ' for key A.
            For Each Registro As DataRow In dtModuleParameter.Rows
                ' Reads the columns ParameterKey and Value. A DBNull key becomes an empty string
                ' through ToString, so such a row matches only when sClave is itself empty.
                If Registro("ParameterKey").ToString() = sClave Then
                    Return Registro("Value").ToString()
                End If
            Next
            ' When no row matches, an empty string is returned, and a caller cannot tell this
            ' apart from a row whose Value is empty or DBNull.
            Return ""
        Catch ex As Exception
            ' Errors are not rethrown. The exception goes to Excepciones.ProcesarExcepcion, and
            ' its result, converted with CStr, is handed back as if it were the parameter value.
            Return CStr(Excepciones.ProcesarExcepcion(ex, "xeEngModule.ObtenerParametro", False, Nothing, False))
        End Try
    End Function

End Class
