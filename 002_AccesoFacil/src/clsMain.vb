' Runs one configured action per call. It opens the XEngine connection, checks the licence, turns
' the function name into a node ID and builds an rtApplication from it. The run then passes
' through an optional debug dialog, a single-record check, module-parameter validation and an
' optional capture window before validation and execution. The shared Aplicacion and Cancelado
' fields carry state between these steps. Main only registers the executable as a component.
Imports LANMELIN.Base
Imports xe = LANMELIN.Base.xeClsMain
Imports cae = LANMELIN.Base.xeEngRibbonControl
Public Class clsMain
    Inherits xeClsMain
    Public Shared Aplicacion As rtApplication
    Public Shared Cancelado As Boolean
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub ExecuteFunction(ByVal sFunctionName As String)
        Try
            NucleoBaseDatos.BaseDatos.NuevaConexion("XEngine", XEngineLib.DataLayer.FullConnectionString)
            NucleoBaseDatos.BaseDatos.EstablecerConexionActual("XEngine")
            If Not XEngineLib.LicenceIsAtLeast("RHC") Then
                MsgBox("Active una licencia de HCAI")
                Return
            End If
            ' Numeric names come back unchanged, while "Identificar" is swapped for its control's
            ' ID.
            Dim iNodoID As String = ObtenerAppID(sFunctionName)
            ' The third argument is True when the ID is not a positive number: "abc" gives Val 0
            ' and True, while "45" gives False.
            If Val(iNodoID) < 1 Then
                Aplicacion = New rtApplication(iNodoID, Me, True)
            Else
                Aplicacion = New rtApplication(iNodoID, Me, False)
            End If
            ' Also stored on rtApplication's shared field, so code reading it from there gets this
            ' same instance.
            rtApplication.Aplicacion = Aplicacion
            Aplicacion.CargarDatos()
            If Aplicacion.EsDepuracion Then
                Dim vna As New vnaOpciones
                vna.ShowDialog()
                If Not vna.Continuar Then
                    Return
                End If
            End If

            ' Refuses multiple selections when the parameter is on. IDs "12,15" split into 2 parts
            ' and are stopped, while an empty IDs string splits into 1 part and passes.
            If NucleoLANMELIN.Cadenas.LogicoValido(Aplicacion.ObtenerParametroValor("AppAllowOnlyOneRecord")) AndAlso Split(clsMain.IDs, ",").Length > 1 Then
                MsgBox("Debe seleccionar un solo registro", MsgBoxStyle.OkOnly, Aplicacion.ControlCaption)
                Return
            End If
            If NucleoLANMELIN.Cadenas.LogicoValido(Aplicacion.ObtenerParametroValor("AppLightweight")) AndAlso Val(ModuleID) > 0 Then
                ' A True result from module validation ends the run here.
                If Aplicacion.ValidarParametrosModulo(IDModulo) Then
                    Return
                End If
            End If
            If Aplicacion.MostrarVentana Then
                Dim wndw As New CaptureWindow
                wndw.Titulo = Aplicacion.ControlCaption
                wndw.Show()
                ' Pumps Windows messages so the window stays responsive, blocking until it is
                ' hidden. Cancelado is left as it stands on this path, while the no-window branch
                ' clears it so that run proceeds.
                While wndw.IsVisible
                    System.Windows.Forms.Application.DoEvents()
                End While
            Else
                Cancelado = False
            End If
            If Not Cancelado Then
                ' When the window was shown outside debug mode, the run ends once it closes. Only
                ' debug or no-window runs reach execution.
                If Aplicacion.MostrarVentana AndAlso Not Aplicacion.EsDepuracion Then
                    Return
                End If
                ' Both checks must pass before the functions run, and the debug flag is passed on.
                If Aplicacion.EjecutarValidacion Then
                    If Aplicacion.ValidarProceso Then
                        Aplicacion.EjecutarFunciones(Aplicacion.EsDepuracion)
                    End If
                End If
            End If
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "clsMain.ExecuteFunction", True, Nothing, False)
        Finally
            ' Runs after every early Return or exception, so the shared application never outlives
            ' a call and all connections are closed.
            Aplicacion = Nothing
            NucleoBaseDatos.BaseDatos.DesconectarTodo()
        End Try


    End Sub
    Private Function ObtenerAppID(ByVal sFunctionName As String) As String
        Try
            ' Any name whose Val is 1 or more skips the lookup and is returned as given.
            If Val(sFunctionName) < 1 Then
                'Es identificar
                If UCase(sFunctionName) = "IDENTIFICAR" Then
                    Dim tbl As NucleoBaseDatos.TablaBase
                    Dim tblResult As DataTable
                    tbl = New NucleoBaseDatos.TablaBase("engRibbonControl", True)
                    tblResult = tbl.CrearVista(New String() {NucleoBaseDatos.GeneradorSQL.InCondicion("ControlExecute", "AccesoFacil.Identificar", "'", "=")}, "Or").Tabla
                    If tblResult.Rows.Count > 0 Then
                        ' Rewrites the placeholder ControlExecute of the first matching control to
                        ' its own ID, so later launches pass the ID directly; for ControlID 37 it
                        ' becomes "AccesoFacil.37". Other controls keep the placeholder.
                        tbl.Actualizar(New String() {NucleoBaseDatos.GeneradorSQL.InSentencia("ControlExecute", "AccesoFacil." & tblResult.Rows(0)!ControlID, "'")}, _
                        New String() {NucleoBaseDatos.GeneradorSQL.InCondicion("ControlExecute", "AccesoFacil.Identificar", "'", "="), NucleoBaseDatos.GeneradorSQL.InCondicion("ControlID", tblResult.Rows(0)!ControlID, "", "=")}, "And")
                        ' The numeric ID is returned as the function's String result.
                        Return Val(tblResult.Rows(0)!ControlID)
                    Else
                        ' Raised when no control still holds the placeholder to rewrite.
                        Throw New Exception("Reinicie el programa para usar este control.")
                    End If
                End If
            End If
            Return sFunctionName
        Catch ex As Exception
            ' Rethrown, so ExecuteFunction shows it and stops instead of running with no ID.
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "clsMain.ObenerAppID", False, Nothing, False)
        End Try
    End Function
    Public Shared Function DirectorioAccesoFacil()
        Try
            ' Gives the folder of the running assembly, which Main uses to locate the executable.
            Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "AccesoFacil.DirectorioAccesoFacil", False, Nothing, False)
        End Try
    End Function
    <STAThread()> _
    Public Shared Sub Main()
        Try
            ' Registers AccesoFacil.exe from that same folder and confirms the install. Any
            ' failure is reported instead of the message.
            Dim sComponente As String = IO.Path.Combine(DirectorioAccesoFacil, "AccesoFacil.exe")
            NucleoLANMELIN.Archivos.RegistrarComponente(sComponente)
            MsgBox("Acceso Fácil. Instalación correcta.")
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "AccesoFacil.Main", True, Nothing, False)
        End Try
    End Sub
End Class
