' Title bar control that shows a title, an icon, a close button and an optional menu button.
' Setting Estilo, Color or Titulo repaints through Dibujar, which picks the title text color from
' the style and hands the bar color to the close button. Setting IconoNombre looks the file up in
' XEngine.CarpetaIconos and goes through Icono, which feeds the image directly. A click on the
' close button surfaces as CerrarClick, and the menu button opens whatever ContextMenu was
' assigned through Menu.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports LANMELIN.Base.NucleoLANMELIN

Public Class BarraTitulo : Inherits UserControl

#Region "Variables"

    ''' <summary>
    ''' Values start at 1, so an unset Estilo (0) matches no case in Dibujar and the title color is
    ''' left as it is.
    ''' </summary>
    Public Enum PielEstilo
        Office2013 = 1
        Office2016 = 2
    End Enum

    Private _Titulo As String
    ''' <summary>
    ''' Alpha is 0, so the default color is fully transparent until Color is set.
    ''' </summary>
    Private _Color As Color = Color.FromArgb(0, 41, 85, 156)
    Private _Estilo As PielEstilo
    Private _Icono As BitmapImage
    Private _IconoNombre As String

#End Region

#Region "Propiedades"

    Public Event CerrarClick()

    Public Property Estilo As PielEstilo
        Get
            Return _Estilo
        End Get
        Set(ByVal value As PielEstilo)
            _Estilo = value
            Dibujar()
        End Set
    End Property

    Public Property Color As Color
        Get
            Return _Color
        End Get
        Set(ByVal value As Color)
            _Color = value
            Dibujar()
        End Set
    End Property

    Public Property Titulo As String
        Get
            Return _Titulo
        End Get
        Set(ByVal value As String)
            _Titulo = value
            Dibujar()
        End Set
    End Property

    Public Property Icono As BitmapImage
        Get
            Return _Icono
        End Get
        Set(value As BitmapImage)
            ' This goes straight to the image control without calling Dibujar.
            _Icono = value
            Me.imgIcono.Source = _Icono
        End Set
    End Property

    ''' <summary>
    ''' Both the getter and the setter only ever show the menu button, and only when the menu has
    ''' items. Assigning Nothing or an empty menu leaves its visibility unchanged.
    ''' </summary>
    Public Property Menu As ContextMenu
        Get
            If Not IsNothing(btnMenu.ContextMenu) Then
                If btnMenu.ContextMenu.Items.Count > 0 Then
                    btnMenu.Visibility = Windows.Visibility.Visible
                End If
            End If
            Return btnMenu.ContextMenu
        End Get
        Set(value As ContextMenu)
            btnMenu.ContextMenu = value
            If Not IsNothing(btnMenu.ContextMenu) Then
                If btnMenu.ContextMenu.Items.Count > 0 Then
                    btnMenu.Visibility = Windows.Visibility.Visible
                End If
            End If
        End Set
    End Property

    Public Property IconoNombre As String
        Get
            Return _IconoNombre
        End Get
        Set(value As String)
            _IconoNombre = value
            Dim ArchivoIcono As String = Path.Combine(XEngine.CarpetaIconos, _IconoNombre)
            ' A missing file gives an empty BitmapImage, so the previous icon is replaced rather
            ' than kept.
            If File.Exists(ArchivoIcono) Then
                Icono = New BitmapImage(New Uri(ArchivoIcono))
            Else
                Icono = New BitmapImage
            End If
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Metodos"

    Private Sub Dibujar()
        Select Case _Estilo
            Case PielEstilo.Office2013
                Dim ColorNegro As New SolidColorBrush(Colors.White)
                Dim ColorAzul As New SolidColorBrush(Color.FromArgb(255, 115, 117, 115))
                Dim ColorHover As New SolidColorBrush(Color.FromArgb(255, Math.Min(_Color.R + 173, 255), Math.Min(_Color.G + 142, 255), Math.Min(_Color.B + 91, 255)))
                Dim ColorBarraTitulo As New SolidColorBrush(_Color)
                Me.lblTitulo.Foreground = New SolidColorBrush(Color.FromArgb(255, 66, 69, 66))
            Case PielEstilo.Office2016
                Dim ColorFondoPapel As New SolidColorBrush(_Color)
                Dim ColorBlanco As New SolidColorBrush(Colors.White)
                Dim ColorRejilla As New SolidColorBrush(Color.FromArgb(130, 0, 0, 0))
                Dim ColorHover As New SolidColorBrush(Colors.White)
                Me.lblTitulo.Foreground = New SolidColorBrush(Colors.White)
        End Select
        ' The title text and the close button color are applied for every style, including an
        ' unmatched one.
        Me.lblTitulo.Content = _Titulo
        Me.btnCerrar.Color = _Color
    End Sub

#End Region

#Region "Eventos"

    Private Sub btnCerrar_Click(sender As Object, e As RoutedEventArgs) Handles btnCerrar.Click
        RaiseEvent CerrarClick()
    End Sub

    Private Sub btnMenu_Click(sender As Object, e As RoutedEventArgs) Handles btnMenu.Click
        If Not IsNothing(btnMenu.ContextMenu) Then
            ' Anchoring the menu to the whole bar and using the bar as its DataContext lets the
            ' menu position itself and bind its items against this control. The menu opens on a
            ' normal click.
            btnMenu.ContextMenu.PlacementTarget = Me
            btnMenu.ContextMenu.DataContext = Me
            btnMenu.ContextMenu.Visibility = Windows.Visibility.Visible
            btnMenu.ContextMenu.IsOpen = True
        End If
    End Sub

#End Region
      
End Class
