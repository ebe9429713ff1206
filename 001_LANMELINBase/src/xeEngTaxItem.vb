' Wraps one engTaxItem record, holding a tax's name, its percentage stored as text, and the
' Retention and IVASobreIEPS flags. Factor turns that percentage into a multiplier.
Option Explicit On 

Imports System

Imports LANMELIN.Base.NucleoLANMELIN


Public Class xeEngTaxItem
    Inherits LANMELIN.Base.xeObject

    Private _TaxItemID As Long
    Private _TaxID As Long
    Private _TaxName As String
    ''' <summary>
    ''' Kept as a String even though Factor does arithmetic on it. That arithmetic depends on VB's
    ''' implicit string-to-number conversion under the file's default Option Strict Off.
    ''' </summary>
    Private _TaxPerc As String
    Private _Retention As Boolean
    Private _IVASobreIEPS As Boolean
    Private _RegionalTaxID As Long

    Public Property TaxItemID() As Long
        Get
            TaxItemID = _TaxItemID
        End Get
        Set(ByVal Value As Long)
            _TaxItemID = Value
            EstablecerPropiedad("TaxItemID", _TaxItemID)
        End Set
    End Property

    Public Property TaxID() As Long
        Get
            TaxID = _TaxID
        End Get
        Set(ByVal Value As Long)
            _TaxID = Value
            EstablecerPropiedad("TaxID", _TaxID)
        End Set
    End Property

    Public Property TaxName() As String
        Get
            TaxName = _TaxName
        End Get
        Set(ByVal Value As String)
            _TaxName = Value
            EstablecerPropiedad("TaxName", _TaxName)
        End Set
    End Property

    Public Property TaxPerc() As String
        Get
            TaxPerc = _TaxPerc
        End Get
        Set(ByVal Value As String)
            _TaxPerc = Value
            EstablecerPropiedad("TaxPerc", _TaxPerc)
        End Set
    End Property

    Public Property Retention() As Boolean
        Get
            Retention = _Retention
        End Get
        Set(ByVal Value As Boolean)
            _Retention = Value
            EstablecerPropiedad("Retention", _Retention)
        End Set
    End Property

    Public Property IVASobreIEPS() As Boolean
        Get
            IVASobreIEPS = _IVASobreIEPS
        End Get
        Set(ByVal Value As Boolean)
            _IVASobreIEPS = Value
            EstablecerPropiedad("IVASobreIEPS", _IVASobreIEPS)
        End Set
    End Property

    Public Property RegionalTaxID() As Long
        Get
            RegionalTaxID = _RegionalTaxID
        End Get
        Set(ByVal Value As Long)
            _RegionalTaxID = Value
            EstablecerPropiedad("RegionalTaxID", _RegionalTaxID)
        End Set
    End Property

    Public Sub New()
        ' The parameterless constructor uses key 0, which the base class receives in place of a
        ' real TaxItemID.
        MyBase.New("engTaxItem", "TaxItemID", 0)
    End Sub

    Public Sub New(ByVal lTaxItemID As Long)
        MyBase.New("engTaxItem", "TaxItemID", lTaxItemID)
    End Sub

    ''' <summary>
    ''' Converts the stored percentage into a fraction. For example, TaxPerc "16" gives 16 / 100 =
    ''' 0.16, and "0" gives 0. Text that cannot be read as a number raises a conversion error, and
    ''' the result then comes from ProcesarExcepcion, converted to Double.
    ''' </summary>
    Public Function Factor() As Double
        Try
            ' This comparison already converts the text to a number, so a non-numeric TaxPerc
            ' fails here, before any division.
            If TaxPerc <> 0 Then
                Factor = TaxPerc / 100
            Else
                Factor = 0
            End If
        Catch ex As Exception
            Factor = ProcesarExcepcion(ex, "xeEngTaxItem.Factor", False, Nothing, False)
        End Try
    End Function

End Class
