' Shows an .ico image chosen by name. Setting Nombre, directly or through a binding, loads the
' file of that name from the icon folder into imgIcono. The dependency-property callback routes
' bound changes back through the setter, which is where the image is loaded.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging

Class IconoXEngine
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Shared ReadOnly NombreProperty As DependencyProperty = DependencyProperty.Register("Nombre",
                                                                                          GetType(String),
                                                                                          GetType(IconoXEngine),
                                                                                          New FrameworkPropertyMetadata With {.BindsTwoWayByDefault = True, .PropertyChangedCallback = New PropertyChangedCallback(AddressOf OnNombreChanged)})

    Private _Nombre As String

    Public Sub New()

        InitializeComponent()
        ' Makes the bindings inside the XAML resolve against this control's own properties.
        TryCast(Content, FrameworkElement).DataContext = Me
    End Sub

    <Bindable(True)>
    Public Property Nombre As String
        Get
            Return DirectCast(GetValue(IconoXEngine.NombreProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(NombreProperty, value)
            _Nombre = CStr(GetValue(NombreProperty))
            ' For example, Nombre "guardar" loads guardar.ico from XEngine.CarpetaIconos.
            imgIcono.Source = New BitmapImage(New Uri(Path.Combine(NucleoLANMELIN.XEngine.CarpetaIconos, _Nombre & ".ico")))
        End Set
    End Property

    Private Shared Sub OnNombreChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim Ctrl As IconoXEngine = d
        ' Bindings and styles set the value without calling the setter, so this calls it. The
        ' setter's SetValue with an equal value raises no further change, which ends the cycle.
        Ctrl.Nombre = CStr(d.GetValue(NombreProperty))
    End Sub


End Class
