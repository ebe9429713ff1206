' Shows a web image chosen by name. Setting Imagen, directly or through a binding, appends the
' name to a fixed base address and loads the result into imgLANMELIN. The change callback sends
' bound values through the setter so the image reloads.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging

Class ucImagenLANMELIN
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Shared ReadOnly ImagenProperty As DependencyProperty = DependencyProperty.Register("Imagen",
                                                                                          GetType(String),
                                                                                          GetType(ucImagenLANMELIN),
                                                                                          New FrameworkPropertyMetadata With {.BindsTwoWayByDefault = True, .PropertyChangedCallback = New PropertyChangedCallback(AddressOf OnNombreChanged)})

    Private _Imagen As String

    Public Sub New()

        InitializeComponent()
        ' Lets the bindings in the XAML target this control's own properties.
        TryCast(Content, FrameworkElement).DataContext = Me
    End Sub

    <Bindable(True)>
    Public Property Imagen As String
        Get
            Return DirectCast(GetValue(ucImagenLANMELIN.ImagenProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(ImagenProperty, value)
            _Imagen = CStr(GetValue(ImagenProperty))
            ' The name is joined directly onto the base text, so the value itself must supply any
            ' separator and file extension. If the resulting string is not a valid URI, the Uri
            ' constructor throws.
            Dim uriImagen As New Uri("http://imagenes.example/LANMELIN/Imagenes" & _Imagen)
            imgLANMELIN.Source = New BitmapImage(uriImagen)
        End Set
    End Property

    Private Shared Sub OnNombreChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Ctrl As ucImagenLANMELIN = d
        ' Needed because bound values bypass the setter. Setting an equal value again raises no
        ' new change, so the loop ends.
        Ctrl.Imagen = CStr(d.GetValue(ImagenProperty))
    End Sub

End Class
