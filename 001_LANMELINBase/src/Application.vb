''' <summary>
''' Serves as the WPF application class and exposes the metadata of the assembly containing this
''' code to other code in that assembly.
''' </summary>
Class Application
    Inherits System.Windows.Application

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            ' Builds a new AssemblyInfo on every read.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
