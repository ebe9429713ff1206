''' <summary>
''' Gives the folder of the running assembly and passes any failure to the shared exception handler
''' instead of throwing.
''' </summary>
Friend Module modLANMELIN
    Public Function DirectorioLANMELIN()
        Try
            Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "DirectorioLANMELIN", False, Nothing, False)
        End Try
    End Function
End Module
