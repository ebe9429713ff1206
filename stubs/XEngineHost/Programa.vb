' Example of the host's part: it creates AccesoFacil's clsMain, hands it the host object, the
' selected IDs and the module, and calls ExecuteFunction with its first argument.
' Usage: XEngineHost.exe <IDENTIFICAR | AppID | AppKey> [IDs separated by commas] [ModuleID]
Module Programa

    <STAThread()>
    Sub Main(ByVal aArgumentos() As String)
        Dim oComponente As New AccesoFacil.clsMain
        oComponente.XEngineLib = New XEngineLib With {.OwnedBusinessEntityID = 1, .UserID = 1, .GroupID = 1}
        oComponente.AllIDs = If(aArgumentos.Length > 1, aArgumentos(1), "")
        oComponente.ModuleID = If(aArgumentos.Length > 2, Val(aArgumentos(2)), 0)
        oComponente.ExecuteFunction(aArgumentos(0))
    End Sub

End Module
