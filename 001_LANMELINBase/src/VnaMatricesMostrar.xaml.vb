' Shows any enumerable in the `dgDatos` grid. The caller assigns `Datos` before the window loads,
' and `Window_Loaded` binds it once. The Aceptar button and the title bar both close the window.
Imports LANMELIN.Base.NucleoLANMELIN

Public Class vnaMatricesMostrar
   
    ''' <summary>
    ''' Backing field for `Datos`. It is read only at load, so assigning it afterwards leaves the
    ''' grid unchanged.
    ''' </summary>
    Private _Datos As IEnumerable
   
    Public Property Datos() As IEnumerable
        Get
            Return _Datos
        End Get
        Set(ByVal value As IEnumerable)
            _Datos = value
        End Set
    End Property

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' When `Datos` is `Nothing`, the grid is left without an `ItemsSource` and shows nothing.
        If IsNothing(Datos) = False Then
            dgDatos.ItemsSource = Datos
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnAceptar.Click
        Me.Close()
    End Sub
   
    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        Try
            Me.Close()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaMatricesMostrar.ucTitulo_CLick", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Dragging the title bar moves the borderless window.
    ''' </summary>
    Private Sub ucTitulo_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            Me.DragMove()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "vnaMatricesMostrar.ucTitulo_MouseLeftButtonDown", False, Nothing, False)
        End Try
    End Sub
End Class
