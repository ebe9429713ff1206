' Holds one user's outgoing mail account from engUserMailConfig and sends mail through it with
' System.Net.Mail. Instances loaded with a positive ID register themselves in the shared
' ConfiguracionesEMail list. The two shared lookups, by configuration ID and by user ID, search
' that list before touching the table. The user lookup resolves the configuration ID from the
' table and then delegates to the ID lookup, so both lookups go through the same cache.
' EnviarCorreo builds a message from the account's address and display name and sends it over SMTP
' with the stored host, port and credentials.
Option Explicit On 

Imports System
Imports System.Collections.Generic
Imports System.Net
Imports System.Net.Mail
Imports System.Text

Imports LANMELIN.Base.NucleoBaseDatos
Imports LANMELIN.Base.NucleoLANMELIN


Public Class xeEngUserMailConfig
    Inherits LANMELIN.Base.xeObject

    Private _UserMailConfigID As Long
    Private _UserID As Long
    Private _UserFullName As String
    Private _EmailAddress As String
    Private _SMTPServer As String
    ''' <summary>
    ''' Stored as text and converted to an Integer only when assigned to SmtpClient.Port in
    ''' EnviarCorreo.
    ''' </summary>
    Private _SMTPPort As String
    Private _Autentication As Boolean
    Private _UserName As String
    Private _Password As String
    Private _SMTPProvider As String
    Private _AccountDescription As String

    ''' <summary>
    ''' Filled by the ID constructor for positive IDs and searched by both shared lookups.
    ''' Constructing the same positive ID directly more than once adds more than one entry.
    ''' </summary>
    Public Shared ConfiguracionesEMail As New List(Of xeEngUserMailConfig)

    Public Property UserMailConfigID() As Long
        Get
            UserMailConfigID = _UserMailConfigID
        End Get
        Set(ByVal Value As Long)
            _UserMailConfigID = Value
            EstablecerPropiedad("UserMailConfigID", _UserMailConfigID)
            ' The filter follows the key on each assignment. The column is numeric, so an empty
            ' string is passed as the quote argument.
            FiltroBase = LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("UserMailConfigID", _UserMailConfigID, "", "=")
        End Set
    End Property

    Public Property UserID() As Long
        Get
            UserID = _UserID
        End Get
        Set(ByVal Value As Long)
            _UserID = Value
            EstablecerPropiedad("UserID", _UserID)
        End Set
    End Property

    Public Property UserFullName() As String
        Get
            UserFullName = _UserFullName
        End Get
        Set(ByVal Value As String)
            _UserFullName = Value
            EstablecerPropiedad("UserFullName", _UserFullName)
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            EmailAddress = _EmailAddress
        End Get
        Set(ByVal Value As String)
            _EmailAddress = Value
            EstablecerPropiedad("EmailAddress", _EmailAddress)
        End Set
    End Property

    Public Property SMTPServer() As String
        Get
            SMTPServer = _SMTPServer
        End Get
        Set(ByVal Value As String)
            _SMTPServer = Value
            EstablecerPropiedad("SMTPServer", _SMTPServer)
        End Set
    End Property

    Public Property SMTPPort() As String
        Get
            SMTPPort = _SMTPPort
        End Get
        Set(ByVal Value As String)
            _SMTPPort = Value
            EstablecerPropiedad("SMTPPort", _SMTPPort)
        End Set
    End Property

    Public Property Autentication() As Boolean
        Get
            Autentication = _Autentication
        End Get
        Set(ByVal Value As Boolean)
            _Autentication = Value
            EstablecerPropiedad("Autentication", _Autentication)
        End Set
    End Property

    Public Property UserName() As String
        Get
            UserName = _UserName
        End Get
        Set(ByVal Value As String)
            _UserName = Value
            EstablecerPropiedad("UserName", _UserName)
        End Set
    End Property

    Public Property Password() As String
        Get
            Password = _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
            EstablecerPropiedad("Password", _Password)
        End Set
    End Property

    Public Property SMTPProvider() As String
        Get
            SMTPProvider = _SMTPProvider
        End Get
        Set(ByVal Value As String)
            _SMTPProvider = Value
            EstablecerPropiedad("SMTPProvider", _SMTPProvider)
        End Set
    End Property

    Public Property AccountDescription() As String
        Get
            AccountDescription = _AccountDescription
        End Get
        Set(ByVal Value As String)
            _AccountDescription = Value
            EstablecerPropiedad("AccountDescription", _AccountDescription)
        End Set
    End Property

    Public Sub New()
        ' The parameterless constructor does not register the instance in ConfiguracionesEMail.
        MyBase.New("engUserMailConfig", "UserMailConfigID", 0)
    End Sub

    Public Sub New(ByVal lUserMailConfigID As Long)
        MyBase.New("engUserMailConfig", "UserMailConfigID", lUserMailConfigID)
        Try
            ' Only positive IDs are cached. Zero or negative IDs produce an instance that the
            ' lookups cannot find later.
            If lUserMailConfigID > 0 Then
                ConfiguracionesEMail.Add(Me)
            End If
        Catch ex As Exception
            ' Undoes the registration if anything after the Add fails, so the cache holds no
            ' instance whose construction raised an error.
            ConfiguracionesEMail.Remove(Me)
            ProcesarExcepcion(ex, "xeEngUserConfig.New", False, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Both arrays must be non-null; pass an empty array when there are no attachments. Iterating
    ''' Nothing raises an exception that ends in the Catch, and then no mail is sent.
    ''' </summary>
    Public Sub EnviarCorreo(ByVal aDireccionesCorreo() As String, ByVal sAsunto As String, ByVal sMensaje As String, ByVal aAdjuntos() As String, ByVal bEsSsl As Boolean)
        Try
            Using msg As New MailMessage, smtp As New SmtpClient
                For Each sDireccion As String In aDireccionesCorreo
                    msg.To.Add(sDireccion)
                Next
                ' The display name is encoded with the system default code page, while the subject
                ' and the HTML body below are sent as UTF-8.
                msg.From = New MailAddress(EmailAddress, UserFullName, Encoding.Default)
                msg.SubjectEncoding = Encoding.UTF8
                msg.Subject = sAsunto
                msg.Body = sMensaje
                msg.BodyEncoding = Encoding.UTF8
                msg.IsBodyHtml = True
                msg.Priority = MailPriority.High

                For Each sAdjunto As String In aAdjuntos
                    ' Each attachment is opened from a file path. A missing file raises an
                    ' exception before Send is called.
                    msg.Attachments.Add(New System.Net.Mail.Attachment(sAdjunto))
                Next

                ' Credentials are built from the stored UserName and Password on every call.
                smtp.Credentials = New NetworkCredential(Me.UserName, Me.Password)
                ' The implicit string-to-Integer conversion fails for a non-numeric SMTPPort, and
                ' the exception ends in the Catch.
                smtp.Port = Me.SMTPPort
                smtp.Host = Me.SMTPServer

                smtp.EnableSsl = bEsSsl
                ' The timeout is in milliseconds, so the synchronous Send below gives up after 10
                ' seconds.
                smtp.Timeout = 10000
                ' Leaving the Using block disposes both the message and the client, which releases
                ' the attachment files after sending.
                smtp.Send(msg)
            End Using
        Catch ex As Exception
            ' A failed send is handed to ProcesarExcepcion instead of being rethrown here, so
            ' callers get no return value telling them whether delivery succeeded.
            ProcesarExcepcion(ex, "xeEngUserConfig.EnviarCorreo", False, Nothing, False)
        End Try
    End Sub

    Public Shared Function ConfiguracionMailID(ByVal lUserMailConfigID As Long) As xeEngUserMailConfig
        Try
            ' Only zero is rejected. A negative ID passes this check, is never found in the cache,
            ' and builds an instance that is not registered.
            If lUserMailConfigID = 0 Then
                Throw New Exception("No se puede cargar la configuracion de correo ID 0")
            End If
            For Each xeUserMailConfig As xeEngUserMailConfig In ConfiguracionesEMail
                If xeUserMailConfig.UserMailConfigID = lUserMailConfigID Then
                    Return xeUserMailConfig
                End If
            Next
            ' A positive ID registers itself during construction, so the next call for the same ID
            ' returns this instance from the loop above.
            ConfiguracionMailID = New xeEngUserMailConfig(lUserMailConfigID)
        Catch ex As Exception
            ConfiguracionMailID = ProcesarExcepcion(ex, "xeEngUserConfig.ConfiguracionMailID", False, Nothing, False)
        End Try
    End Function

    Public Shared Function ConfiguracionMailUserID(ByVal lUserID As Long) As xeEngUserMailConfig
        Try
            ' Any user ID below 1 is rejected before the cache or the table is consulted.
            If lUserID < 1 Then
                Throw New Exception("No se puede cargar la configuracion para el usuario solicitado, no existe o no es valido.")
            End If

            ' Returns the first cached configuration for the user, so if a user has several,
            ' whichever was cached first wins.
            For Each xeUserMailConfig As xeEngUserMailConfig In ConfiguracionesEMail
                If xeUserMailConfig.UserID = lUserID Then
                    Return xeUserMailConfig
                End If
            Next

            Dim tbUserMailConfig As TablaBase = TablaBase.s("engUserMailConfig")
            ' Val turns an empty or non-numeric result from Buscar into 0, and that leads to
            ' Nothing below.
            Dim lUserMailConfigID As Long = Val(tbUserMailConfig.Buscar(New String() {LANMELIN.Base.NucleoBaseDatos.GeneradorSQL.InCondicion("UserID", lUserID, "", "=")}, "UserMailConfigID", "OR"))
            If lUserMailConfigID > 0 Then
                ' Delegating to ConfiguracionMailID checks the cache by configuration ID and
                ' registers a newly loaded instance.
                ConfiguracionMailUserID = ConfiguracionMailID(lUserMailConfigID)
            Else
                ConfiguracionMailUserID = Nothing
            End If
        Catch ex As Exception
            ConfiguracionMailUserID = ProcesarExcepcion(ex, "xeEngUserConfig.ConfiguracionMailUserID", False, Nothing, False)
        End Try
    End Function

End Class
