Imports LANMELIN.Base.NucleoLANMELIN

Friend Class Application
    Inherits System.Windows.Application

    ' Note: para ver eventos solo en esta aplicación haga clic 
    ' en la ventana Objeto de clase (Object Class) de arriba 
    ' y luego elija el evento en la lista "Nombre de archivo de código" (Method Name) de la derecha.

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            ' Builds a new AssemblyInfo on every read, always describing this executing assembly
            ' rather than the calling one.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
