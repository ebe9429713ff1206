' Loads its XAML-declared content through InitializeComponent when constructed.
Partial Public Class GifAnimado
    Public Sub New()
        Me.InitializeComponent()
    End Sub
End Class
