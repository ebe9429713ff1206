#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' ThreadSafeObjectProvider keeps a separate lazily created instance per thread, so each
        ''' thread sees its own Computer, User, Windows and Log.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        ''' <summary>
        ''' As with s_Computer, each thread that reads My.User gets its own User object, created the
        ''' first time that thread reads it.
        ''' </summary>
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        ''' <summary>
        ''' Because MyWindows is per thread, a window created through My.Windows on one thread is
        ''' not returned to another thread.
        ''' </summary>
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        ''' <summary>
        ''' Each thread reading My.Log gets its own Log instance, so one thread's instance is not
        ''' the object another thread holds.
        ''' </summary>
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Application
            Get
                ' Returns Nothing when no WPF Application is running. It throws
                ' InvalidCastException if the current application is not of this project's
                ' Application type.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' GetInstance builds the Computer on this thread's first read and returns that
                ' same object on later reads from the thread.
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information for the current Web user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                ' Two reads of My.User on one thread return the same User reference; a read on
                ' another thread returns a different one.
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns the Application Log object.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                ' The first read on a thread pays for constructing the Log; later reads on that
                ' thread only fetch the stored instance.
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns the collection of forms in this Application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' The returned MyWindows holds the cached window fields, so every window reached
                ' through My.Windows belongs to the calling thread's MyWindows object.
                Return s_Windows.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Provides access to all the forms in this Application.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' ThreadStatic gives each thread its own table, starting as Nothing. That is why
            ''' Create__Instance__ checks for Nothing before using it.
            ''' </summary>
            <Global.System.ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            ''' <summary>
            ''' When Instance is already set it is returned untouched; otherwise a new T is built
            ''' while T is recorded in the per-thread table. The table is keyed by type, so building
            ''' one window type may create a different type, but not itself. Example: if a
            ''' constructor read its own My.Windows property, the backing field would still be
            ''' Nothing, its type would be in the table, and the check below would throw instead of
            ''' recursing without end.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                ' Only a Nothing field leads to construction, and the New constraint on T is what
                ' allows New T() below.
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' Finding T here means a constructor of T is still on this thread's call
                        ' stack.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            ' The backing field stays Nothing when this is thrown, so a later read
                            ' outside the constructor can still create the window.
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The first construction on a thread creates that thread's table.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    ' The type must be recorded before New T() runs, or the check above could
                    ' never see a construction in progress. It is removed once New T() ends.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        ' If the constructor throws, the exception reaches the property's caller
                        ' and the field stays Nothing, so the next read tries again.
                        Return New T()
                    Finally
                        ' Finally removes the key even after a failed constructor; otherwise every
                        ' later read of that window would throw the InvalidOperationException
                        ' above.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    ' An existing window is returned as is; nothing here checks whether it has
                    ' been closed, so a closed window keeps being returned until the property is
                    ' set to Nothing.
                    Return Instance
                End If
            End Function
            ''' <summary>
            ''' ByRef is what lets this clear the caller's backing field; it only drops the
            ''' reference and makes no call on the window.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub
            ''' <summary>
            ''' ThreadSafeObjectProvider(Of MyWindows) needs a public parameterless constructor to
            ''' create each thread's instance.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                ' This and the overrides below only hide the members from IntelliSense; behaviour
                ' stays that of Object.
                Return MyBase.Equals(o)
            End Function
            ''' <summary>
            ''' Reference-based hash from Object, consistent with the reference equality kept in
            ''' Equals.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            ''' <summary>
            ''' GetType cannot be overridden, so Overloads hides it instead; because MyWindows is
            ''' NotInheritable the result matches what Object.GetType reports.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            ''' <summary>
            ''' Kept only to hide ToString from IntelliSense; the text is still the one Object
            ''' produces.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function
            ''' <summary>
            ''' The getter creates the window on first use and keeps it, so repeated reads return
            ''' the same instance. The setter accepts only Nothing, which drops the reference, or
            ''' the current instance, which is ignored. Every window property below follows this
            ''' pattern.
            ''' </summary>
            Public Property vnaCadenasMostrar() As vnaCadenasMostrar
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Assigning the result back is what makes the instance persist between reads.
                    Me.m_vnaCadenasMostrar = Create__Instance__(Me.m_vnaCadenasMostrar)
                    ' Returns the field just assigned, so two reads with no reset between them
                    ' yield the same reference.
                    Return Me.m_vnaCadenasMostrar
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaCadenasMostrar)
                    ' Reassigning the same instance returns early and does not raise the exception
                    ' below.
                    If value Is Me.m_vnaCadenasMostrar Then Return
                    ' Setting Nothing clears the cached reference; the window is not closed here,
                    ' so a shown window stays open while the next read builds a fresh one.
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaCadenasMostrar)(Me.m_vnaCadenasMostrar)
                        ' Example: after setting Nothing, the field is Nothing and the next get
                        ' goes through Create__Instance__, which constructs a new window.
                        Return
                    End If
                    ' Any other new instance is rejected, so the stored window can only be
                    ' replaced by first clearing it and then reading again.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            ''' <summary>
            ''' The field is public even though hidden from IntelliSense; writing it directly skips
            ''' the setter's checks, and any non-Nothing value placed here is what the getter then
            ''' returns.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaCadenasMostrar As vnaCadenasMostrar
            ''' <summary>
            ''' Same lazy-create and clear-only pattern as vnaCadenasMostrar, with its own backing
            ''' field and its own key in the construction table.
            ''' </summary>
            Public Property vnaCarga() As vnaCarga
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Reading vnaCarga from within vnaCarga's own constructor ends in the
                    ' InvalidOperationException from Create__Instance__.
                    Me.m_vnaCarga = Create__Instance__(Me.m_vnaCarga)
                    Return Me.m_vnaCarga
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaCarga)
                    ' Assigning the instance already held is a no-op, so code that writes back
                    ' what it read does not throw.
                    If value Is Me.m_vnaCarga Then Return
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaCarga)(Me.m_vnaCarga)
                        Return
                    End If
                    ' Assigning a different vnaCarga leaves m_vnaCarga unchanged and throws
                    ' ArgumentException.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaCarga As vnaCarga
            Public Property vnaCorreo() As vnaCorreo
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' A vnaCorreo created on one thread is kept in that thread's MyWindows, so
                    ' another thread reading this property gets a separate instance.
                    Me.m_vnaCorreo = Create__Instance__(Me.m_vnaCorreo)
                    Return Me.m_vnaCorreo
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaCorreo)
                    If value Is Me.m_vnaCorreo Then Return
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaCorreo)(Me.m_vnaCorreo)
                        Return
                    End If
                    ' A replacement vnaCorreo is taken only as Nothing followed by a read, never
                    ' by direct assignment.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaCorreo As vnaCorreo
            Public Property vnaCredenciales() As vnaCredenciales
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Each read goes through Create__Instance__, which returns the stored
                    ' vnaCredenciales at once when the field is set.
                    Me.m_vnaCredenciales = Create__Instance__(Me.m_vnaCredenciales)
                    Return Me.m_vnaCredenciales
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaCredenciales)
                    If value Is Me.m_vnaCredenciales Then Return
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaCredenciales)(Me.m_vnaCredenciales)
                        Return
                    End If
                    ' Rejected assignments leave the previous vnaCredenciales cached and still
                    ' returned by the getter.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaCredenciales As vnaCredenciales
            Public Property vnaEstadoFunciones() As vnaEstadoFunciones
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' If the vnaEstadoFunciones constructor throws, the field keeps Nothing and
                    ' the exception surfaces at this read.
                    Me.m_vnaEstadoFunciones = Create__Instance__(Me.m_vnaEstadoFunciones)
                    Return Me.m_vnaEstadoFunciones
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaEstadoFunciones)
                    If value Is Me.m_vnaEstadoFunciones Then Return
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaEstadoFunciones)(Me.m_vnaEstadoFunciones)
                        Return
                    End If
                    ' Same rule as the other windows: only Nothing or the current instance may be
                    ' assigned.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaEstadoFunciones As vnaEstadoFunciones
            Public Property vnaExExcepcion() As vnaExExcepcion
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Reading vnaExExcepcion while another window's constructor is running on this
                    ' thread is allowed, because the table check is per type.
                    Me.m_vnaExExcepcion = Create__Instance__(Me.m_vnaExExcepcion)
                    Return Me.m_vnaExExcepcion
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaExExcepcion)
                    If value Is Me.m_vnaExExcepcion Then Return
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaExExcepcion)(Me.m_vnaExExcepcion)
                        Return
                    End If
                    ' A different vnaExExcepcion instance is refused here, whether or not the
                    ' stored one has been closed.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaExExcepcion As vnaExExcepcion
            Public Property vnaExTrazabilidad() As vnaExTrazabilidad
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' After a Set to Nothing this read constructs a new vnaExTrazabilidad rather
                    ' than returning the earlier one.
                    Me.m_vnaExTrazabilidad = Create__Instance__(Me.m_vnaExTrazabilidad)
                    Return Me.m_vnaExTrazabilidad
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaExTrazabilidad)
                    If value Is Me.m_vnaExTrazabilidad Then Return
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaExTrazabilidad)(Me.m_vnaExTrazabilidad)
                        Return
                    End If
                    ' ArgumentException is thrown only after the identity and Nothing checks above
                    ' have both failed.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaExTrazabilidad As vnaExTrazabilidad
            Public Property vnaMatricesMostrar() As vnaMatricesMostrar
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' Concurrent reads on different threads each create their own
                    ' vnaMatricesMostrar, since the MyWindows holding this field is per thread.
                    Me.m_vnaMatricesMostrar = Create__Instance__(Me.m_vnaMatricesMostrar)
                    Return Me.m_vnaMatricesMostrar
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaMatricesMostrar)
                    If value Is Me.m_vnaMatricesMostrar Then Return
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaMatricesMostrar)(Me.m_vnaMatricesMostrar)
                        Return
                    End If
                    ' An attempt to swap in another vnaMatricesMostrar throws and leaves the
                    ' cached window in place.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaMatricesMostrar As vnaMatricesMostrar
            Public Property vnaParametrosModulo() As vnaParametrosModulo
                <Global.System.Diagnostics.DebuggerHidden()> _
                Get
                    ' A read of vnaParametrosModulo from inside its own constructor fails, because
                    ' its type is already in the table.
                    Me.m_vnaParametrosModulo = Create__Instance__(Me.m_vnaParametrosModulo)
                    Return Me.m_vnaParametrosModulo
                End Get
                <Global.System.Diagnostics.DebuggerHidden()> _
                Set(ByVal value As vnaParametrosModulo)
                    If value Is Me.m_vnaParametrosModulo Then Return
                    If value Is Nothing Then
                        Me.Dispose__Instance__(Of vnaParametrosModulo)(Me.m_vnaParametrosModulo)
                        Return
                    End If
                    ' A foreign vnaParametrosModulo is refused, so the cached one changes only
                    ' through Nothing followed by a fresh read.
                    Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                End Set
            End Property
            ''' <summary>
            ''' Like the other backing fields, this one is Nothing until the first read of
            ''' vnaParametrosModulo on the owning thread.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_vnaParametrosModulo As vnaParametrosModulo
        End Class
    End Module
End Namespace

#End If
