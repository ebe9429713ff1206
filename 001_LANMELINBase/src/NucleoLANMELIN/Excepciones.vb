' Wraps an exception in an rtExcepcion, or appends the method name to its Rastreo list if it
' already is one. Nested catches therefore build a trace. The error is then shown, returned or
' thrown, depending on the flags.
Namespace NucleoLANMELIN
Public Class Excepciones
    Public Shared Function ProcesarExcepcion(ex As Exception, sMetodo As String, Optional bMostrar As Boolean = False, Optional sMensajeExtra As String = Nothing, Optional bReturnException As Boolean = False) As Object
        Dim ex2 As rtExcepcion
        If TypeOf ex Is rtExcepcion Then
            ex2 = ex
            ex2.Rastreo.Add(sMetodo)
        Else
            ex2 = New rtExcepcion(sMetodo, ex.Message)
        End If
        If sMensajeExtra <> Nothing Then ex2.MensajeExtra = sMensajeExtra
        If bMostrar Then
            ex2.Mostrar()
        Else
            ' With both flags False the exception is thrown.
            If Not bReturnException Then Throw ex2
        End If
        If bReturnException Then Return ex2
        Return Nothing
    End Function
End Class
End Namespace
