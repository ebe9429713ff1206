' Presents a modal options menu in which each button opens another editing window as a modal
' dialog. Once that dialog closes, the menu reloads the application data through
' rtApplication.Aplicacion.CargarDatos so the edits are picked up. The Continuar flag records how
' the menu was left. It is true only through the continue button, and false on load or through the
' title bar close, so the caller can read it after the window has closed.
Imports System.Windows
Imports LANMELIN.Base.NucleoLANMELIN
Imports LANMELIN.Base

Public Class vnaOpciones

    Private _Continuar As Boolean

    Public ReadOnly Property Continuar() As Boolean
        Get
            Return _Continuar
        End Get
    End Property

    ''' <summary>
    ''' Resets the flag each time the window loads so an answer from an earlier showing is not
    ''' carried over.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        _Continuar = False
    End Sub

    Private Sub btnTablas_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnTablas.Click
        Dim Win As vnaDatos
        Win = New vnaDatos

        Win.ShowDialog()
        ' ShowDialog blocks until the dialog closes, so the reload runs only after the user has
        ' finished editing there.
        rtApplication.Aplicacion.CargarDatos()
    End Sub

    Private Sub btnControles_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnControles.Click
        Dim Win As vnaControles
        Win = New vnaControles
        Win.ShowDialog()
        rtApplication.Aplicacion.CargarDatos()
    End Sub

    Private Sub btnFunciones_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnFunciones.Click
        Dim Win As vnaFunciones
        Win = New vnaFunciones

        Win.ShowDialog()
        rtApplication.Aplicacion.CargarDatos()
    End Sub

    Private Sub btnParametros_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnParametros.Click
        Dim Win As vnaParametros
        Win = New vnaParametros

        Win.ShowDialog()
        rtApplication.Aplicacion.CargarDatos()
    End Sub

    Private Sub btnContinuar_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnContinuar.Click
        _Continuar = True
        Me.Close()
    End Sub

    Private Sub ucTitulo_CLick() Handles ucTitulo.CerrarClick
        _Continuar = False
        Me.Close()
    End Sub

    Private Sub ucTitulo_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ucTitulo.MouseLeftButtonDown
        ' DragMove lets the title area move the window and is valid only while the left mouse
        ' button is held down, which this handler guarantees.
        Me.DragMove()
    End Sub

    Private Sub btnDatos_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnDatos.Click
        NucleoLANMELIN.Matrices.Mostrar(clsMain.Aplicacion.TablaParametros.DefaultView)
    End Sub
End Class
