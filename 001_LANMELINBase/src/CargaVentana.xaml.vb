Imports System.Threading
Imports System.Threading.Thread
Imports LANMELIN.Base.NucleoLANMELIN.Excepciones
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Forms

''' <summary>
''' Runs a list of methods on its own thread and marshals every property setter to the UI
''' thread, so methods report progress through these properties.
''' </summary>
Public Class CargaVentana
#Region "Miembros públicos"
    ''' <summary>
    ''' Representa un método a ejecutar en la CargaVentana dentro del hilo asegurado.
    ''' </summary>
    ''' <param name="cvVentana">Ventana de estado de carga.</param>
    Public Delegate Sub Metodo(ByVal cvVentana As CargaVentana)

    ''' <summary>
    ''' Se produce cuando se completan todos los métodos a ejecutar.
    ''' </summary>
    Public Event Terminado()

    ''' <summary>
    ''' Se produce cuando se genera un error al ejecutar uno de los métodos.
    ''' </summary>
    Public Event EnError(ByVal rexExcepcion As Exception)

    Public Event ClickPositivo()
    Public Event ClickNegativo()

#End Region

#Region "Miembros privados"
#End Region

#Region "Constructores"
    ''' <summary>
    ''' Nueva instancia de la clase <see cref="CargaVentana"/>.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        Me.DataContext = Me

        Imagen = "/EX/exMensaje.png"
    End Sub

    ''' <summary>
    ''' Ejecuta una colección de métodos en un hilo seguro.
    ''' </summary>
    ''' <param name="aMetodos">Métoso a ejecutar en el hilo seguro.</param>
    ''' <remarks>Todos los métodos se ejecutan en el hilo asegurado. Escribir todas las cargas de datos, gestiones de conexión, etc, en estos métodos.
    ''' <para>En caso de que se produzca un error al ejecutarlos se produce el evento EnError. Se pueden controlar todas las excepciones 
    ''' dentro de estos métodos para que no se produzca el evento, despejando el aviso al usuario. </para></remarks>
    Public Sub Ejecutar(ByVal aMetodos As Metodo())
        Try

            ' The thread is a foreground thread, so the process stays alive until the methods
            ' finish. STA lets the methods create WPF objects of their own.
            Dim tThread As New Thread(AddressOf EjecutarMetodos)
            tThread.SetApartmentState(System.Threading.ApartmentState.STA)
            tThread.Start(aMetodos)
        Catch ex As Exception
            ' Only a failure to start the thread lands here. Errors inside the methods are
            ' reported through EnError.
            ProcesarExcepcion(ex, "CargaVentana.Ejecutar", False, Nothing, False)
        End Try

    End Sub
#End Region

#Region "Miembros privados"
    Private Sub EjecutarMetodos(ByVal aMetodos As Metodo())
        Try

            ' The first exception stops the loop, so later methods never run. An empty array goes
            ' straight to Terminado.
            For Each mMetodo As Metodo In aMetodos
                mMetodo.Invoke(Me)
            Next

        Catch ex As Exception
            ' Invoke blocks the worker until the EnError handlers return on the UI thread.
            ' Blocking the UI thread to wait for the worker would deadlock.
            Dispatcher.Invoke(Sub() RaiseEvent EnError(ex))
        Finally
            ' Terminado is always raised, even after EnError, and always after it.
            Dispatcher.Invoke(Sub()
                                  ucAnimacion.Visibility = Windows.Visibility.Hidden
                                  pbProgreso.Visibility = Windows.Visibility.Hidden
                                  ucIcono.Visibility = Windows.Visibility.Visible
                                  RaiseEvent Terminado()
                              End Sub)
        End Try
    End Sub
#End Region

#Region "Propiedades"


    Public Property Imagen As String
        Get
            ' Getters read controls directly and throw if called from the worker thread.
            Return ucIcono.Imagen
        End Get
        Set(ByVal value As String)
            Dispatcher.Invoke(Sub() ucIcono.Imagen = value)
        End Set
    End Property

    Public Property Estado As String
        Get
            Return tbEstado.Text
        End Get
        Set(ByVal value As String)
            Try
                Dispatcher.Invoke(Sub() tbEstado.Text = value)
            Catch ex As Exception
                MsgBox("estado set: " + ex.Message)
            End Try
        End Set
    End Property

    Public Property ProgresoMedido As Integer
        Get
            Return pbProgreso.Value
        End Get
        Set(ByVal value As Integer)
            ' ProgressBar clamps Value to Maximum: with Maximum 10, setting 15 shows 10.
            Dispatcher.Invoke(Sub() pbProgreso.Value = value)
        End Set
    End Property

    Public Property ValorMaximo As Integer
        Get
            Return pbProgreso.Maximum
        End Get
        Set(ByVal value As Integer)
            ' A positive maximum swaps the animation for the bar. Zero or less brings the
            ' animation back.
            Dispatcher.Invoke(Sub()
                                  pbProgreso.Maximum = value
                                  If pbProgreso.Maximum > 0 Then
                                      pbProgreso.Visibility = Windows.Visibility.Visible
                                      ucAnimacion.Visibility = Windows.Visibility.Hidden
                                  Else
                                      pbProgreso.Visibility = Windows.Visibility.Hidden
                                      ucAnimacion.Visibility = Windows.Visibility.Visible
                                  End If
                              End Sub)
        End Set
    End Property

    Public Property TituloPositivo As String
        Get
            Return btnPositivo.Text
        End Get
        Set(ByVal value As String)
            Dispatcher.Invoke(Sub() btnPositivo.Text = value)
        End Set
    End Property

    Public Property TituloNegativo As String
        Get
            Return btnNegativo.Text
        End Get
        Set(ByVal value As String)
            Dispatcher.Invoke(Sub() btnNegativo.Text = value)

        End Set
    End Property

    Public Property MostrarAreaBotones As Boolean
        Get
            ' Only Collapsed counts as hidden here. Hidden still returns True.
            If grdBotones.Visibility = Windows.Visibility.Collapsed Then Return False Else Return True
        End Get
        Set(ByVal value As Boolean)
            Dispatcher.Invoke(Sub()
                                  If value Then
                                      grdBotones.Visibility = Windows.Visibility.Visible
                                  Else
                                      grdBotones.Visibility = Windows.Visibility.Collapsed
                                  End If
                              End Sub)
        End Set
    End Property

    Public Property MostrarNegativo As Boolean
        Get
            If btnNegativo.Visibility = Windows.Visibility.Hidden Then Return False Else Return True
        End Get
        Set(ByVal value As Boolean)
            Dispatcher.Invoke(Sub()
                                  If value Then
                                      btnNegativo.Visibility = Windows.Visibility.Visible
                                      ' Hidden keeps the button's space, so the positive one is
                                      ' centred on its own.
                                      btnPositivo.HorizontalAlignment = Windows.HorizontalAlignment.Right
                                  Else
                                      btnNegativo.Visibility = Windows.Visibility.Hidden
                                      btnPositivo.HorizontalAlignment = Windows.HorizontalAlignment.Center
                                  End If
                              End Sub)
        End Set
    End Property

    ''' <summary>
    ''' Runs on the UI thread. The panel returns to its busy look before the event so the handler
    ''' can start a new Ejecutar.
    ''' </summary>
    Private Sub btnPositivo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btnPositivo.PreviewMouseDown
        ucAnimacion.Visibility = Windows.Visibility.Visible
        pbProgreso.Visibility = Windows.Visibility.Hidden
        ucIcono.Visibility = Windows.Visibility.Hidden
        Estado = ""
        MostrarAreaBotones = False

        RaiseEvent ClickPositivo()
    End Sub

    Private Sub btnNegativo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btnNegativo.PreviewMouseDown
        ucAnimacion.Visibility = Windows.Visibility.Visible
        pbProgreso.Visibility = Windows.Visibility.Hidden
        ucIcono.Visibility = Windows.Visibility.Hidden
        Estado = ""
        MostrarAreaBotones = False

        RaiseEvent ClickNegativo()
    End Sub
#End Region

End Class
