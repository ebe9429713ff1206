' Represents one line of a tax scheme, linking a scheme to a tax item with its own percentage. It
' keeps the linked xeEngTaxItem in Impuesto so callers can ask whether the line is a retention.
Option Explicit On 

Imports System

Imports LANMELIN.Base.NucleoLANMELIN


Public Class xeEngTaxTypeItem
    Inherits LANMELIN.Base.xeObject

    Private _TaxTypeItemID As Long
    Private _TaxTypeID As Long
    Private _TaxItemID As Long
    Private _TaxPerc As String

    ''' <summary>
    ''' Rebuilt both in the ID constructor and whenever TaxItemID is assigned, so it tracks the
    ''' current TaxItemID.
    ''' </summary>
    Public Impuesto As xeEngTaxItem

    Public Property TaxTypeItemID() As Long
        Get
            TaxTypeItemID = _TaxTypeItemID
        End Get
        Set(ByVal Value As Long)
            _TaxTypeItemID = Value
            EstablecerPropiedad("TaxTypeItemID", _TaxTypeItemID)
        End Set
    End Property

    Public Property TaxTypeID() As Long
        Get
            TaxTypeID = _TaxTypeID
        End Get
        Set(ByVal Value As Long)
            _TaxTypeID = Value
            EstablecerPropiedad("TaxTypeID", _TaxTypeID)
        End Set
    End Property

    Public Property TaxItemID() As Long
        Get
            TaxItemID = _TaxItemID
        End Get
        Set(ByVal Value As Long)
            _TaxItemID = Value
            EstablecerPropiedad("TaxItemID", _TaxItemID)
            ' Each assignment constructs a new xeEngTaxItem, so changing the item ID also replaces
            ' the linked tax item object.
            Impuesto = New xeEngTaxItem(_TaxItemID)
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

    Public Sub New()
        MyBase.New("engTaxTypeItem", "TaxTypeItemID", 0)
    End Sub

    Public Sub New(ByVal lTaxTypeItemID As Long)
        MyBase.New("engTaxTypeItem", "TaxTypeItemID", lTaxTypeItemID)
        Try
            ' Built from the TaxItemID value held once MyBase.New returns. If building it fails,
            ' Impuesto stays Nothing and EsRetencion then fails.
            Impuesto = New xeEngTaxItem(TaxItemID)
        Catch ex As Exception
            ProcesarExcepcion(ex, "xeEngTaxTypeItem.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uses this line's own TaxPerc, not the percentage of the linked Impuesto. For example, "8"
    ''' gives 0.08. Non-numeric text goes to the Catch through the implicit conversion in the
    ''' comparison.
    ''' </summary>
    Public Function Factor() As Double
        Try
            If TaxPerc <> 0 Then
                Factor = TaxPerc / 100
            Else
                Factor = 0
            End If
        Catch ex As Exception
            Factor = ProcesarExcepcion(ex, "xeEngTaxTypeItem.Factor", False, Nothing, False)
        End Try
    End Function

    Public Function EsRetencion() As Boolean
        Try
            ' Reads the flag from the linked tax item. When Impuesto is Nothing, the resulting
            ' exception is caught and the result comes from ProcesarExcepcion.
            EsRetencion = Impuesto.Retention
        Catch ex As Exception
            EsRetencion = ProcesarExcepcion(ex, "xeEngTaxTypeItem.EsRetencion", False, Nothing, False)
        End Try
    End Function

End Class
