' Dialog for editing a text, which reports whether the user confirmed; Texto reads and writes the
' text box directly, and callers check Cancelado after the window closes.
Imports System.Windows.Input

Public Class vnaMultilinea
    ''' <summary>
    ''' Starts True, so closing the window any way other than the accept button counts as cancelled.
    ''' </summary>
    Private _Cancelado As Boolean = True
    Public Property Texto() As String
        Get
            Return txtTexto.Text
        End Get
        Set(ByVal value As String)
            txtTexto.Text = value
        End Set
    End Property
    ReadOnly Property Cancelado As Boolean
        Get
            Cancelado = _Cancelado
        End Get
    End Property
    Private Sub txtTexto_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtTexto.KeyDown

    End Sub
    Private Sub btnAceptar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnAceptar.Click
        _Cancelado = False
        Me.Close()
    End Sub
    Private Sub btnSalir_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnSalir.Click
        _Cancelado = True
        Me.Close()
    End Sub
End Class
