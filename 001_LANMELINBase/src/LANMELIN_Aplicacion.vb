Imports LANMELIN.Base.NucleoLANMELIN
Imports LANMELIN.Base.NucleoBaseDatos
Imports LANMELIN.Base.NucleoBaseDatos.GeneradorSQL

''' <summary>
''' Base for application objects that persist through a TablaBase, with the owning rtApplication
''' supplying the application filter and assignment that the subclasses add to their SQL.
''' </summary>
Public Class rtAppObject
    Public Property Aplicacion As rtApplication

    Public Sub New()
    End Sub

    Public Sub New(ByVal AppAplicacion As rtApplication)
        Aplicacion = AppAplicacion
    End Sub

    ''' <summary>
    ''' Insert-or-update. CrearVista runs the filters joined by sOperadorCondicional, and any
    ''' matching row sends the same sentences to Actualizar under the same filters; otherwise
    ''' Agregar inserts them. For example, filters {application, ParameterKey = 'AppData'} with no
    ''' match produce a new row.
    ''' </summary>
    Sub Guardar(ByVal tblTablaBase As TablaBase, ByVal aSentencias() As String, ByVal aFiltros() As String, Optional ByVal sOperadorCondicional As String = "And")
        Try
            If tblTablaBase.CrearVista(aFiltros, sOperadorCondicional).Tabla.Rows.Count > 0 Then
                tblTablaBase.Actualizar(aSentencias, aFiltros, sOperadorCondicional)
            Else
                tblTablaBase.Agregar(aSentencias)
            End If
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppObject.Guardar", False, Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Deletes every row the filters select, joined by sOperadorCondicional, so an empty or overly
    ''' broad filter set widens the delete.
    ''' </summary>
    Sub Eliminar(ByVal tblTablaBase As TablaBase, ByVal aFiltros() As String, Optional ByVal sOperadorCondicional As String = "And")
        Try
            tblTablaBase.Eliminar(aFiltros, sOperadorCondicional)
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppObject.Eliminar", False, Nothing, False)
        End Try
    End Sub

End Class

