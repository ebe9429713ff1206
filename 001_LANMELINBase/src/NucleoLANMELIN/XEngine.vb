' Resolves fixed folders of the Compac\ComercialSP installation: the program folder, its Icons
' subfolder and the data folder. Each function has no declared return type, so it returns Object.
Namespace NucleoLANMELIN
Public Class XEngine
    Public Shared Function CarpetaInstalacion()
        Try
            Dim sCarpetaDefault As String = System.Environment.GetEnvironmentVariable("ProgramFiles")
            Dim sCarpeta As String
            ' The 32-bit folder is tried first. From a 64-bit process ProgramFiles is C:\Program
            ' Files, so C:\Program Files (x86)\Compac\ComercialSP is checked. If it is missing,
            ' C:\Program Files\Compac\ComercialSP is used.
            If System.IO.Directory.Exists(System.IO.Path.Combine(String.Concat(sCarpetaDefault, " (x86)"), "Compac\ComercialSP")) Then
                sCarpeta = System.IO.Path.Combine(String.Concat(sCarpetaDefault, " (x86)"), "Compac\ComercialSP")
            Else
                sCarpeta = System.IO.Path.Combine(sCarpetaDefault, "Compac\ComercialSP")
            End If
            Return sCarpeta
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.XEngine.CarpetaInstalacion")
        End Try
    End Function

    Public Shared Function CarpetaDatos()
        Try
            ' The fixed path is returned without checking that it exists.
            Return "C:\Compac\ComercialSP"
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.XEngine.CarpetaDatos")
        End Try
    End Function


    Public Shared Function CarpetaIconos()
        Try
            ' Follows whichever folder CarpetaInstalacion chose.
            Return IO.Path.Combine(CarpetaInstalacion(), "Icons")
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.XEngine.CarpetaIconos")
        End Try
    End Function

End Class
End Namespace
