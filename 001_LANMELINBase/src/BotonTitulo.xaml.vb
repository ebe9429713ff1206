' A title-bar button control that draws its own icon (close, maximize/restore, minimize or a
' drop-down arrow) from WPF shapes inside grdContenedorIcono and recolours it on hover. Setting
' Tipo, Color or Estilo stores the value and calls Dibujar. Dibujar first rebuilds the rest and
' hover brushes for the chosen skin, then clears the grid and redraws the icon for the current
' type. The icon is always created with the rest brushes. The mouse enter and leave handlers then
' walk the icon's shapes and swap them, together with the button background, between the rest and
' hover brush pairs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

Public Class BotonTitulo

#Region "Tipos"
    ''' <summary>
    ''' Selects which icon Dibujar builds; the shown code matches on the member names only, never on
    ''' their numeric values.
    ''' </summary>
    Enum TipoBoton
        Cerrar = 0
        MaximizarRestaurar = 1
        Minimizar = 2
        Menu = 3
    End Enum

    Enum EstiloLinea
        Normal = 1
        Simple = 2
    End Enum

#End Region 'Tipos

    Private _Tipo As TipoBoton
    Private _Color As Color
    Private _Estilo As BarraTitulo.PielEstilo
    Private _Linea As EstiloLinea

    ''' <summary>
    ''' Rest (Reposo) and hover (Activo) brushes for the background and the icon. Only Dibujar
    ''' creates them; the mouse handlers just assign them. They stay Nothing until Dibujar runs with
    ''' one of the two handled styles.
    ''' </summary>
    Private PincelFondoReposo As SolidColorBrush
    Private PincelFondoActivo As SolidColorBrush
    Private PincelIconoReposo As SolidColorBrush
    Private PincelIconoActivo As SolidColorBrush

#Region "Propiedades"

    ''' <summary>
    ''' Especifica el Tipo de Boton
    ''' </summary>
    Public Property Tipo As TipoBoton
        Get
            Return _Tipo
        End Get
        Set(value As TipoBoton)
            _Tipo = value
            Dibujar()
        End Set
    End Property

    ''' <summary>
    ''' Especifica el Color del Boton
    ''' </summary>
    Public Property Color As Color
        Get
            Return _Color
        End Get
        Set(value As Color)
            _Color = value
            Dibujar()
        End Set
    End Property

    ''' <summary>
    ''' Especifica el Estilo a utilizar
    ''' </summary>
    Public Property Estilo As BarraTitulo.PielEstilo
        Get
            Return _Estilo
        End Get
        Set(value As BarraTitulo.PielEstilo)
            _Estilo = value
            Dibujar()
        End Set
    End Property

    ''' <summary>
    ''' Especifica el estilo de las lineas, normales dos pixeles simple 1 pixel
    ''' </summary>
    Public Property Linea As EstiloLinea
        Get
            Return _Linea
        End Get
        Set(value As EstiloLinea)
        End Set
    End Property

#End Region 'Propiedades 

    ''' <summary>
    ''' The brushes must be built before the icon, because the icon builders read PincelIconoReposo.
    ''' A style other than the two handled here keeps the brushes from the previous call, or Nothing
    ''' if there was none. A redraw also drops any hover colouring, so the button shows its rest
    ''' look even while the pointer is over it.
    ''' </summary>
    Private Sub Dibujar()
        Select Case _Estilo
            Case BarraTitulo.PielEstilo.Office2013
                PincelFondoReposo = New SolidColorBrush(Colors.White)
                PincelIconoReposo = New SolidColorBrush(Color.FromArgb(255, 115, 117, 115))
                ' Offsets are added per channel and each sum stops at 255. With black the hover
                ' background is (173, 142, 91); with white it is white.
                PincelFondoActivo = New SolidColorBrush(Color.FromArgb(255, Math.Min(_Color.R + 173, 255), Math.Min(_Color.G + 142, 255), Math.Min(_Color.B + 91, 255)))
                PincelIconoActivo = New SolidColorBrush(_Color)

            ' Office2016: the button is filled with the chosen colour and the icon stays white in
            ' both states. On hover the background becomes black with alpha 130 of 255, about half
            ' opaque, so the parent behind the button shows through darkened.
            Case BarraTitulo.PielEstilo.Office2016 'EstiloOffice2016
                PincelFondoReposo = New SolidColorBrush(_Color)
                PincelIconoReposo = New SolidColorBrush(Colors.White)
                PincelFondoActivo = New SolidColorBrush(Color.FromArgb(130, 0, 0, 0))
                PincelIconoActivo = New SolidColorBrush(Colors.White)

        End Select

        ' Resetting to the rest background here means a redraw during hover does not leave the
        ' hover background in place.
        Background = PincelFondoReposo

        Select Case _Tipo
            Case TipoBoton.Cerrar
                DibujarBotonCerrar()
            Case TipoBoton.MaximizarRestaurar
                DibujarBotonModo()
            Case TipoBoton.Minimizar
                DibujarBotonMinimizar()
            Case TipoBoton.Menu
                DibujarBotonMenu()
        End Select

    End Sub

#Region "Dibujar Boton de Iconos"

    ''' <summary>
    ''' The cross is two diagonals, each made of three one-pixel lines. The middle lines run from
    ''' (2,2) to (10,10) and from (10,2) to (2,10), and one extra line sits a pixel to each side of
    ''' them, so each stroke is about three pixels wide. Aliased edges and device-pixel snapping
    ''' keep these pixel steps sharp instead of blurred.
    ''' </summary>
    Private Sub DibujarBotonCerrar()
        ' Clearing first makes a redraw replace the old icon instead of stacking a second one on
        ' top of it.
        grdContenedorIcono.Children.Clear()
        Dim ImagenCerrar1 As New Line With {.Stroke = PincelIconoReposo}
        Dim ImagenCerrar2 As New Line With {.Stroke = PincelIconoReposo}
        Dim ImagenCerrar3 As New Line With {.Stroke = PincelIconoReposo}
        Dim ImagenCerrar4 As New Line With {.Stroke = PincelIconoReposo}
        Dim ImagenCerrar5 As New Line With {.Stroke = PincelIconoReposo}
        Dim ImagenCerrar6 As New Line With {.Stroke = PincelIconoReposo}

        ImagenCerrar1.SnapsToDevicePixels = True
        ImagenCerrar2.SnapsToDevicePixels = True
        ImagenCerrar3.SnapsToDevicePixels = True
        ImagenCerrar4.SnapsToDevicePixels = True
        ImagenCerrar5.SnapsToDevicePixels = True
        ImagenCerrar6.SnapsToDevicePixels = True

        ImagenCerrar1.StrokeThickness = 1
        ImagenCerrar2.StrokeThickness = 1
        ImagenCerrar3.StrokeThickness = 1
        ImagenCerrar4.StrokeThickness = 1
        ImagenCerrar5.StrokeThickness = 1
        ImagenCerrar6.StrokeThickness = 1

        RenderOptions.SetEdgeMode(ImagenCerrar1, EdgeMode.Aliased)
        RenderOptions.SetEdgeMode(ImagenCerrar2, EdgeMode.Aliased)
        RenderOptions.SetEdgeMode(ImagenCerrar3, EdgeMode.Aliased)
        RenderOptions.SetEdgeMode(ImagenCerrar4, EdgeMode.Aliased)
        RenderOptions.SetEdgeMode(ImagenCerrar5, EdgeMode.Aliased)
        RenderOptions.SetEdgeMode(ImagenCerrar6, EdgeMode.Aliased)

        grdContenedorIcono.Children.Add(ImagenCerrar1)
        grdContenedorIcono.Children.Add(ImagenCerrar2)
        grdContenedorIcono.Children.Add(ImagenCerrar3)
        grdContenedorIcono.Children.Add(ImagenCerrar4)
        grdContenedorIcono.Children.Add(ImagenCerrar5)
        grdContenedorIcono.Children.Add(ImagenCerrar6)

        ImagenCerrar1.X1 = 2
        ImagenCerrar1.X2 = 11
        ImagenCerrar1.Y1 = 1
        ImagenCerrar1.Y2 = 10

        ImagenCerrar2.X1 = 2
        ImagenCerrar2.X2 = 10
        ImagenCerrar2.Y1 = 2
        ImagenCerrar2.Y2 = 10

        ImagenCerrar3.X1 = 1
        ImagenCerrar3.X2 = 10
        ImagenCerrar3.Y1 = 2
        ImagenCerrar3.Y2 = 11


        ImagenCerrar4.X1 = 10
        ImagenCerrar4.X2 = 1
        ImagenCerrar4.Y1 = 1
        ImagenCerrar4.Y2 = 10


        ImagenCerrar5.X1 = 10
        ImagenCerrar5.X2 = 2
        ImagenCerrar5.Y1 = 2
        ImagenCerrar5.Y2 = 10


        ImagenCerrar6.X1 = 11
        ImagenCerrar6.X2 = 2
        ImagenCerrar6.Y1 = 2
        ImagenCerrar6.Y2 = 11
    End Sub

    ''' <summary>
    ''' Window glyph: ImagenModo1 is an outline inset one pixel on every side of the grid.
    ''' ImagenModo2 is a filled bar inside it; its bottom margin of 8 leaves only a top strip, which
    ''' forms the thick title edge of the window. Its height is the grid's height minus 9, so it
    ''' depends on the size of grdContenedorIcono.
    ''' </summary>
    Private Sub DibujarBotonModo()
        grdContenedorIcono.Children.Clear()
        Dim ImagenModo1 As New Rectangle
        Dim ImagenModo2 As New Rectangle

        ImagenModo1.SnapsToDevicePixels = True
        ImagenModo1.Stroke = PincelIconoReposo
        ImagenModo1.StrokeThickness = 1
        RenderOptions.SetEdgeMode(ImagenModo1, EdgeMode.Aliased)

        ImagenModo2.SnapsToDevicePixels = True
        ImagenModo2.Fill = PincelIconoReposo
        RenderOptions.SetEdgeMode(ImagenModo2, EdgeMode.Aliased)

        grdContenedorIcono.Children.Add(ImagenModo1)
        grdContenedorIcono.Children.Add(ImagenModo2)

        ImagenModo1.Margin = New Thickness(1, 1, 1, 1)
        ImagenModo2.Margin = New Thickness(1, 1, 1, 8)
    End Sub

    ''' <summary>
    ''' Minimize glyph: a filled rectangle whose top margin of 8 pushes it to the bottom of the
    ''' grid, with one pixel kept free on the left, right and bottom. Any exception while building
    ''' it is shown in a message box and does not reach the caller.
    ''' </summary>
    Private Sub DibujarBotonMinimizar()
        Try
            grdContenedorIcono.Children.Clear()
            Dim ImagenMinimizar As New Rectangle

            ImagenMinimizar.SnapsToDevicePixels = True
            ImagenMinimizar.Fill = PincelIconoReposo
            RenderOptions.SetEdgeMode(ImagenMinimizar, EdgeMode.Aliased)

            grdContenedorIcono.Children.Add(ImagenMinimizar)

            ImagenMinimizar.Margin = New Thickness(1, 8, 1, 1)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Drop-down glyph: a horizontal line at y = 5 from x = 3 to 8, with a filled triangle below
    ''' it. The triangle's top edge spans the same x range at y = 7, and its tip at (5.5, 10.5) sits
    ''' at 5.5, the midpoint of 3 and 8.
    ''' </summary>
    Private Sub DibujarBotonMenu()
        grdContenedorIcono.Children.Clear()
        Dim ImagenMenu1 As New Line With {.Stroke = PincelIconoReposo}
        Dim ImagenMenu2 As New Polygon With {.Fill = PincelIconoReposo}

        ImagenMenu1.SnapsToDevicePixels = True
        ImagenMenu2.SnapsToDevicePixels = True

        ImagenMenu1.StrokeThickness = 1
        ImagenMenu2.StrokeThickness = 1

        RenderOptions.SetEdgeMode(ImagenMenu1, EdgeMode.Aliased)
        RenderOptions.SetEdgeMode(ImagenMenu2, EdgeMode.Aliased)

        grdContenedorIcono.Children.Add(ImagenMenu1)
        grdContenedorIcono.Children.Add(ImagenMenu2)

        ImagenMenu1.X1 = 3
        ImagenMenu1.X2 = 8
        ImagenMenu1.Y1 = 5
        ImagenMenu1.Y2 = 5

        ImagenMenu2.Points.Add(New Point(3, 7))
        ImagenMenu2.Points.Add(New Point(8, 7))
        ImagenMenu2.Points.Add(New Point(5.5, 10.5))

    End Sub

#End Region

    Private Sub Button_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        ' Lines get the hover brush on their stroke and the menu triangle on its fill. Rectangles
        ' are recoloured only where they already have a Fill or a stroke width, so the hollow
        ' maximize outline stays hollow.
        For Each Figura As UIElement In grdContenedorIcono.Children
            If TypeOf Figura Is Line Then
                DirectCast(Figura, Line).Stroke = PincelIconoActivo
            End If
            If TypeOf Figura Is Polygon Then DirectCast(Figura, Polygon).Fill = PincelIconoActivo
            If TypeOf Figura Is Rectangle Then
                If Not IsNothing(DirectCast(Figura, Rectangle).Fill) Then
                    DirectCast(Figura, Rectangle).Fill = PincelIconoActivo
                End If
                If DirectCast(Figura, Rectangle).StrokeThickness > 0 Then
                    DirectCast(Figura, Rectangle).Stroke = PincelIconoActivo
                End If
            End If
        Next
        Background = PincelFondoActivo
    End Sub

    ''' <summary>
    ''' Reverses Button_MouseEnter shape by shape with the rest brushes. It uses the same Fill and
    ''' stroke-width tests, so each shape returns to the brush it was drawn with.
    ''' </summary>
    Private Sub Button_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        For Each Figura As UIElement In grdContenedorIcono.Children
            If TypeOf Figura Is Line Then DirectCast(Figura, Line).Stroke = PincelIconoReposo
            If TypeOf Figura Is Polygon Then DirectCast(Figura, Polygon).Fill = PincelIconoReposo
            If TypeOf Figura Is Rectangle Then
                If Not IsNothing(DirectCast(Figura, Rectangle).Fill) Then DirectCast(Figura, Rectangle).Fill = PincelIconoReposo
                If DirectCast(Figura, Rectangle).StrokeThickness > 0 Then DirectCast(Figura, Rectangle).Stroke = PincelIconoReposo

            End If
        Next

        Background = PincelFondoReposo

    End Sub

End Class