Public Class rtAppObjectbk
    Public Property Aplicacion As rtApplication
    ''' <summary>
    ''' Reads through Aplicacion, so Aplicacion must be set before this property is read.
    ''' </summary>
    Public ReadOnly Property AppID As String
        Get
            Return Aplicacion.AppID
        End Get
    End Property
    Public Property TablaBase As TablaBase
    'Fila con los datos del registro
    Public Property Registro As DataRow
    Public Property Tabla As String
    Public Property CampoLlave As String

    Sub Newbak1(ByVal sTabla As String)
        Try
            TablaBase = New TablaBase(sTabla, True)
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppObject.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Aplicacion is assigned first and TablaBase is built before CargarRegistro, because
    ''' CargarRegistro queries TablaBase.
    ''' </summary>
    Sub New(ByVal sTabla As String, ByVal aFiltros() As String, ByVal appAplicacion As rtApplication)
        Try
            Aplicacion = appAplicacion
            TablaBase = New TablaBase(sTabla, True)
            CargarRegistro(aFiltros)
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppObject.New", False, Nothing, False)
        End Try
    End Sub

    Sub Newbak2(ByVal drRegistro As DataRow)
        Try
            Registro = drRegistro
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppObject.New", False, Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' The filters are joined with "Or", so a row matching any single filter qualifies. Only the
    ''' first returned row is kept. With no rows, Registro keeps its previous value.
    ''' </summary>
    Sub CargarRegistro(ByVal aFiltros() As String)
        Try
            Dim dtDatos As DataTable = TablaBase.CrearVista(aFiltros, "Or").Tabla

            If dtDatos.Rows.Count > 0 Then Registro = dtDatos.Rows(0)
            Exit Sub

        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppObject.CargarRegistro", False, Nothing, False)
            Exit Sub
        End Try
    End Sub

End Class

Public Class rtAppParameter
    Inherits rtAppObject
    Implements iAppObject

    Public Enum ParameterType
        Propiedad = 1
        Parametro = 2
    End Enum

    ''' <summary>
    ''' Shared by every instance and created once for the type, so all parameters read and write the
    ''' same rtAppParameter table.
    ''' </summary>
    Public Shared TablaBase As New TablaBase("rtAppParameter", True)

    ''' <summary>
    ''' Exposed as iAppObject.ID. CargarObjetoRegistro does not set it, so it stays 0 unless a
    ''' caller assigns it.
    ''' </summary>
    Public Property ParameterID As Long Implements iAppObject.ID
    Public Property ParameterKey As String
    Public Property Value As String
    Public Property ParameterTypeID As ParameterType

    Sub New()
    End Sub

    Sub New(ByVal AppAplicacion As rtApplication)
        MyBase.New(AppAplicacion)
    End Sub

    Sub New(ByVal AppAplicacion As rtApplication, ByVal drRegistro As DataRow)
        MyBase.New(AppAplicacion)
        CargarObjetoRegistro(drRegistro)
    End Sub

    ''' <summary>
    ''' Fills the object from a row of rtAppParameter. ParameterTypeID goes through Val, so a blank
    ''' or non-numeric value becomes 0, which matches neither enum member.
    ''' </summary>
    Sub CargarObjetoRegistro(ByVal drRegistro As DataRow) Implements iAppObject.CargarObjetoRegistro
        Try
            With drRegistro
                ParameterKey = .Item("ParameterKey").ToString
                Value = .Item("Value").ToString
                ParameterTypeID = Val(.Item("ParameterTypeID").ToString)

                ' Rows without a "Key" column stop here, so only tables that carry it take the
                ' copy-and-save step below.
                If Not drRegistro.Table.Columns.Contains("Key") Then
                    Exit Sub
                End If

                ' When the row has a non-empty Key but no ParameterKey, Key is copied into
                ' ParameterKey and saved against the row found by Key and application.
                ' ParameterKey must be assigned first because SentenciasSql reads it when the
                ' sentences are built.
                If .Item("Key").ToString <> "" Then
                    If ParameterKey = "" Then
                        ParameterKey = .Item("Key").ToString
                        Guardar(TablaBase, SentenciasSql, {InCondicion("Key", .Item("Key").ToString, "'", "="), Aplicacion.FiltroAplicacion}, "And")
                    End If
                End If
            End With
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppParameter.CargarObjetoRegistro", False, Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Builds the column assignments used by Guardar: the application assignment plus the three
    ''' data columns. Strings are quoted with "'" and the enum is passed unquoted as its number,
    ''' e.g. Parametro becomes 2.
    ''' </summary>
    Function SentenciasSql() As String()
        Try
            SentenciasSql = {Aplicacion.SentenciaAplicacion,
                             InSentencia("ParameterKey", ParameterKey, "'"),
                             InSentencia("Value", Value, "'"),
                             InSentencia("ParameterTypeID", ParameterTypeID, "")}
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppParameter.SentenciasSql", False, Nothing, False)
        End Try
    End Function


    ''' <summary>
    ''' Identifies a parameter by application plus ParameterKey. EliminarParametro uses it, so every
    ''' row with that key in the application is removed.
    ''' </summary>
    Function FiltrosSql() As String()
        Try
            FiltrosSql = {Aplicacion.FiltroAplicacion,
                          InCondicion("ParameterKey", ParameterKey, "'", "=")}
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppParameter.SentenciasSql", False, Nothing, False)
        End Try
    End Function

    Sub EliminarParametro()
        Try
            Eliminar(TablaBase, FiltrosSql)
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppParameter.EliminarParametro", False, Nothing, False)
        End Try
    End Sub

    Function TablaDiseño()
        Try

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds a new two-column table of Clave/Nombre pairs on each call, so callers may modify the
    ''' result freely.
    ''' </summary>
    Shared Function TablaTiposAccesoFacil() As DataTable
        Try
            TablaTiposAccesoFacil = New DataTable

            With TablaTiposAccesoFacil
                .Columns.Add("Clave")
                .Columns.Add("Nombre")

                .Rows.Add("AppData", "Nombre tabla datos")
                .Rows.Add("AppUseItemID", "Campo ItemID")
                .Rows.Add("AppModuleID", "ModuleID default")
                .Rows.Add("AppFormWidth", "Ancho del formulario")
                .Rows.Add("AppGridHeight", "Alto grid")
                .Rows.Add("AppAllowDeleteRows", "Permitir eliminar filas.")
                .Rows.Add("AppShowCancel", "Mostrar botón cancelar")
                .Rows.Add("AppAllowOnlyOneRecord", "Un solo registro")
                .Rows.Add("AppLightweight", "Ejecución ligera")
                .Rows.Add("AppUserValidationMsg", "Mensaje al finalizar")
                .Rows.Add("AppThrowUserID", "Lanzar UserID")
                .Rows.Add("AppThrowModuleID", "Lanzar ModuleID")
                .Rows.Add("AppThrowBusinessEntityID", "Lanzar BusinessEntityID")
                .Rows.Add("AppThrowDepotID", "Lanzar DepotID")
            End With

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppParameter.TablaTiposAccesoFacil", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as TablaTiposAccesoFacil, with three keys. The function has no declared return
    ''' type, so callers receive it as Object.
    ''' </summary>
    Shared Function TablaTiposFiltroFacil()
        Try
            TablaTiposFiltroFacil = New DataTable

            With TablaTiposFiltroFacil
                .Columns.Add("Clave")
                .Columns.Add("Nombre")

                .Rows.Add("AppModuleID", "ModuleID")
                .Rows.Add("AppFunctionToRead", "Consulta lectura")
                .Rows.Add("AppXEngineDataFilter", "Campo filtro consulta")
            End With

        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtAppParameter.TablaTiposFiltroFacil", False, Nothing, False)
        End Try
    End Function

