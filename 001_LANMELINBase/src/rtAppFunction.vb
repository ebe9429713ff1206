' Represents one configurable function record of an application. It loads its fields from a data
' row, writes them back through Guardar using the column assignments from SentenciasSql and the
' FunctionID filter from FiltrosSql, and runs its command against a data row. Execution runs the
' command as a stored procedure, as SQL text or as a late-bound call on FuncionesLANMELIN, and
' reports the outcome through Resultado and Estado. Every Estado assignment picks an icon name and
' raises EstadoCambio, and Resultado is set before it so listeners can read it. The d_ properties
' hold an editable copy, which DetenerDiseño either saves to the table and the live properties or
' overwrites with the live values.
Imports System.Data.SqlClient
Imports System.Data

Imports LANMELIN.Base.NucleoLANMELIN
Imports LANMELIN.Base.NucleoBaseDatos

''' <summary>
''' Seguir esta convención de nombre para propiedades públicas, Privadas, de cambio, variables globales, etc.
'''  -Privadas  
'''     _privada 
'''  -Públicas  
'''   -Primer tipo dato, la otra información debe iniciar con may.
'''     DataView
'''   -No debe utilizar palabras reservadas en Visual como nombre de variables
'''     Estado->Estus, Validar->Verificador  
'''  -Propiedades  
'''     Propiedad             representar a privada  
'''     _privada              representar la privada  
'''  -Métodos enunciado directo  
'''     Traslado (no objetoValor, sí objetoMasculinoSingular)  
''' </summary>
Public Class rtAppFunction
    Inherits rtAppObject
    Implements iAppObject

    ''' <summary>
    ''' One table descriptor is shared by every instance. All saves from this class go through it,
    ''' and GuardarDiseño also reads the newest FunctionID from it.
    ''' </summary>
    Public Shared TablaBase As New TablaBase("rtAppFunction", True)

    Public Property FunctionID As Long Implements iAppObject.ID
    Public Property EventFunctionID As Integer
    Public Property ExecutionOrder As Long
    Public Property Description As String
    Public Property FunctionName As String
    Public Property CommandTypeID As Integer
    Public Property Command As String
    Public Property StoredProcedure As String
    Public Property RunOnce As Boolean
    Public Property Resultado As String
    Public Property IconoEstado As String

    ''' <summary>
    ''' The value is stored as the EstadoEjecucion enum but exposed as Integer. Each assignment
    ''' raises EstadoCambio, even when the value is unchanged. A number outside 0 to 3 matches no
    ''' case below, so IconoEstado keeps its previous name.
    ''' </summary>
    Public Property Estado As Integer
        Get
            Return _Estado
        End Get
        Set(value As Integer)
            _Estado = value

            Select Case Estado
                Case EstadoEjecucion.EnEspera
                    IconoEstado = "CampaignFlow16"
                Case EstadoEjecucion.EnEjecucion
                    IconoEstado = "Crystal_NextOne"
                Case EstadoEjecucion.ConError
                    IconoEstado = "Cancelled"
                Case EstadoEjecucion.Correcto
                    IconoEstado = "Valid"
            End Select

            RaiseEvent EstadoCambio()

        End Set
    End Property

    Dim _Estado As EstadoEjecucion

    Public Event EstadoCambio()

    ''' <summary>
    ''' Values are 0 to 3 in declaration order, so EnEspera is 0 and ConError is 3. The Estado
    ''' setter maps each one to an icon name.
    ''' </summary>
    Public Enum EstadoEjecucion
        EnEspera
        EnEjecucion
        Correcto
        ConError
    End Enum

    ''' <summary>
    ''' These numbers are what EventFunctionID stores and what the ID column of TablaEventos lists.
    ''' </summary>
    Public Enum EventFunction
        OnAccept = 1
        OnDataChanged = 2
        OnStart = 3
        OnFinally = 4
        OnValidate = 5
    End Enum

    Public Enum ExecutionAlgorithm
        PorID = 1
        PorFuncion = 2
        UnaVez = 3
    End Enum

    ''' <summary>
    ''' The numbers match the CommandTypeID values read from the table and the IDs in TablaTipos.
    ''' EjecutarFuncion branches on them, and any other number ends in ConError.
    ''' </summary>
    Public Enum CommandType
        StoredProcedure = 1
        SQL = 2
        LanmelinMethod = 3
        LanmelinFunction = 4
    End Enum

    ''' <summary>
    ''' Defaults for a new function go into the d_ edit copy only. The live properties stay empty
    ''' until GuardarDiseño copies them over.
    ''' </summary>
    Sub New()
        MyBase.New()
        d_EventFunctionID = EventFunction.OnAccept
        d_ExecutionOrder = 0
        d_FunctionName = "NuevaFuncion"
        d_CommandTypeID = CommandType.StoredProcedure
        ' Assigning the field directly skips the Estado setter, so no icon name is set and no
        ' EstadoCambio is raised.
        _Estado = EstadoEjecucion.EnEspera
    End Sub

    Sub New(ByVal AppAplicacion As rtApplication)
        MyBase.New(AppAplicacion)
        ' Going through the setter sets IconoEstado to the waiting icon.
        Me.Estado = EstadoEjecucion.EnEspera
    End Sub

    Sub New(ByVal AppAplicacion As rtApplication, ByVal drRegistro As DataRow)
        MyBase.New(AppAplicacion)

        ' The row is loaded first, so the waiting state is set on a filled object.
        CargarObjetoRegistro(drRegistro)
        Me.Estado = EstadoEjecucion.EnEspera
    End Sub

    Public Sub CargarObjetoRegistro(ByVal drRegistro As DataRow) Implements iAppObject.CargarObjetoRegistro
        Try
            With drRegistro

                ' Val reads the leading number of the text and yields 0 when there is none, so an
                ' empty or DBNull column gives 0. For example, "12abc" gives 12.
                FunctionID = Val(.Item("FunctionID").ToString)
                EventFunctionID = Val(.Item("EventFunctionID").ToString)
                ExecutionOrder = Val(.Item("ExecutionOrder").ToString)
                Description = .Item("Description").ToString
                FunctionName = .Item("FunctionName").ToString
                CommandTypeID = Val(.Item("CommandTypeID").ToString)
                Command = .Item("Command").ToString
                StoredProcedure = .Item("StoredProcedure").ToString
                ' An empty or non-boolean value reads as False.
                RunOnce = LogicoValido(.Item("RunOnce"))

                ' Rows whose Command is empty are converted: the stored procedure name becomes the
                ' command, the old FunctionName moves into Description, and the row is written
                ' back. These reassignments must come before Guardar, because SentenciasSql reads
                ' these properties and FiltrosSql targets the loaded FunctionID.
                If .Table.Columns.Contains("StoredProcedure") AndAlso Command = "" Then
                    Command = .Item("StoredProcedure").ToString
                    CommandTypeID = CommandType.StoredProcedure
                    Description = .Item("FunctionName").ToString
                    FunctionName = ""

                    Guardar(TablaBase, SentenciasSql, FiltrosSql, "And")
                End If

            End With
        Catch ex As Exception
            ' Errors are handled here and not rethrown, so the properties stay assigned up to the
            ' column that failed.
            ProcesarExcepcion(ex, "rtAppFunction.CargarRegistro", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the column assignments in the order Guardar receives them, led by the application's
    ''' own clause. The third argument is the quote placed around the value: a single quote for text
    ''' columns, none for numbers and RunOnce.
    ''' </summary>
    Public Function SentenciasSql() As String()
        Try
            Dim Sentencia As String() = {Aplicacion.SentenciaAplicacion(),
                  InSentencia("EventFunctionID", Me.EventFunctionID, ""),
                  InSentencia("ExecutionOrder", Me.ExecutionOrder, ""),
                  InSentencia("FunctionName", Me.FunctionName, "'"),
                  InSentencia("CommandTypeID", Me.CommandTypeID, ""),
                  InSentencia("Command", Me.Command, "'"),
                  InSentencia("Description", Me.Description, "'"),
                  InSentencia("StoredProcedure", Me.StoredProcedure, "'"),
                  InSentencia("RunOnce", Me.RunOnce, "")}

            Return Sentencia
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppFunction.SentenciasSql", False, Nothing, False)
        End Try
    End Function

    Public Function FiltrosSql() As String()
        Try
            ' A single equality on FunctionID, so a save touches just this function's row.
            Dim Filtros As String() = {InCondicion("FunctionID", Me.FunctionID, "", "=")}

            Return Filtros
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppFunction.SentenciasSql", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs the command against one data row and returns a value only for the SQL and
    ''' LanmelinFunction types. Errors are caught inside and reported through Resultado and Estado
    ''' instead.
    ''' </summary>
    Public Function EjecutarFuncion(ByVal drRegistro As DataRow) As Object

        Try
            ' Setting the running state first lets EstadoCambio listeners show progress before the
            ' command runs.
            Estado = EstadoEjecucion.EnEjecucion
            Dim registro As Object()

            registro = drRegistro.ItemArray

            ' An upper bound of Length - 1 gives exactly one string per column. A row with no
            ' columns yields an empty array.
            Dim Registros(registro.Length - 1) As String

            Dim i As Integer = 0

            ' Each value is converted to text so every type goes through Comando the same way.
            ' Example: a row (5, DBNull, "abc") becomes {"5", "", "abc"}.
            For Each obj As Object In registro
                If Not IsDBNull(obj) Then
                    Registros(i) = CStr(obj)
                Else
                    Registros(i) = ""
                End If
                i += 1
            Next

            Select Case CommandTypeID
                ' The row's values are passed positionally to Comando.
                Case CommandType.StoredProcedure
                    ConexionActual.Comando(Command, Registros, System.Data.CommandType.StoredProcedure).ExecuteNonQuery()
                Case CommandType.SQL
                    ' The row's values go to the text as @1...@n, in the same order; the scalar
                    ' result becomes the return value.
                    EjecutarFuncion = ConexionActual.Comando(Command, Registros, System.Data.CommandType.Text).ExecuteScalar()
                Case CommandType.LanmelinMethod
                    ' The command text is first expanded against the row, then parsed into a
                    ' method name and arguments. These are invoked by name on a new
                    ' FuncionesLANMELIN instance, and the call's result is discarded in this
                    ' branch. A name with no matching public method throws and lands in the Catch
                    ' block.
                    Dim Comando As String = NucleoDatos.ProcesarCadena(Command, drRegistro, "AccesoFacil")
                    Dim Fun As New NucleoDatos.Funcion(Comando)

                    Dim lanmelin As New Base.NucleoLANMELIN.FuncionesLANMELIN
                    CallByName(lanmelin, Fun.Nombre, CallType.Method, Fun.ObtenerArgumentos())
                Case CommandType.LanmelinFunction
                    Dim Comando As String = NucleoDatos.ProcesarCadena(Command, drRegistro, "AccesoFacil")
                    Dim Fun As New NucleoDatos.Funcion(Comando)

                    Dim lanmelin As New Base.NucleoLANMELIN.FuncionesLANMELIN
                    ' This branch and the SQL one set a return value. All other paths return Nothing.
                    EjecutarFuncion = CallByName(lanmelin, Fun.Nombre, CallType.Method, Fun.ObtenerArgumentos())
                Case Else
                    ' An unknown CommandTypeID becomes an error, so it reports ConError like a
                    ' failed command.
                    Throw New Exception("No implementado")
            End Select

            ' Resultado is set before Estado so EstadoCambio handlers see the matching message.
            Resultado = "Ejecución Correcta"

            Estado = EstadoEjecucion.Correcto
        Catch ex As Exception
            ' The last argument True makes ProcesarExcepcion return an rtExcepcion. Its Origen and
            ' Deteccion fill the Desde and En parts of the message.
            Dim Excepcion As rtExcepcion = ProcesarExcepcion(ex, "rtAppFunction.EjecutarFuncion", False, Nothing, True)
            Dim MetodoSalida, MetodoEntrada As String

            MetodoSalida = Excepcion.Origen
            MetodoEntrada = Excepcion.Deteccion

            Resultado = ex.Message & vbCrLf & Excepcion.MensajeExtra & vbCrLf & _
                "En: " & MetodoEntrada & vbCrLf & _
                "Desde: " & MetodoSalida

            Estado = EstadoEjecucion.ConError
        End Try

    End Function

    ''' <summary>
    ''' Runs Command as a stored procedure with no parameters, whatever CommandTypeID holds. Unlike
    ''' the row overload, it does not set the running state first, so Estado goes straight to
    ''' Correcto or ConError.
    ''' </summary>
    Public Sub EjecutarFuncion()
        Try
            ConexionActual.Comando(Command, New String() {}, System.Data.CommandType.StoredProcedure).ExecuteNonQuery()

            Resultado = "Ejecución Correcta"

            Estado = EstadoEjecucion.Correcto
        Catch ex As Exception
            Dim Excepcion As rtExcepcion = ProcesarExcepcion(ex, "rtAppFunction.EjecutarFuncion", False, Nothing, True)
            Dim MetodoSalida, MetodoEntrada As String

            MetodoSalida = Excepcion.Origen
            MetodoEntrada = Excepcion.Deteccion

            ' Uses the same layout as the row overload but without MensajeExtra, and En and Desde
            ' share one line.
            Resultado = ex.Message & vbCrLf & _
                "En: " & MetodoEntrada & " " & _
                "Desde: " & MetodoSalida

            Estado = EstadoEjecucion.ConError
        End Try
    End Sub

    ''' <summary>
    ''' Builds the lookup table for event choices, whose ID column matches the EventFunction
    ''' numbers. Columns added without a type are String columns, so the IDs are stored as text.
    ''' </summary>
    Public Shared Function TablaEventos() As DataTable
        Try
            Dim Tabla As New DataTable
            With Tabla
                .Columns.Add("ID")
                .Columns.Add("Nombre")

                .Rows.Add(1, "Al Guardar")
                .Rows.Add(2, "Al Cancelar")
                .Rows.Add(3, "Al Iniciar")
                .Rows.Add(4, "Al Finalizar")
                .Rows.Add(5, "Al Validar Captura")
            End With

            Return Tabla
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppFunction.TablaEventos", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds the lookup table for command types, with IDs 1 to 4 matching the CommandType enum.
    ''' </summary>
    Public Shared Function TablaTipos() As DataTable
        Try
            Dim Tabla As New DataTable
            With Tabla
                .Columns.Add("ID")
                .Columns.Add("Nombre")

                .Rows.Add(1, "Procedimiento almacenado")
                .Rows.Add(2, "InstrucciónSQL")
                .Rows.Add(3, "Método LANMELIN")
                .Rows.Add(4, "Función LANMELIN")
            End With

            Return Tabla
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppFunction.TablaTipos", False, Nothing, False)
        End Try
    End Function

#Region "Diseño"
    ''' <summary>
    ''' Edit copy of the saved fields. Changes made during design touch only these properties until
    ''' DetenerDiseño decides.
    ''' </summary>
    Public Property d_EventFunctionID As Long
    Public Property d_ExecutionOrder As Long
    Public Property d_FunctionName As String
    Public Property d_Description As String
    Public Property d_StoredProcedure As String
    Public Property d_Command As String
    Public Property d_CommandTypeID As Long
    Public Property d_RunOnce As Boolean
    Public Property d_Eliminado As Boolean
    Public Property d_Menu As DataView
    Dim _d_CommandType As Long

    ''' <summary>
    ''' Ends a design session: True persists the edit copy, and False discards it by reloading it
    ''' from the live values.
    ''' </summary>
    Public Sub DetenerDiseño(ByVal bGuardar As Boolean)
        Try
            If bGuardar Then
                GuardarDiseño()
            Else
                RevertirDiseño()
            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppFunction.DetenerDiseño", False, Nothing, False)
        End Try
    End Sub

    Private Sub GuardarDiseño()
        Try

            Dim Filtros As String() = {GeneradorSQL.InCondicion("FunctionID", FunctionID, "", "=")}
            Dim Sentencia As String() = {Aplicacion.SentenciaAplicacion(),
                  InSentencia("EventFunctionID", d_EventFunctionID, ""),
                  InSentencia("ExecutionOrder", d_ExecutionOrder, ""),
                  InSentencia("FunctionName", d_FunctionName, "'"),
                  InSentencia("Description", d_Description, "'"),
                  InSentencia("StoredProcedure", d_StoredProcedure, "'"),
                  InSentencia("Command", d_Command, "'"),
                  InSentencia("CommandTypeID", d_CommandTypeID, ""),
                  InSentencia("RunOnce", d_RunOnce, "")}

            ' The saved values come from the d_ copy, not from the live properties.
            Guardar(TablaBase, Sentencia, Filtros, "And")

            ' A FunctionID below 1 means no row existed yet. The new ID is read back from the
            ' table so later saves and filters target the inserted row.
            If FunctionID < 1 Then
                FunctionID = TablaBase.UltimoID("FunctionID")
            End If

            ' The live properties are updated only after the save, so if Guardar throws they keep
            ' their previous values.
            EventFunctionID = d_EventFunctionID
            ExecutionOrder = d_ExecutionOrder
            FunctionName = d_FunctionName
            Description = d_Description
            StoredProcedure = d_StoredProcedure
            Command = d_Command
            CommandTypeID = d_CommandTypeID
            RunOnce = d_RunOnce

        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppFunction.GuardarDiseño", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Public, so it can also fill the edit copy before a session begins. Besides copying every
    ''' live value into the d_ properties, it clears d_Eliminado.
    ''' </summary>
    Public Sub RevertirDiseño()
        Try
            d_Eliminado = False
            d_EventFunctionID = EventFunctionID
            d_ExecutionOrder = ExecutionOrder
            d_FunctionName = FunctionName
            d_Description = Description
            d_StoredProcedure = StoredProcedure
            d_Command = Command
            d_CommandTypeID = CommandTypeID
            d_RunOnce = RunOnce

        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppFunction.RevertirDiseño", False, Nothing, False)
        End Try
    End Sub

#End Region

End Class
