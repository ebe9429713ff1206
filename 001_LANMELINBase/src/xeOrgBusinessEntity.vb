' Represents a row of orgBusinessEntity on top of xeObject, which receives the table name, key
' column and id from the constructors. Every property setter stores the value in its backing field
' and passes the property name and value to EstablecerPropiedad; the BusinessEntityID setter also
' rebuilds FiltroBase. The shared Empresas list caches instances. EmpresaID returns a cached
' entity or constructs one, and the id constructor adds itself to the cache and loads
' InformacionEmpresa. EmpresaClave resolves a BusinessEntityKey to an id, through the cache or a
' database lookup, before delegating to EmpresaID.
Option Explicit On
Option Strict Off
Imports System.Collections.Generic
Public Class xeOrgBusinessEntity
    Inherits xeObject
    Private _BusinessEntityID As Int64
    ''' <summary>
    ''' This setter and every setter below follow one pattern: assign the field first, then call
    ''' EstablecerPropiedad with the property's own name and the new value. A new property must
    ''' repeat both steps, or the base class never receives its value.
    ''' </summary>
    Public Property BusinessEntityID() As Int64
        Get
            Return _BusinessEntityID
        End Get
        Set(ByVal Value As Int64)
            _BusinessEntityID = Value
            EstablecerPropiedad("BusinessEntityID", _BusinessEntityID)
            ' Rebuilt on every assignment, so FiltroBase always holds the equality condition for
            ' the current id. Setting 42, for example, replaces any earlier condition with the one
            ' InCondicion builds for BusinessEntityID, 42, no delimiter and "=".
            FiltroBase = NucleoBaseDatos.GeneradorSQL.InCondicion("BusinessEntityID", _BusinessEntityID, "", "=")
        End Set
    End Property
    Private _AltID As Int64
    Public Property AltID() As Int64
        Get
            Return _AltID
        End Get
        Set(ByVal Value As Int64)
            _AltID = Value
            EstablecerPropiedad("AltID", _AltID)
        End Set
    End Property
    Private _BusinessEntityTypeID As Int32
    Public Property BusinessEntityTypeID() As Int32
        Get
            Return _BusinessEntityTypeID
        End Get
        Set(ByVal Value As Int32)
            _BusinessEntityTypeID = Value
            EstablecerPropiedad("BusinessEntityTypeID", _BusinessEntityTypeID)
        End Set
    End Property
    Private _BusinessEntityCompanyTypeID As Int64
    Public Property BusinessEntityCompanyTypeID() As Int64
        Get
            Return _BusinessEntityCompanyTypeID
        End Get
        Set(ByVal Value As Int64)
            _BusinessEntityCompanyTypeID = Value
            EstablecerPropiedad("BusinessEntityCompanyTypeID", _BusinessEntityCompanyTypeID)
        End Set
    End Property
    Private _CorporateBusinessEntityID As Int64
    Public Property CorporateBusinessEntityID() As Int64
        Get
            Return _CorporateBusinessEntityID
        End Get
        Set(ByVal Value As Int64)
            _CorporateBusinessEntityID = Value
            EstablecerPropiedad("CorporateBusinessEntityID", _CorporateBusinessEntityID)
        End Set
    End Property
    Private _ContactID As Int64
    Public Property ContactID() As Int64
        Get
            Return _ContactID
        End Get
        Set(ByVal Value As Int64)
            _ContactID = Value
            EstablecerPropiedad("ContactID", _ContactID)
        End Set
    End Property
    Private _OfficialName As String
    Public Property OfficialName() As String
        Get
            Return _OfficialName
        End Get
        Set(ByVal Value As String)
            _OfficialName = Value
            EstablecerPropiedad("OfficialName", _OfficialName)
        End Set
    End Property
    Private _CommercialName As String
    Public Property CommercialName() As String
        Get
            Return _CommercialName
        End Get
        Set(ByVal Value As String)
            _CommercialName = Value
            EstablecerPropiedad("CommercialName", _CommercialName)
        End Set
    End Property
    Private _CompanyTypeName As String
    Public Property CompanyTypeName() As String
        Get
            Return _CompanyTypeName
        End Get
        Set(ByVal Value As String)
            _CompanyTypeName = Value
            EstablecerPropiedad("CompanyTypeName", _CompanyTypeName)
        End Set
    End Property
    Private _CategoryTypeID As Int64
    Public Property CategoryTypeID() As Int64
        Get
            Return _CategoryTypeID
        End Get
        Set(ByVal Value As Int64)
            _CategoryTypeID = Value
            EstablecerPropiedad("CategoryTypeID", _CategoryTypeID)
        End Set
    End Property
    Private _CountryID As Int32
    Public Property CountryID() As Int32
        Get
            Return _CountryID
        End Get
        Set(ByVal Value As Int32)
            _CountryID = Value
            EstablecerPropiedad("CountryID", _CountryID)
        End Set
    End Property
    Private _LanguageID As Int32
    Public Property LanguageID() As Int32
        Get
            Return _LanguageID
        End Get
        Set(ByVal Value As Int32)
            _LanguageID = Value
            EstablecerPropiedad("LanguageID", _LanguageID)
        End Set
    End Property
    Private _Picture As String
    Public Property Picture() As String
        Get
            Return _Picture
        End Get
        Set(ByVal Value As String)
            _Picture = Value
            EstablecerPropiedad("Picture", _Picture)
        End Set
    End Property
    Private _PathLogo As String
    Public Property PathLogo() As String
        Get
            Return _PathLogo
        End Get
        Set(ByVal Value As String)
            _PathLogo = Value
            EstablecerPropiedad("PathLogo", _PathLogo)
        End Set
    End Property
    Private _StatusExtraID As Int32
    Public Property StatusExtraID() As Int32
        Get
            Return _StatusExtraID
        End Get
        Set(ByVal Value As Int32)
            _StatusExtraID = Value
            EstablecerPropiedad("StatusExtraID", _StatusExtraID)
        End Set
    End Property
    Private _Comments As String
    Public Property Comments() As String
        Get
            Return _Comments
        End Get
        Set(ByVal Value As String)
            _Comments = Value
            EstablecerPropiedad("Comments", _Comments)
        End Set
    End Property
    Private _IsCorporate As Boolean
    Public Property IsCorporate() As Boolean
        Get
            Return _IsCorporate
        End Get
        Set(ByVal Value As Boolean)
            _IsCorporate = Value
            EstablecerPropiedad("IsCorporate", _IsCorporate)
        End Set
    End Property
    Private _IsOwned As Boolean
    Public Property IsOwned() As Boolean
        Get
            Return _IsOwned
        End Get
        Set(ByVal Value As Boolean)
            _IsOwned = Value
            EstablecerPropiedad("IsOwned", _IsOwned)
        End Set
    End Property
    ''' <summary>
    ''' Creation and deletion times are held as String rather than Date, so whatever text is
    ''' assigned reaches EstablecerPropiedad unparsed and unchecked.
    ''' </summary>
    Private _CreatedOn As String
    Public Property CreatedOn() As String
        Get
            Return _CreatedOn
        End Get
        Set(ByVal Value As String)
            _CreatedOn = Value
            EstablecerPropiedad("CreatedOn", _CreatedOn)
        End Set
    End Property
    Private _CreatedBy As Int64
    Public Property CreatedBy() As Int64
        Get
            Return _CreatedBy
        End Get
        Set(ByVal Value As Int64)
            _CreatedBy = Value
            EstablecerPropiedad("CreatedBy", _CreatedBy)
        End Set
    End Property
    Private _DeletedOn As String
    Public Property DeletedOn() As String
        Get
            Return _DeletedOn
        End Get
        Set(ByVal Value As String)
            _DeletedOn = Value
            EstablecerPropiedad("DeletedOn", _DeletedOn)
        End Set
    End Property
    Private _DeletedBy As Int64
    Public Property DeletedBy() As Int64
        Get
            Return _DeletedBy
        End Get
        Set(ByVal Value As Int64)
            _DeletedBy = Value
            EstablecerPropiedad("DeletedBy", _DeletedBy)
        End Set
    End Property
    Private _UserID As Int64
    Public Property UserID() As Int64
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Int64)
            _UserID = Value
            EstablecerPropiedad("UserID", _UserID)
        End Set
    End Property
    Private _AltIDBACl As Int64
    Public Property AltIDBACl() As Int64
        Get
            Return _AltIDBACl
        End Get
        Set(ByVal Value As Int64)
            _AltIDBACl = Value
            EstablecerPropiedad("AltIDBACl", _AltIDBACl)
        End Set
    End Property
    Private _AltIDBASup As Int64
    Public Property AltIDBASup() As Int64
        Get
            Return _AltIDBASup
        End Get
        Set(ByVal Value As Int64)
            _AltIDBASup = Value
            EstablecerPropiedad("AltIDBASup", _AltIDBASup)
        End Set
    End Property
    Private _RegionID As Int64
    Public Property RegionID() As Int64
        Get
            Return _RegionID
        End Get
        Set(ByVal Value As Int64)
            _RegionID = Value
            EstablecerPropiedad("RegionID", _RegionID)
        End Set
    End Property
    Private _Custom1 As String
    Public Property Custom1() As String
        Get
            Return _Custom1
        End Get
        Set(ByVal Value As String)
            _Custom1 = Value
            EstablecerPropiedad("Custom1", _Custom1)
        End Set
    End Property
    Private _Custom2 As String
    Public Property Custom2() As String
        Get
            Return _Custom2
        End Get
        Set(ByVal Value As String)
            _Custom2 = Value
            EstablecerPropiedad("Custom2", _Custom2)
        End Set
    End Property
    Private _Custom3 As String
    Public Property Custom3() As String
        Get
            Return _Custom3
        End Get
        Set(ByVal Value As String)
            _Custom3 = Value
            EstablecerPropiedad("Custom3", _Custom3)
        End Set
    End Property
    Private _Custom4 As String
    Public Property Custom4() As String
        Get
            Return _Custom4
        End Get
        Set(ByVal Value As String)
            _Custom4 = Value
            EstablecerPropiedad("Custom4", _Custom4)
        End Set
    End Property
    Private _Custom5 As String
    Public Property Custom5() As String
        Get
            Return _Custom5
        End Get
        Set(ByVal Value As String)
            _Custom5 = Value
            EstablecerPropiedad("Custom5", _Custom5)
        End Set
    End Property
    Private _VersionSync As Int64
    Public Property VersionSync() As Int64
        Get
            Return _VersionSync
        End Get
        Set(ByVal Value As Int64)
            _VersionSync = Value
            EstablecerPropiedad("VersionSync", _VersionSync)
        End Set
    End Property
    Private _XMLImportDocumentTypeID As Int32
    Public Property XMLImportDocumentTypeID() As Int32
        Get
            Return _XMLImportDocumentTypeID
        End Get
        Set(ByVal Value As Int32)
            _XMLImportDocumentTypeID = Value
            EstablecerPropiedad("XMLImportDocumentTypeID", _XMLImportDocumentTypeID)
        End Set
    End Property
    Private _XMLImportUseProductKey As Int32
    Public Property XMLImportUseProductKey() As Int32
        Get
            Return _XMLImportUseProductKey
        End Get
        Set(ByVal Value As Int32)
            _XMLImportUseProductKey = Value
            EstablecerPropiedad("XMLImportUseProductKey", _XMLImportUseProductKey)
        End Set
    End Property
    Private _BusinessEntityKey As String
    Public Property BusinessEntityKey() As String
        Get
            Return _BusinessEntityKey
        End Get
        Set(ByVal Value As String)
            _BusinessEntityKey = Value
            EstablecerPropiedad("BusinessEntityKey", _BusinessEntityKey)
        End Set
    End Property

    ''' <summary>
    ''' Passing -1 keeps the instance out of Empresas and leaves InformacionEmpresa as Nothing, so
    ''' RFC returns an empty string for it.
    ''' </summary>
    Public Sub New()
        MyBase.New("orgBusinessEntity", "BusinessEntityID", -1)
    End Sub
    ''' <summary>
    ''' Only a positive id is cached and gets its main information; for 0 or a negative id only the
    ''' base constructor runs.
    ''' </summary>
    Public Sub New(ByVal lBusinessEntityID As Long)
        MyBase.New("orgBusinessEntity", "BusinessEntityID", lBusinessEntityID)
        Try
            If lBusinessEntityID > 0 Then
                ' The object is added before its main information is loaded. If that load fails,
                ' the Catch takes it out of the cache again. Calling this constructor
                ' for an id already in the list adds a second entry, and lookups return the first
                ' one, which is why EmpresaID checks the list before constructing.
                Empresas.Add(Me)
                InformacionEmpresa = xeOrgBusinessEntityMainInfo.InformacionEmpresaID(lBusinessEntityID)
            End If
        Catch ex As Exception
            ' The exception is not rethrown, so whoever constructed the object still receives it,
            ' uncached and with InformacionEmpresa possibly still Nothing.
            Empresas.Remove(Me)
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgBusinessEntity.New", False, Nothing, False)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' The return type is unspecified, so under Option Strict Off the function returns Object. The
    ''' value comes from Cadenas.RFC applied to the OfficialNumber of InformacionEmpresa. If that
    ''' call throws, the Catch has no Return, and the function ends by returning Nothing.
    ''' </summary>
    Public Function RFC()
        Try
            If (Not InformacionEmpresa Is Nothing) Then
                Return NucleoLANMELIN.Cadenas.RFC(InformacionEmpresa.OfficialNumber)
            Else
                Return ""
            End If
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgBusinessEntity.RFC", False, Nothing, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Process-wide cache read by EmpresaID and EmpresaClave. Entries are appended by the id
    ''' constructor, and this class removes one only when that constructor fails, so the list grows
    ''' as entities are loaded.
    ''' </summary>
    Public Shared Empresas As New List(Of xeOrgBusinessEntity)
    ''' <summary>
    ''' Set by the id constructor. It stays Nothing for the parameterless constructor or when
    ''' loading fails, which is why RFC checks it first.
    ''' </summary>
    Public InformacionEmpresa As xeOrgBusinessEntityMainInfo
    ''' <summary>
    ''' Scans the cache first, so repeated calls for one id return the same instance: the first
    ''' EmpresaID(7) constructs and caches, and the second finds it in the loop. An id of 0 or below
    ''' that misses the cache throws inside the Try, so the caller gets whatever ProcesarExcepcion
    ''' returns rather than an exception.
    ''' </summary>
    Public Shared Function EmpresaID(lBusinessEntityID As Long) As xeOrgBusinessEntity
        Try
            For Each e As xeOrgBusinessEntity In Empresas
                If e.BusinessEntityID = lBusinessEntityID Then
                    Return e
                End If
            Next

            ' A positive id that missed the cache is constructed, and the constructor adds the new
            ' instance to Empresas itself; if its loading fails, the instance is still returned
            ' here but is not cached.
            If lBusinessEntityID > 0 Then
                Return New xeOrgBusinessEntity(lBusinessEntityID)
            Else
                Throw New Exception("No se pudo cargar la empresa ID " & CStr(lBusinessEntityID))
            End If
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgBusinessEntity.EmpresaID", False, Nothing, False)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Every entity found in the database is handed to EmpresaID, so a lookup by key and a lookup
    ''' by id share the same cached instance.
    ''' </summary>
    Public Shared Function EmpresaClave(sBusinessEntityKey As String) As xeOrgBusinessEntity
        Try
            ' Visual Basic string equality treats Nothing as "", so a Nothing key is rejected here
            ' as well.
            If sBusinessEntityKey = "" Then Throw New Exception("BusinessEntityKey no puede ser una cadena vacia.")

            ' Matches against the key held by each cached instance. An entity cached without its
            ' BusinessEntityKey filled cannot match here and falls through to the database query.
            For Each e As xeOrgBusinessEntity In Empresas
                If e.BusinessEntityKey = sBusinessEntityKey Then
                    Return e
                End If
            Next
            Dim Tabla As NucleoBaseDatos.TablaBase = NucleoBaseDatos.TablaBase.s("orgBusinessEntity")
            ' Buscar returns the BusinessEntityID column of a row matching the key. Val turns an
            ' empty or non-numeric result into 0, which leads to Return Nothing, so an unknown key
            ' yields Nothing rather than an error.
            Dim lBusinessEntityID As Long = Val(Tabla.Buscar(
                {NucleoBaseDatos.GeneradorSQL.InCondicion("BusinessEntityKey", sBusinessEntityKey, "'", "=")
            }, "BusinessEntityID", "OR"))
            If lBusinessEntityID > 0 Then
                Return EmpresaID(lBusinessEntityID)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeOrgBusinessEntity.EmpresaClave", False, Nothing, False)
        Finally

        End Try

    End Function
End Class
