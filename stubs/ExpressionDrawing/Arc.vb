' Stand-in for the Arc shape of the drawing library that ucCargaMini.xaml uses: no registry
' serves that library. It maps the same XML namespace and draws a three-quarter arc along the
' edge of the space it is given, clockwise from the top.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Shapes

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.microsoft.com/expression/2010/drawing", "ExpressionDrawing")>

Public Class Arc
    Inherits Shape

    Public Sub New()
        Stroke = Brushes.Gray
        StrokeThickness = 2
    End Sub

    Protected Overrides ReadOnly Property DefiningGeometry As Geometry
        Get
            Dim dRadioX As Double = Math.Max(0, (RenderSize.Width - StrokeThickness) / 2)
            Dim dRadioY As Double = Math.Max(0, (RenderSize.Height - StrokeThickness) / 2)
            Dim pCentro As New Point(RenderSize.Width / 2, RenderSize.Height / 2)
            ' From 12 o'clock (top) clockwise to 9 o'clock (left).
            Dim oFigura As New PathFigure With {.StartPoint = New Point(pCentro.X, pCentro.Y - dRadioY)}
            oFigura.Segments.Add(New ArcSegment(New Point(pCentro.X - dRadioX, pCentro.Y), New Size(dRadioX, dRadioY), 0,
                                                True, SweepDirection.Clockwise, True))
            Dim oGeometria As New PathGeometry
            oGeometria.Figures.Add(oFigura)
            Return oGeometria
        End Get
    End Property
End Class
