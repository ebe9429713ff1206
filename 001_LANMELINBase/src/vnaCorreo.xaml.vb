Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Lógica de interacción para vnaCorreo.xaml
''' </summary>
Partial Public Class vnaCorreo
    Inherits Window

    Private _Correo As rtCorreo

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Property Correo As rtCorreo

        Get
            Return _Correo

        End Get

        Set(value As rtCorreo)
            _Correo = value
            ' The window's data context follows the assigned message, so setting Correo again
            ' rebinds the view to the new one.
            Me.DataContext = _Correo

        End Set

    End Property

    ''' <summary>
    ''' Acceso al control de carga
    ''' </summary>
    Private WithEvents ucCarga As New CargaVentana

#Region "Botones"

    Private Sub btnCancelar_Click(sender As Object, e As RoutedEventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub btnEnviar_Click(sender As Object, e As RoutedEventArgs) Handles btnEnviar.Click
        Try
            'Mostrando elemento de carga
            grdLienzo.Children.Add(ucCarga)

            'Agregando controlador de evento de cerrar
            AddHandler ucCarga.ClickPositivo, AddressOf ucCarga_ClickPositivo

            'Ejecutando envío de correo
            ucCarga.Ejecutar({AddressOf EnviarCorreo})

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try


    End Sub

#End Region

    ''' <summary>
    ''' Controlador que remueve la ventana de carga y cierra la ventana
    ''' </summary>
    Private Sub ucCarga_ClickPositivo()
        grdLienzo.Children.Remove(ucCarga)
        Me.Close()
    End Sub

#Region "Operaciones"

    ''' <summary>
    ''' Errors from Correo.Enviar, including an unset Correo, are caught here and shown as overlay
    ''' status instead of in a message box.
    ''' </summary>
    Private Sub EnviarCorreo(cvVentana As CargaVentana)
        Try
            'Actualizando estado
            cvVentana.Estado = "Enviando Correo ..."

            'Enviando correo
            Correo.Enviar()

            'Actualizando estado
            cvVentana.Estado = "Correo enviado"

        Catch ex As Exception
            cvVentana.Imagen = "/EX/exError.png"
            cvVentana.Estado = "Error al enviar: " + ex.Message

        Finally
            'Mostrando botones
            cvVentana.MostrarAreaBotones = True
            ' The Finally leaves a single Aceptar button on success and on failure alike; its
            ' click removes the overlay and closes the window.
            cvVentana.MostrarNegativo = False
            cvVentana.TituloPositivo = "Aceptar"

        End Try

    End Sub

#End Region

#Region "Ventana"

    Private Sub ucTitulo_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        Try
            ' DragMove throws if the left button is no longer pressed, hence the Catch.
            Me.DragMove()

        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "vnaMatricesMostrar.ucTitulo_MouseLeftButtonDown", False, Nothing, False)

        End Try

    End Sub

    Private Sub ucTitulo_CerrarClick() Handles ucTitulo.CerrarClick
        Close()

    End Sub

#End Region

End Class
