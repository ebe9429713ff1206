' Represents one currency record of the engRefCurrency table on top of the xeObject base, and
' offers two shared lookups that find a currency by numeric ID or by international symbol. Each
' property setter stores its value and passes it to EstablecerPropiedad. Setting CurrencyID also
' rebuilds the base filter. Both lookups first scan the shared Monedas list. On a miss, the symbol
' lookup reads the matching CurrencyID from the table and hands it to the ID lookup, which builds
' a fresh instance for a positive ID.
Option Explicit On 

Imports System
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.EnterpriseServices
Imports System.Runtime.InteropServices

Imports LANMELIN.Base.NucleoBaseDatos
Imports LANMELIN.Base.NucleoLANMELIN


Public Class xeEngRefCurrency
    Inherits LANMELIN.Base.xeObject

    Private _CurrencyID As Long
    Private _IntlSymbol As String
    Private _Symbol As String
    Private _Currency As String
    Private _Rate As Double
    Private _Alignment As String
    Private _MoneyLetter As String
    Private _CreatedOn As DateTime
    Private _CreatedBy As Long
    Private _DeletedOn As DateTime
    Private _DeletedBy As Long
    Private _UserID As Long
    Private _ResIDCurrency As Long
    Private _CFDSymbol As String
    Private _ISO2 As String

    ''' <summary>
    ''' Shared across all instances and searched before any table access by both MonedaID and
    ''' MonedaSimbolo. Nothing in this class adds to it, so a hit depends on code elsewhere having
    ''' filled it.
    ''' </summary>
    Public Shared Monedas As New List(Of xeEngRefCurrency)

    Public Property CurrencyID() As Long
        Get
            CurrencyID = _CurrencyID
        End Get
        Set(ByVal Value As Long)
            _CurrencyID = Value
            EstablecerPropiedad("CurrencyID", _CurrencyID)
            ' FiltroBase is rebuilt on every key change, so any filtered operation that uses it
            ' follows the current CurrencyID. The third argument is an empty string because the
            ' column is numeric; compare the quote passed for IntlSymbol in MonedaSimbolo.
            FiltroBase = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("CurrencyID", _CurrencyID, "", "=")
        End Set
    End Property

    Public Property IntlSymbol() As String
        Get
            IntlSymbol = _IntlSymbol
        End Get
        Set(ByVal Value As String)
            _IntlSymbol = Value
            EstablecerPropiedad("IntlSymbol", _IntlSymbol)
        End Set
    End Property

    Public Property Symbol() As String
        Get
            Symbol = _Symbol
        End Get
        Set(ByVal Value As String)
            _Symbol = Value
            EstablecerPropiedad("Symbol", _Symbol)
        End Set
    End Property

    Public Property Currency() As String
        Get
            Currency = _Currency
        End Get
        Set(ByVal Value As String)
            _Currency = Value
            EstablecerPropiedad("Currency", _Currency)
        End Set
    End Property

    Public Property Rate() As Double
        Get
            Rate = _Rate
        End Get
        Set(ByVal Value As Double)
            _Rate = Value
            EstablecerPropiedad("Rate", _Rate)
        End Set
    End Property

    Public Property Alignment() As String
        Get
            Alignment = _Alignment
        End Get
        Set(ByVal Value As String)
            _Alignment = Value
            EstablecerPropiedad("Alignment", _Alignment)
        End Set
    End Property

    Public Property MoneyLetter() As String
        Get
            MoneyLetter = _MoneyLetter
        End Get
        Set(ByVal Value As String)
            _MoneyLetter = Value
            EstablecerPropiedad("MoneyLetter", _MoneyLetter)
        End Set
    End Property

    Public Property CreatedOn() As DateTime
        Get
            CreatedOn = _CreatedOn
        End Get
        Set(ByVal Value As DateTime)
            _CreatedOn = Value
            EstablecerPropiedad("CreatedOn", _CreatedOn)
        End Set
    End Property

    Public Property CreatedBy() As Long
        Get
            CreatedBy = _CreatedBy
        End Get
        Set(ByVal Value As Long)
            _CreatedBy = Value
            EstablecerPropiedad("CreatedBy", _CreatedBy)
        End Set
    End Property

    Public Property DeletedOn() As DateTime
        Get
            DeletedOn = _DeletedOn
        End Get
        Set(ByVal Value As DateTime)
            _DeletedOn = Value
            EstablecerPropiedad("DeletedOn", _DeletedOn)
        End Set
    End Property

    Public Property DeletedBy() As Long
        Get
            DeletedBy = _DeletedBy
        End Get
        Set(ByVal Value As Long)
            _DeletedBy = Value
            EstablecerPropiedad("DeletedBy", _DeletedBy)
        End Set
    End Property

    Public Property UserID() As Long
        Get
            UserID = _UserID
        End Get
        Set(ByVal Value As Long)
            _UserID = Value
            EstablecerPropiedad("UserID", _UserID)
        End Set
    End Property

    Public Property ResIDCurrency() As Long
        Get
            ResIDCurrency = _ResIDCurrency
        End Get
        Set(ByVal Value As Long)
            _ResIDCurrency = Value
            EstablecerPropiedad("ResIDCurrency", _ResIDCurrency)
        End Set
    End Property

    Public Property CFDSymbol() As String
        Get
            CFDSymbol = _CFDSymbol
        End Get
        Set(ByVal Value As String)
            _CFDSymbol = Value
            EstablecerPropiedad("CFDSymbol", _CFDSymbol)
        End Set
    End Property

    Public Property ISO2() As String
        Get
            ISO2 = _ISO2
        End Get
        Set(ByVal Value As String)
            _ISO2 = Value
            EstablecerPropiedad("ISO2", _ISO2)
        End Set
    End Property

    Public Sub New()
        ' The parameterless constructor passes -1 as the key. MonedaID never constructs with such
        ' a value because it requires an ID greater than zero.
        MyBase.New("engRefCurrency", "CurrencyID", -1)
    End Sub

    Public Sub New(ByVal lCurrencyID As Long)
        MyBase.New("engRefCurrency", "CurrencyID", lCurrencyID)
        ' Nothing in this Try can raise an exception, so ProcesarExcepcion is never reached from
        ' here.
        Try
        Catch ex As Exception
            ProcesarExcepcion(ex, "xeEngRefCurrency.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the cached instance whose CurrencyID equals the argument, or otherwise a newly
    ''' constructed one. The new instance is not added to Monedas, so repeated calls for an uncached
    ''' ID each build a separate object.
    ''' </summary>
    Public Shared Function MonedaID(ByVal lCurrencyID As Long) As xeEngRefCurrency
        Try
            For Each xRefCurrency As xeEngRefCurrency In Monedas
                If xRefCurrency.CurrencyID = lCurrencyID Then
                    MonedaID = xRefCurrency
                    Exit Function
                End If
            Next
            ' Only positive IDs are loaded. For example, MonedaID(0) or MonedaID(-1) falls to the
            ' Throw, and the result then comes from the Catch.
            If lCurrencyID > 0 Then
                MonedaID = New xeEngRefCurrency(lCurrencyID)
            Else
                Throw New Exception("No se pudo cargar la moneda ID " & lCurrencyID)
            End If
        Catch ex As Exception
            ' Every failure, including the explicit Throw above, ends here, and the return value
            ' is whatever ProcesarExcepcion yields.
            MonedaID = ProcesarExcepcion(ex, "xeEngRefCurrency.MonedaID", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Matches IntlSymbol exactly against the cached list first; string = is case-sensitive under
    ''' the default Option Compare Binary. On a miss it queries the table.
    ''' </summary>
    Public Shared Function MonedaSimbolo(ByVal sIntlSymbol As String) As xeEngRefCurrency
        Try
            For Each xRefCurrency As xeEngRefCurrency In Monedas
                If xRefCurrency.IntlSymbol = sIntlSymbol Then
                    MonedaSimbolo = xRefCurrency
                    Exit Function
                End If
            Next
            Dim tbCurrency As TablaBase = TablaBase.s("engRefCurrency")
            ' The single quote passed as the third argument marks IntlSymbol as a text column,
            ' unlike the numeric conditions elsewhere that pass an empty string.
            Dim tlCurrency As DataTable = tbCurrency.CrearVista(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("IntlSymbol", sIntlSymbol, "'", "=")}, "Or").Tabla
            If tlCurrency.Rows.Count > 0 Then
                ' If several rows share the symbol, only the first is used. Val returns a Double
                ' that is narrowed to Long for MonedaID, which checks the cache again before
                ' constructing.
                MonedaSimbolo = MonedaID(Val(tlCurrency.Rows(0).Item("CurrencyID").ToString))
            Else
                ' An unknown symbol yields Nothing rather than an exception, so callers must test
                ' the result.
                MonedaSimbolo = Nothing
            End If
        Catch ex As Exception
            MonedaSimbolo = ProcesarExcepcion(ex, "xeEngRefCurrency.MonedaSimbolo", False, Nothing, False)
        End Try
    End Function

End Class
