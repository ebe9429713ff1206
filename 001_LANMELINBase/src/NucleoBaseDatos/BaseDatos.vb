' Keeps a shared, named list of OLE DB connections plus one current connection that query helpers
' use. Callers register connections with NuevaConexion, pick one by name with
' EstablecerConexionActual, then run Tabla against it. Conexion fetches any registered entry
' without changing the current one. Every method catches its own exceptions and hands them to
' Excepciones.ProcesarExcepcion, and returns that call's result wherever a value is expected.
Imports System.Data.OleDb
Imports LANMELIN.Base.NucleoLANMELIN

Namespace NucleoBaseDatos
Public Class BaseDatos

    Public Shared Conexiones As List(Of ConexionBaseDatos)
    Public Shared ConexionActual As ConexionBaseDatos


    Public Sub New()
    End Sub
    ''' <summary>
    ''' Runs once before any shared member is used, so the list exists before the first
    ''' NuevaConexion call.
    ''' </summary>
    Shared Sub New()
        Try
            Conexiones = New List(Of ConexionBaseDatos)
        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "BaseDatos.New", False, Nothing, False)
        End Try
    End Sub
    Public Shared Sub NuevaConexion(ByVal sNombre As String, ByVal sCadenaConexion As String)
        Try
            Dim bd As New ConexionBaseDatos(sNombre, sCadenaConexion)
            ' The connection is added before Conectar, so if connecting fails it still stays
            ' registered under its name.
            Conexiones.Add(bd)
            bd.Conectar()

        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "BaseDatos.NuevaConexion", False, Nothing, False)

        End Try
    End Sub

    Public Shared Sub EstablecerConexionActual(ByVal sNombre As String)
        Try
            ' This is a linear search by Nombre, and with duplicate names the first registered
            ' entry wins. If nothing matches, the thrown exception goes to the handler and
            ' ConexionActual keeps its previous value.
            For Each Conexion As ConexionBaseDatos In Conexiones
                With Conexion
                    If .Nombre = sNombre Then
                        ConexionActual = Conexion
                        Exit Sub
                    End If
                End With
            Next
            Throw New Exception("No existe la conexión '" & sNombre & "'")

        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "BaseDatos.EstablecerConexionActual", False, Nothing, False)
        End Try
    End Sub

    Public Shared Function Conexion(ByVal sNombre As String) As ConexionBaseDatos
        Try
            ' Same search as EstablecerConexionActual, but it only returns the entry and leaves
            ' ConexionActual untouched.
            For Each oConexion As ConexionBaseDatos In Conexiones
                With oConexion
                    If .Nombre = sNombre Then
                        Return oConexion
                    End If
                End With
            Next
            Throw New Exception("No existe la conexión '" & sNombre & "'")

        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "BaseDatos.EstablecerConexionActual", False, Nothing, False)
        End Try
    End Function

    Public Shared Sub DesconectarTodo()
        Try
            ' If any Desconectar throws, the loop stops and Clear is skipped, and ConexionActual
            ' is not reset here either way.
            For Each DBx As ConexionBaseDatos In Conexiones
                DBx.Desconectar()
            Next
            Conexiones.Clear()

        Catch ex As Exception
            Excepciones.ProcesarExcepcion(ex, "BaseDatos.DesconectarTodo", False, Nothing, False)
        End Try
    End Sub


    Public Shared Function CadenaConexionSql(ByVal sServidor As String, ByVal sCatalogo As String, ByVal sUsuario As String, ByVal sContraseña As String) As String
        Try
            Dim sFormato As String = "Provider=SQLOLEDB; Data Source={0};Initial Catalog={1};User ID={2};Password={3};"
            ' For example, ("srv", "ventas", "u", "p") gives "Provider=SQLOLEDB; Data
            ' Source=srv;Initial Catalog=ventas;User ID=u;Password=p;".
            Return String.Format(sFormato, sServidor, sCatalogo, sUsuario, sContraseña)
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "BaseDatos.CadenaConexionSql", False, Nothing, False)
        End Try
    End Function


    Public Shared Function CadenaConexionAccess(ByVal sArchivo As String) As String
        Try
            Dim sFormato As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}"
            ' For example, "datos.mdb" gives "Provider=Microsoft.Jet.OLEDB.4.0;Data
            ' Source=datos.mdb".
            Return String.Format(sFormato, sArchivo)
        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "BaseDatos.CadenaConexioAccess", False, Nothing, False)
        End Try
    End Function

    Public Shared Function Tabla(ByVal sSql As String) As DataTable
        Try
            Dim dt As New DataTable
            ' EstablecerConexionActual must be called first. If ConexionActual is Nothing, the
            ' member access throws and the handler's result is returned instead of a table. The
            ' query runs as plain text with an empty parameter array.
            With ConexionActual
                .Adaptador(sSql, New String() {}, CommandType.Text).Fill(dt)
            End With
            Return dt

        Catch ex As Exception
            Return Excepciones.ProcesarExcepcion(ex, "BaseDatos.Tabla", False, Nothing, False)
        End Try
    End Function

End Class
End Namespace