#Region "Diseño"

    ''' <summary>
    ''' The d_ properties are an editable draft of the saved values. DetenerDiseño either commits
    ''' them through GuardarDiseño or resets them from the saved values through RevertirDiseño.
    ''' </summary>
    Public Property d_ParameterKey As String
    Public Property d_Value As String
    Public Property d_ParameterTypeID As Int32
    Public Property d_Eliminado As Boolean

    Sub DetenerDiseño(ByVal bGuardar As Boolean)
        Try
            If bGuardar Then
                GuardarDiseño()
            Else
                RevertirDiseño()
            End If

        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppControl.DetenerDiseño", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The filter uses the saved ParameterKey, not d_ParameterKey, so renaming a key updates the
    ''' existing row instead of inserting a second one. The saved properties take the draft values
    ''' only after Guardar has run.
    ''' </summary>
    Private Sub GuardarDiseño()
        Try
            Dim sFiltros() As String = {Aplicacion.FiltroAplicacion, InCondicion("ParameterKey", ParameterKey, "'", "=")}
            Dim sSentencias() As String = {Aplicacion.SentenciaAplicacion,
                                           InSentencia("ParameterKey", d_ParameterKey, "'"),
                                           InSentencia("Value", d_Value, "'"),
                                           InSentencia("ParameterTypeID", d_ParameterTypeID, "")}
            Guardar(TablaBase, sSentencias, sFiltros)

            ParameterKey = d_ParameterKey
            Value = d_Value
            ParameterTypeID = d_ParameterTypeID
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppControl.GuardarDiseño", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the saved values back into the draft and clears d_Eliminado. The same call can seed
    ''' the draft from the saved values before editing.
    ''' </summary>
    Sub RevertirDiseño()
        Try
            d_Eliminado = False
            d_ParameterKey = ParameterKey
            d_Value = Value
            d_ParameterTypeID = ParameterTypeID
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtAppControl.RevertirDiseño", False, Nothing, False)
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Builds and sends a plain-text message over SMTP. Sender, credentials and server all come from
''' Configuracion, and recipients come from the list fields.
''' </summary>
Public Class rtCorreo
    Public Property Remitente As String
        Get
            Return Configuracion.EmailAddress
        End Get
        Set(ByVal value As String)
            Configuracion.EmailAddress = value
        End Set
    End Property
    Public Property RemitenteNombre As String
        Get
            Return Split(Configuracion.EmailAddress, "@")(0)
        End Get
        Set(ByVal value As String)
            Dim aDireccion() As String = Split(Configuracion.EmailAddress, "@")
            If aDireccion.Length > 1 Then
                Configuracion.EmailAddress = value & "@" & aDireccion(1)
            End If
        End Set
    End Property
    Public Property RemitenteDominio As String
        Get
            Dim aDireccion() As String = Split(Configuracion.EmailAddress, "@")
            If aDireccion.Length > 1 Then
                Return "@" & aDireccion(1)
            Else
                Return "@"
            End If
        End Get
        Set(ByVal value As String)
            Dim aDireccion() As String = Split(Configuracion.EmailAddress, "@")
            If aDireccion.Length > 1 Then
                Configuracion.EmailAddress = aDireccion(0) & "@" & value
            End If

        End Set
    End Property
    ''' <summary>
    ''' Exposes ListaDestinatarios as one ";"-delimited string. Setting it replaces the whole list
    ''' with the pieces split on ";".
    ''' </summary>
    Public Property Destinatarios As String
        Get
            Return Matrices.ListaDelimitada(ListaDestinatarios, ";")
        End Get
        Set(ByVal value As String)
            ListaDestinatarios = Matrices.Lista(value, ";")
        End Set
    End Property
    Public Property CC As String
        Get
            Return Matrices.ListaDelimitada(ListaCC, ";")
        End Get
        Set(ByVal value As String)
            ListaCC = Matrices.Lista(value, ";")
        End Set
    End Property

    Public Property Asunto As String
    Public Property Mensaje As String

    Public Configuracion As xeEngUserMailConfig
    Public ListaDestinatarios As New List(Of String)
    Public ListaCC As New List(Of String)
    ''' <summary>
    ''' Holds file paths; each one is opened as an attachment when MensajeCorreo builds the message.
    ''' </summary>
    Public ListaAdjuntos As New List(Of String)

    Sub New(ByVal umcConfiguracion As xeEngUserMailConfig)
        Try
            Configuracion = umcConfiguracion
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtCorreo.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Requires Configuracion. The message and client are both created and disposed in one Using,
    ''' so attachment files are released after Send.
    ''' </summary>
    Sub Enviar()
        Try
            If IsNothing(Configuracion) Then
                Throw New System.Exception("No se establecio la configuracion de envio.")
            End If

            Using mailMensaje As Net.Mail.MailMessage = MensajeCorreo(), smtClient As Net.Mail.SmtpClient = ClienteSMTP()
                smtClient.Send(mailMensaje)
            End Using
        Catch ex As Exception
            ProcesarExcepcion(ex, "rtCorreo.Enviar", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the message from the current lists and properties on each call. An invalid address
    ''' in either list throws inside Add and ends in the catch.
    ''' </summary>
    Function MensajeCorreo() As Net.Mail.MailMessage
        Try
            Dim mailMensaje As New Net.Mail.MailMessage
            With mailMensaje
                For Each sDestino As String In ListaDestinatarios
                    .To.Add(sDestino)
                Next
                For Each sCC As String In ListaCC
                    .CC.Add(sCC)
                Next
                For Each sAdjunto As String In ListaAdjuntos
                    .Attachments.Add(New Net.Mail.Attachment(sAdjunto))
                Next
                ' The sender display name is encoded with the system default encoding, while the
                ' subject and body use UTF-8.
                .From = New Net.Mail.MailAddress(Remitente, Configuracion.UserFullName, System.Text.Encoding.Default)
                .SubjectEncoding = System.Text.Encoding.UTF8
                .Subject = Asunto
                .Body = Mensaje
                .BodyEncoding = System.Text.Encoding.UTF8
                .IsBodyHtml = False
                .Priority = Net.Mail.MailPriority.High
            End With
            Return mailMensaje
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtCorreo.MensajeCorreo", False, Nothing, False)
        End Try
    End Function

    ''' <summary>
    ''' SSL is always enabled and the timeout is 15000 ms, i.e. 15 seconds. Port, host and
    ''' credentials are read from Configuracion on each call.
    ''' </summary>
    Function ClienteSMTP() As Net.Mail.SmtpClient
        Try
            Dim smtClient As New Net.Mail.SmtpClient

            With smtClient
                .Credentials = New System.Net.NetworkCredential(Configuracion.UserName, Configuracion.Password)
                .Port = Configuracion.SMTPPort
                .Host = Configuracion.SMTPServer
                .EnableSsl = True
                .Timeout = 15000
            End With

            Return smtClient
        Catch ex As Exception
            Return ProcesarExcepcion(ex, "rtCorreo.ClienteSMTP", False, Nothing, False)
        End Try
    End Function

End Class

''' <summary>
''' Plain holder of four values with no behaviour of its own.
''' </summary>
Public Class rtCredenciales
    Public Property Usuario As String
    Public Property Contrasena As String
    Public Property Guardar As Boolean
    Public Property Mostrar As Boolean

End Class
