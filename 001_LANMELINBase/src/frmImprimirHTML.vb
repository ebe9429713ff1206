Imports System.Windows.Forms

''' <summary>
''' Shows the HTML file named by Url and prints it through the browser's print dialog.
''' </summary>
Public Class frmImprimirHTML
    Inherits Form

    Private WithEvents wbDocumento As New WebBrowser With {.Dock = DockStyle.Fill}
    Private WithEvents btnImprimir As New Button With {.Text = "Imprimir", .Dock = DockStyle.Bottom}

    ''' <summary>
    ''' Path of the file to show. Must be set before the form loads.
    ''' </summary>
    Public Property Url As String

    Public Sub New()
        Text = "Imprimir"
        Width = 800
        Height = 600
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(wbDocumento)
        Controls.Add(btnImprimir)
    End Sub

    Private Sub frmImprimirHTML_Load(sender As Object, e As EventArgs) Handles Me.Load
        wbDocumento.Navigate(New Uri(Url))
    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As EventArgs) Handles btnImprimir.Click
        wbDocumento.ShowPrintDialog()
    End Sub
End Class
