' Runs a list of tasks one after another on a background thread and reports their progress.
' Callers add tasks with AgregarTarea, then start them all with EjecutarProceso. Each task's state
' change is copied into Estado, which raises EstadoCambio, and Termino is raised at the end. Both
' events are raised on the thread that makes the change, so subscribers may not be on the caller's
' thread.
Imports System.Threading
Imports LANMELIN.Base.NucleoLANMELIN

Public Class lanmelinProceso
#Region " PROPIEDADES "

    Public Property Tareas As List(Of lanmelinTarea)
    Public Event Termino()
    Public Event EstadoCambio()
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            _Estado = value
            ' Raised on every assignment, even when the value does not change.
            RaiseEvent EstadoCambio()
        End Set
    End Property

    Public ReadOnly Property EnEjecucion As Boolean
        Get
            Return _EnEjecucion
        End Get
    End Property

    Public ReadOnly Property Terminado As Boolean
        Get
            Return _Terminado
        End Get
    End Property

#End Region

#Region " PRIVADAS "

    Private _Estado As String
    Private _EnEjecucion As Boolean
    Private _Terminado As Boolean = False

#End Region

#Region " CONSTRUCTOR "

    Public Sub New()
        Tareas = New List(Of lanmelinTarea)
    End Sub

#End Region

#Region " METODOS PUBLICOS "

    Public Function AgregarTarea(tHilo As Thread) As lanmelinTarea
        Try
            Dim oTarea As New lanmelinTarea(Me, tHilo)
            AddHandler oTarea.EstadoCambio, AddressOf Tarea_EstadoCambio
            Tareas.Add(oTarea)
            Return oTarea
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "lanmelinProceso.AgregarTarea")
        End Try
    End Function

    Public Sub EjecutarProceso()
        Try
            Dim tHilo As New Thread(AddressOf Ejecutar)
            ' A single-threaded apartment lets tasks use COM objects that require one.
            tHilo.SetApartmentState(ApartmentState.STA)
            tHilo.Start()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "lanmelinProceso.EjecutarProceso")
        End Try
    End Sub

#End Region

#Region " METODOS PRIVADO "

    Private Sub Tarea_EstadoCambio(sEstado As String)
        Try
            'Aqui se propaga el evento de cambio de estado 
            Estado = sEstado
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "lanmelinProceso.Tarea_EstadoCambio")
        End Try
    End Sub

    Private Sub Ejecutar()
        Try
            _EnEjecucion = True

            For Each oTarea As lanmelinTarea In Tareas
                ' If a task throws, the remaining tasks are skipped, EnEjecucion stays True and
                ' Termino is not raised.
                oTarea.Ejecutar()
            Next

            ' Clearing the state raises EstadoCambio once more before the pause, the message pump
            ' and Termino.
            Estado = ""
            Thread.Sleep(300)
            System.Windows.Forms.Application.DoEvents()

            _EnEjecucion = False
            _Terminado = True
            RaiseEvent Termino()
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "lanmelinProceso.Ejecutar", True)
        End Try
    End Sub

#End Region

End Class
