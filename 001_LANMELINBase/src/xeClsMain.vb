' Keeps one process-wide context for a COM+ serviced component, because every backing field is
' Shared. A host writes values through the instance properties: Value, AllIDs, ModuleID and
' XEngineLib. Any code can then read them through the shared read-only counterparts. IDEmpresa,
' IDUsuario and IDGrupo read 0 until XEngineLib has been assigned. ObtenerListaIDs turns the
' comma-separated AllIDs text into a list of numbers.
Imports System.EnterpriseServices.ServicedComponent

Imports System.Collections.Generic
Public Class xeClsMain
    Inherits System.EnterpriseServices.ServicedComponent
    ''' <summary>
    ''' Shared by all instances, so an assignment through any instance replaces the value set
    ''' through any other.
    ''' </summary>
    Private Shared _Valor As String
    Private Shared _IDs As String
    Private Shared _IDEmpresa As Long
    Private Shared _IDModulo As Long
    Private Shared _IDGrupo As Long
    Private Shared _IDUsuario As Long
    Private Shared _XEngine As Object

   
    ''Valores usados para pasar al formulario
    Public Property Value() As String
        Get
            Return _Valor
        End Get
        Set(ByVal oValue As String)
            Try
                _Valor = oValue
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Set
    End Property
    Public Shared ReadOnly Property Valor() As String
        Get
            Return _Valor
        End Get
    End Property

    'usado para guardar los IDs seleccionados en la forma
    Public Property AllIDs() As String
        Get
            Return _IDs
        End Get
        Set(ByVal oValue As String)
            Try
                _IDs = oValue
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Set
    End Property
    Public Shared ReadOnly Property IDs() As String
        Get
            Return _IDs
        End Get
    End Property

    Public Shared ReadOnly Property IDEmpresa() As Long
        Get
            Return _IDEmpresa
        End Get
    End Property

    ''' <summary>
    ''' Always reads -1, and assigned values are discarded.
    ''' </summary>
    Public Property MustRefreshList() As Long
        Get
            Return -1
        End Get

        Set(ByVal oValue As Long)

        End Set
    End Property

    ''' <summary>
    ''' The getter returns the shared engine, so every instance sees the last engine set through any
    ''' instance.
    ''' </summary>
    Public Property XEngineLib() As Object
        Get
            Return XEngine
        End Get
        Set(ByVal value As Object)
            Try
                ' _XEngine is replaced before the late-bound reads below. If one member is
                ' missing, the exception is shown in a message box, and the fields after it keep
                ' their earlier values.
                _XEngine = value
                _IDEmpresa = value.OwnedBusinessEntityID
                _IDUsuario = value.UserID
                _IDGrupo = value.GroupID
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Set
    End Property

    Public Property ModuleID() As Long
        Get
            Return _IDModulo
        End Get
        Set(ByVal oValue As Long)
            Try
                _IDModulo = oValue
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Shares its backing field with ModuleID, so a write through either one changes what the other
    ''' reads.
    ''' </summary>
    Public Shared Property IDModulo() As Long
        Get
            Return _IDModulo
        End Get
        Set(ByVal value As Long)
            _IDModulo = value
        End Set
    End Property
    Public Shared ReadOnly Property IDGrupo() As Long
        Get
            Return _IDGrupo
        End Get

    End Property
    Public Shared ReadOnly Property IDUsuario() As Long
        Get
            Return _IDUsuario
        End Get

    End Property
    Public Shared ReadOnly Property XEngine() As Object
        Get
            Return _XEngine
        End Get
    End Property

    ''' <summary>
    ''' Parses the shared IDs text into numbers; for example, "3,7,12" gives 3, 7 and 12. VB's Val
    ''' turns a non-numeric or empty piece into 0, so "3,,5" gives 3, 0 and 5.
    ''' </summary>
    Public Shared Function ObtenerListaIDs() As List(Of Long)
        Try
            Dim lista As New List(Of Long)
            Dim cadena As String
            Dim aIDs As String()
            cadena = NucleoLANMELIN.Cadenas.SinEspacios(IDs)
            aIDs = Split(cadena, ",")
            ' Empty input returns an empty list. Split on an empty string yields one empty piece,
            ' which Val would otherwise add as a 0 entry.
            If NucleoLANMELIN.Cadenas.SinEspacios(IDs) = "" Then
                Return lista
            End If
            If aIDs Is Nothing Then
                Return lista
            End If
            If cadena.Length < 1 Then
                Return lista
            End If
            For Each ID As String In aIDs
                lista.Add(Val(ID))
            Next
            Return lista
        Catch ex As Exception
            ' A failure goes to ProcesarExcepcion, whose result becomes the return value.
            Return NucleoLANMELIN.Excepciones.ProcesarExcepcion(ex, "xeClsMain.ObtenerListaIDs")
        End Try
    End Function

End Class
