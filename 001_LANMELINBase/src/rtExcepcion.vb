' Wraps an error as an exception that keeps a list of the places it passed through, and shows it
' in a dialog window, falling back to message boxes if the dialog itself fails.
Imports System.Windows.Forms
Public Class rtExcepcion
    Inherits Exception

    ''' <summary>
    ''' Begins with the origin given to the constructor; Trazabilidad joins the entries in order, so
    ''' A then B gives " &gt;A &gt;B".
    ''' </summary>
    Public Rastreo As New List(Of String)
    Public Origen As String
    Public Deteccion As String
    Public MensajeExtra As String
    Public Property Imagen As String

    Public Sub New(ByVal sOrigen As String, ByVal sMensaje As String)
        MyBase.New(sMensaje)

        Rastreo.Add(sOrigen)
        Origen = sOrigen
        Deteccion = sOrigen
    End Sub

    Public Sub Mostrar()
        Try
            Dim vExcepcion As New vnaExExcepcion
            vExcepcion.Excepcion = Me
            vExcepcion.ShowDialog()
        Catch ex As Exception
            ' Two boxes appear: first the dialog's own error, then the origin, detection point,
            ' trace and message of this exception.
            MsgBox("rtExcepcion.Mostrar:" + ex.Message)
            MsgBox(Origen + " - " & Deteccion & vbCrLf & Trazabilidad() & vbCrLf + Message)
        End Try
    End Sub

    Public Function Trazabilidad() As String

        Try
            Dim sTrazabilidad As String = ""
            For Each sValor As String In Rastreo
                sTrazabilidad = sTrazabilidad + " >" + sValor
            Next
            Return sTrazabilidad
        Catch ex As Exception
            MsgBox("Trazabilidad: " + ex.Message)
            Return ""
        End Try
    End Function
End Class
