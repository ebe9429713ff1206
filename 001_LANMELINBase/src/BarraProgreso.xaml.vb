' Draws a progress bar by narrowing an inner grid with a right margin inside the main border,
' recomputing that margin from ValorMaximo, Valor and the border's current width whenever any of
' them changes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Public Class BarraProgreso : Inherits UserControl

#Region "Variables"

    ''' <summary>
    ''' The defaults give a half-filled bar before any value is set.
    ''' </summary>
    Private _ValorMaximo As Integer = 100
    Private _Valor As Integer = 50

#End Region

#Region "Propiedades"

    Public Property ValorMaximo As Integer
        Get
            Return _ValorMaximo
        End Get
        Set(value As Integer)
            _ValorMaximo = value
            DibujarProgreso()
        End Set
    End Property

    Public Property Valor As Integer
        Get
            Return _Valor
        End Get
        Set(value As Integer)
            _Valor = value
            DibujarProgreso()
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Metodos"

    Private Sub BarraProgreso_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        DibujarProgreso()
    End Sub

    Private Sub DibujarProgreso()
        ' The two setters and every resize call this, so the margin follows the current width. A
        ' zero ValorMaximo throws on conversion and the empty Catch leaves the margin unchanged.
        Try
            Dim AnchoBarraProgreso As Integer = Me.brdPrincipal.ActualWidth - 4
            ' The fill takes the usable width, four less than the bar, and scales it by Valor over
            ' ValorMaximo. With ActualWidth 104, maximum 100 and value 50 this is 96 / 100 * 50 =
            ' 48, so the right margin becomes 100 - 48 = 52.
            Dim AnchoProgreso As Integer = ((AnchoBarraProgreso - 4) / Me.ValorMaximo) * Me.Valor
            Dim EscalaRestante As Integer = AnchoBarraProgreso - AnchoProgreso
            Me.grdProgreso.Margin = New Thickness(1, 1, EscalaRestante, 1)
        Catch ex As Exception
        End Try
    End Sub

#End Region
   
End Class
