''' <summary>
''' Bundles a worker thread with its owning process, a list of named parameters and a status string.
''' The caller builds the task with a process and an unstarted thread and adds parameters by name.
''' It then calls Ejecutar, which starts the thread with the task itself as the argument, blocks
''' until the thread ends, and raises Termino. Worker code reads parameters back through
''' ObtenerParametro, ObtenerParametroValor or ObtenerParametros, and assigning Estado raises
''' EstadoCambio.
''' </summary>
Public Class lanmelinTarea

    Public Property Proceso As lanmelinProceso
    Public Property Estado As String
        Get
            Return _Estado
        End Get
        Set(value As String)
            _Estado = value
            ' Raised on every assignment, even when the new value equals the old one.
            RaiseEvent EstadoCambio(_Estado)

        End Set
    End Property
    Public Property Hilo As System.Threading.Thread
    Public Property Parametros As List(Of Parametro)
    Public ReadOnly Property HiloActual As System.Threading.Thread
        Get
            Return _HiloActual
        End Get
    End Property

    Private _HiloActual As System.Threading.Thread
    Private _Estado As String
    Public Event Termino()
    Public Event EstadoCambio(ByVal sEstado As String)

    Public Sub New()
    End Sub
    Public Sub New(ByVal cpProceso As lanmelinProceso, ByVal tHilo As System.Threading.Thread)
        Try
            Proceso = cpProceso
            Hilo = tHilo
            ' Written to the field rather than the property, so no EstadoCambio fires during
            ' construction.
            _Estado = ""
            Parametros = New List(Of Parametro)
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "lanmelinTarea.New", False, Nothing, False)
        End Try
    End Sub

    Public Sub Ejecutar()
        Dim sId As String = Hilo.Name
        Try
            ' The apartment state can only be set before Start, so these two steps must stay in
            ' this order.
            Hilo.SetApartmentState(Threading.ApartmentState.STA)
            ' Passing Me only works if the thread was created with a parameterized start delegate,
            ' and the worker receives this task as its argument.
            Hilo.Start(Me)
            ' Copies the status once, just after the start; later changes to Estado are not passed
            ' to the process here.
            Proceso.Estado = Estado
            ' Blocks the calling thread, checking every millisecond, until the worker finishes.
            Do While Hilo.IsAlive()
                System.Threading.Thread.Sleep(1)
            Loop
            RaiseEvent Termino()
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "lanmelinTarea.Ejecutar", False, "pn: " & sId, False)
        End Try
    End Sub

    Public Sub AgregarParametro(ByVal sNombre As String, ByVal oValor As Object)
        Try
            Dim pParametro As New Parametro
            pParametro.Nombre = sNombre
            pParametro.Valor = oValor
            AgregarParametro(pParametro)
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "lanmelinTarea.AgregarParametro", False, Nothing, False)
        End Try
    End Sub
    Public Sub AgregarParametro(ByVal pParametro As Parametro)
        Try
            Parametros.Add(pParametro)
        Catch ex As Exception
            NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "lanmelinTarea.AgregarParametro", False, Nothing, False)
        End Try
    End Sub
    Public Function ObtenerParametro(ByVal sNombre As String) As Parametro
        Try
            For Each oParametro As Parametro In Parametros
                If sNombre = oParametro.Nombre Then
                    Return oParametro
                End If
            Next
            ' Parametro is a structure, so a missing name returns a default value whose fields are
            ' Nothing rather than Nothing itself; when names repeat, the first match wins.
            Return New Parametro
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "lanmelinTarea.ObtenerParametro", False, Nothing, False)
        End Try
    End Function

    Public Function ObtenerParametroValor(ByVal sNombre As String) As Object
        Try
            If IsNothing(ObtenerParametro(sNombre)) Then
                Return ""
            Else
                Return ObtenerParametro(sNombre).Valor
            End If
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "lanmelinTarea.ObtenerParametroValor", False, Nothing, False)
        End Try
    End Function

    Public Function ObtenerParametros() As Object()
        Try
            ' A VB array bound is the upper index, so this has Count + 1 slots: with two
            ' parameters the result is {Proceso, first, second}.
            Dim aParametros(Parametros.Count) As Object
            aParametros(0) = Proceso
            For iContador As Integer = 1 To Parametros.Count Step 1
                aParametros(iContador) = Parametros(iContador - 1)
            Next
            Return aParametros
        Catch ex As Exception
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "lanmelinTarea.ObtenerParametros", False, Nothing, False)
        End Try
    End Function

    Public Structure Parametro
        Public Property Nombre As String
        Public Property Valor As Object
        Public Property Tarea As lanmelinTarea
    End Structure
End Class
