' Writes text files, reports a file's detected encoding, and registers or unregisters an assembly
' as a COM+ component through EnterpriseServices.RegistrationHelper. Registration is run by
' wrapping Registrar in a thread that is added as a task of a vnaCarga dialog. The path is stored
' under the "Archivo" parameter, which Registrar reads back. Errors go to
' Excepciones.ProcesarExcepcion.
Imports System
Imports System.IO
Imports System.Text

Namespace NucleoLANMELIN
Public Class Archivos
    Public Shared Sub CrearArchivoTexto(sArchivo As String, sDatos As String)
        Try
            ' An existing file is deleted first, so the new content replaces it.
            If File.Exists(sArchivo) Then File.Delete(sArchivo)
            Using fs = File.Create(sArchivo)
                ' GetBytes returns only the encoded text, without the byte-order mark, so the file
                ' holds UTF-8 with no preamble.
                Dim arrContent As Byte() = (New UTF8Encoding(True)).GetBytes(sDatos)
                fs.Write(arrContent, 0, arrContent.Length)
            End Using
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Archivos.CrearArchivoTexto")
        End Try
    End Sub

    Public Shared Sub RegistrarComponente(sArchivo As String)
        Try
            Dim sNombre As String = Path.GetFileNameWithoutExtension(sArchivo)
            Dim vProceso As New vnaCarga
            Dim oHilo As New Threading.Thread(AddressOf Registrar)
            Dim tTarea As lanmelinTarea = vProceso.Proceso.AgregarTarea(oHilo)
            tTarea.AgregarParametro("Archivo", sArchivo)
            vProceso.ShowDialog()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "FuncionesLANMELIN.RegistrarComponente", True)
        End Try
    End Sub

    Public Shared Sub DesRegistrarComponente(sArchivo As String)
        Try
            Dim sNombre As String = Path.GetFileNameWithoutExtension(sArchivo)
            Dim oRH As New System.EnterpriseServices.RegistrationHelper()
            ' The file name without extension is the COM+ application name, matching the name
            ' Registrar installs under.
            oRH.UninstallAssembly(sArchivo, sNombre)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Function Codificacion(sArchivo As String) As Encoding
        Try
            ' The encoding is detected from the byte-order mark only on the first read, so
            ' CurrentEncoding is read after Read; a file without a mark reports UTF-8.
            Using stream = New StreamReader(sArchivo, True)
                stream.Read()
                Return stream.CurrentEncoding
            End Using
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "NulceoLANMELIN.Archivos.Codificacion")
        End Try
    End Function

    Private Shared Sub Registrar(ctTarea As lanmelinTarea)
        Try
            ctTarea.Estado = "Registrando componente."
            If Not File.Exists(ctTarea.ObtenerParametroValor("Archivo")) Then Throw New Exception(ctTarea.ObtenerParametroValor("Archivo") & " No existe!")
            Dim sArchivo As String = ctTarea.ObtenerParametroValor("Archivo")
            Dim sNombre As String = Path.GetFileNameWithoutExtension(sArchivo)
            Dim sCarpeta As String = Path.GetDirectoryName(sArchivo)
            ' The type library goes beside the assembly, for example C:\x\Comp.dll gives
            ' C:\x\Comp.tlb.
            Dim sBiblioteca As String = Path.Combine(sCarpeta, sNombre & ".tlb")
            Dim oRH As New System.EnterpriseServices.RegistrationHelper()
            ' The application named after the file is reused if present, otherwise created.
            oRH.InstallAssembly(sArchivo, sNombre, sBiblioteca, System.EnterpriseServices.InstallationFlags.FindOrCreateTargetApplication)
        Catch ex As Exception
            ' With bMostrar True the error is shown, not rethrown, so the dialog's task ends
            ' quietly.
            Excepciones.ProcesarExcepcion(ex, "FuncionesLANMELIN.Registrar", True)
        End Try
    End Sub
End Class
End Namespace
