' Models a tax scheme from engTaxType together with its component lines. Loading a scheme by ID
' also loads each matching engTaxTypeItem into Detalle, and each of those builds its own
' xeEngTaxItem. Two shared functions find a scheme through a table query: one returns the scheme
' flagged as default, the other returns one by ID. The ID search falls back to the default when no
' row matches, so a missing ID yields the default scheme, or Nothing if none is flagged.
Option Explicit On 

Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Imports LANMELIN.Base.NucleoBaseDatos
Imports LANMELIN.Base.NucleoLANMELIN


Public Class xeEngTaxType
    Inherits LANMELIN.Base.xeObject

    Private _TaxTypeID As Long
    Private _TaxTypeName As String
    Private _DefaultTax As Boolean
    ''' <summary>
    ''' Held as text, not as a date, so any date comparison is left to callers.
    ''' </summary>
    Private _ValidFrom As String
    Private _ForeignerDefaultTax As Boolean
    Private _SalesUp As Boolean
    Private _SalesUpID As Long

    ''' <summary>
    ''' The ID constructor fills this list. The parameterless constructor leaves it empty.
    ''' </summary>
    Public Detalle As New List(Of xeEngTaxTypeItem)

    Public Property TaxTypeID() As Long
        Get
            TaxTypeID = _TaxTypeID
        End Get
        Set(ByVal Value As Long)
            _TaxTypeID = Value
            EstablecerPropiedad("TaxTypeID", _TaxTypeID)
        End Set
    End Property

    Public Property TaxTypeName() As String
        Get
            TaxTypeName = _TaxTypeName
        End Get
        Set(ByVal Value As String)
            _TaxTypeName = Value
            EstablecerPropiedad("TaxTypeName", _TaxTypeName)
        End Set
    End Property

    Public Property DefaultTax() As Boolean
        Get
            DefaultTax = _DefaultTax
        End Get
        Set(ByVal Value As Boolean)
            _DefaultTax = Value
            EstablecerPropiedad("DefaultTax", _DefaultTax)
        End Set
    End Property

    Public Property ValidFrom() As String
        Get
            ValidFrom = _ValidFrom
        End Get
        Set(ByVal Value As String)
            _ValidFrom = Value
            EstablecerPropiedad("ValidFrom", _ValidFrom)
        End Set
    End Property

    Public Property ForeignerDefaultTax() As Boolean
        Get
            ForeignerDefaultTax = _ForeignerDefaultTax
        End Get
        Set(ByVal Value As Boolean)
            _ForeignerDefaultTax = Value
            EstablecerPropiedad("ForeignerDefaultTax", _ForeignerDefaultTax)
        End Set
    End Property

    Public Property SalesUp() As Boolean
        Get
            SalesUp = _SalesUp
        End Get
        Set(ByVal Value As Boolean)
            _SalesUp = Value
            EstablecerPropiedad("SalesUp", _SalesUp)
        End Set
    End Property

    Public Property SalesUpID() As Long
        Get
            SalesUpID = _SalesUpID
        End Get
        Set(ByVal Value As Long)
            _SalesUpID = Value
            EstablecerPropiedad("SalesUpID", _SalesUpID)
        End Set
    End Property

    Public Sub New()
        MyBase.New("engTaxType", "TaxTypeID", 0)
    End Sub

    Public Sub New(ByVal lTaxTypeID As Long)
        MyBase.New("engTaxType", "TaxTypeID", lTaxTypeID)
        Try
            Dim tbTaxTypeItem As TablaBase = TablaBase.s("engTaxTypeItem")
            ' Selects the TaxTypeItemID column of engTaxTypeItem using FiltroBase as it stands
            ' once MyBase.New has run. No member of this class assigns FiltroBase, so the detail
            ' rows follow whatever filter the base construction set.
            Dim lstTaxTypeItem As List(Of String) = tbTaxTypeItem.ListaColumna(New String() {FiltroBase}, "TaxTypeItemID", "OR")
            For Each sTaxTypeItem As String In lstTaxTypeItem
                ' Val followed by CLng turns each returned string into a key. Text that is not
                ' numeric becomes 0, and a line is then built with key 0.
                Detalle.Add(New xeEngTaxTypeItem(CLng(Val(sTaxTypeItem))))
            Next
        Catch ex As Exception
            ' A failure partway through the loop leaves Detalle holding the lines added before the
            ' error.
            ProcesarExcepcion(ex, "xeEngTaxType.New", False, Nothing, False)
        End Try
    End Sub

    Public Shared Function ImpuestoPredeterminado() As xeEngTaxType
        Try
            Dim tbTaxType As TablaBase = TablaBase.s("engTaxType")
            ' Looks for DefaultTax equal to -1, which is the value CInt(True) gives in VB.
            Dim tlNucleoSistema As DataTable = tbTaxType.CrearVista(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("DefaultTax", CInt(-1), "", "=")}, "Or").Tabla
            If tlNucleoSistema.Rows.Count > 0 Then
                ' If several schemes are flagged as default, only the first row returned is used,
                ' and it is reloaded through the ID constructor so that its Detalle is filled.
                ImpuestoPredeterminado = New xeEngTaxType(Val(tlNucleoSistema.Rows(0).Item("TaxTypeID").ToString))
            Else
                ImpuestoPredeterminado = Nothing
            End If
        Catch ex As Exception
            ImpuestoPredeterminado = ProcesarExcepcion(ex, "xeEngTaxType.ImpuestoPredeterminado", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Queries the table first rather than constructing directly, so a TaxTypeID with no row is
    ''' detected instead of producing an empty scheme.
    ''' </summary>
    Public Shared Function ObtenerImpuestoID(ByVal lTaxTypeID As Integer) As xeEngTaxType
        Try
            Dim tbTaxType As TablaBase = TablaBase.s("engTaxType")
            Dim tlNucleoSistema As DataTable = tbTaxType.CrearVista(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("TaxTypeID", lTaxTypeID, "", "=")}, "Or").Tabla
            If tlNucleoSistema.Rows.Count > 0 Then
                ObtenerImpuestoID = New xeEngTaxType(Val(tlNucleoSistema.Rows(0).Item("TaxTypeID").ToString))
            Else
                ' When no row matches, the default scheme is returned, or Nothing if no scheme is
                ' flagged.
                ObtenerImpuestoID = ImpuestoPredeterminado()
            End If
        Catch ex As Exception
            ObtenerImpuestoID = ProcesarExcepcion(ex, "xeEngTaxType.ObtenerImpuestoID", False, Nothing, False)
        End Try
    End Function

End Class
