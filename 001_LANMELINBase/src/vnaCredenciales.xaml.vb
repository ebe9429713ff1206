Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Lógica de interacción para vnaCredenciales.xaml
''' </summary>
Partial Public Class vnaCredenciales
    Inherits Window

    ''' <summary>
    ''' Indica si se cierra la ventana de manera normal o cancelada
    ''' </summary>
    ReadOnly Property Cancealdo As Boolean = True

    ''' <summary>
    ''' Credenciales a ingresar
    ''' </summary>
    Private _Credenciales As New rtCredenciales
    Property Credenciales As rtCredenciales
        Get
            Return _Credenciales

        End Get

        Set(value As rtCredenciales)
            _Credenciales = value
            ' Assigning Nothing stores a new empty rtCredenciales and leaves the controls as they
            ' were, so after any assignment the getter never returns Nothing.
            If Not IsNothing(_Credenciales) Then
                txtUsuario.Text = _Credenciales.Usuario
                ' The password fills both boxes sharing this cell, so either one can be shown.
                txtContrasena.Text = _Credenciales.Contrasena
                pbContrasena.Password = _Credenciales.Contrasena
                chkGuardar.IsChecked = _Credenciales.Guardar
                chkMostrar.IsChecked = _Credenciales.Mostrar

            Else
                _Credenciales = New rtCredenciales

            End If

        End Set

    End Property

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As RoutedEventArgs) Handles btnAceptar.Click
        With _Credenciales
            .Usuario = txtUsuario.Text
            .Contrasena = pbContrasena.Password
            .Guardar = chkGuardar.IsChecked
            .Mostrar = chkMostrar.IsChecked
        End With
        _Cancealdo = False
        Close()
    End Sub

    ''' <summary>
    ''' Any other way out leaves Cancealdo True.
    ''' </summary>
    Private Sub btnCancelar_Click() Handles btnCancelar.Click, ucTitulo.CerrarClick
        Close()
    End Sub

End Class
