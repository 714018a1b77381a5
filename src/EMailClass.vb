' Sends mail through MailKit. An EMail instance holds SMTP server settings given at construction.
' Each Send call builds a MimeKit message from the addresses, subject, text, an optional inline
' logo and attachments, then opens a new SMTP connection, authenticates, sends and disconnects.
' The string overload splits semicolon-separated addresses and forwards to the array overload,
' which logs any failure and returns False instead of throwing. A separate module checks address
' syntax with a regular expression.
Imports MimeKit
Imports MailKit
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Imports System.IO

Public Class EMail

    ''' <summary>
    ''' Groups the three parts of a phone number, which the constructor sets in one step.
    ''' </summary>
    Public Structure MobileNumber

        Dim InternationalPrefix As String
        Dim GSMPrefix As String
        Dim Number As String

        Public Sub New(InternationalPrefix As String, GSMPrefix As String, Number As String)
            Me.InternationalPrefix = InternationalPrefix
            Me.GSMPrefix = GSMPrefix
            Me.Number = Number
        End Sub

    End Structure

    ''' <summary>
    ''' Connection settings that Send reads on every call: Address and Port go to Connect, and
    ''' UserName and UserPwd go to Authenticate, so all four must be filled before sending.
    ''' </summary>
    Public Class SMTPSrvParams

        Public Property Address As String
        Public Property Port As Integer
        Public Property UserName As String
        Public Property UserPwd As String

        Public Sub New()

        End Sub

    End Class

    ''' <summary>
    ''' Set by the constructor and shared by every Send call on this instance.
    ''' </summary>
    Private ReadOnly _SMTPSrvParams As SMTPSrvParams

    ''' <summary>
    ''' Certificate callback for the SMTP connection: the server certificate is accepted only when
    ''' .NET reports no policy errors, so a name mismatch, an untrusted chain or an expired
    ''' certificate makes Connect fail and Send return False.
    ''' </summary>
    Private Function ValidateServerCertificate(sender As Object, certification As X509Certificate, chain As X509Chain, sslPolicyErrors As SslPolicyErrors) As Boolean
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Returns True once the server has accepted the message and False after any exception, which
    ''' is logged rather than rethrown; address parsing, attachment reading, connecting,
    ''' authenticating and sending all sit inside the one Try.
    ''' </summary>
    Public Function Send(From As String, [To]() As String, Subject As String, MessageText As String, _
                         Optional Allegati() As String = Nothing, _
                         Optional ByVal IsBodyHtml As Boolean = False, _
                         Optional ByVal LogoImagePath As String = Nothing, _
                         Optional ByVal ToCC() As String = Nothing) As Boolean
        Dim Ritorno As Boolean = True

        Try

            'Costruisce il messaggio
            Dim Message As New MimeMessage

            'Imposta parametri
            Message.From.Add(MimeKit.MailboxAddress.Parse(From))
            ' Each recipient goes through MailboxAddress.Parse, so one malformed address aborts
            ' the whole send before any connection is made.
            For Each mTo In [To]
                Message.To.Add(MimeKit.MailboxAddress.Parse(mTo))
            Next

            If Not ToCC Is Nothing AndAlso ToCC.Length > 0 Then
                For Each mToCC In ToCC
                    Message.Cc.Add(MimeKit.MailboxAddress.Parse(mToCC))
                Next
            End If

            Message.Subject = Subject
            ' The plain-text body is always set; with IsBodyHtml an HTML body is added as well, so
            ' the message then carries both forms.
            Dim BodyBuilder As New BodyBuilder With {.TextBody = MessageText}

            'Compone l'HTML del corpo
            If IsBodyHtml Then
                ' The logo is embedded only when the path names an existing file; otherwise the
                ' HTML body is just the trimmed text, and a missing logo raises no error.
                If Not String.IsNullOrEmpty(LogoImagePath) AndAlso System.IO.File.Exists(LogoImagePath) Then
                    Dim imageFile As MimeKit.MimeEntity = BodyBuilder.LinkedResources.Add(LogoImagePath)
                    ' A fresh unique Content-Id ties the linked image to the cid: reference in the
                    ' img tag written next.
                    imageFile.ContentId = MimeKit.Utils.MimeUtils.GenerateMessageId()
                    BodyBuilder.HtmlBody = String.Format("<br><img src=cid:{0}><br>{1}{2}", imageFile.ContentId, vbCrLf, MessageText.Trim)
                Else
                    BodyBuilder.HtmlBody = MessageText.Trim
                End If
            End If

            'Allega eventuali allegati
            If Not Allegati Is Nothing AndAlso Allegati.Length > 0 Then

                'Allega eventuali allegati
                For Each FileAllegato In Allegati
                    If Not FileAllegato.Trim.Equals(String.Empty) Then
                        ' Integer division by 1024 gives whole KiB, so a file is attached only
                        ' below 2048 KiB: 2,097,151 bytes gives 2047 and is attached, while
                        ' 2,097,152 gives 2048 and is skipped without notice. A path to a file
                        ' that does not exist makes Length throw, so the send fails.
                        If FileIO.FileSystem.GetFileInfo(FileAllegato).Length \ 1024 < 2048 Then BodyBuilder.Attachments.Add(FileAllegato)
                    End If
                Next

            End If

            'Aggiorna corpo mail con eventuali allegati
            Message.Body = BodyBuilder.ToMessageBody()

            'Apre la connessione e invia il messaggio
            Using ClientService As New MailKit.Net.Smtp.SmtpClient()
                ' A new client is created per call, and the callback must be set before Connect,
                ' which performs the TLS handshake.
                ClientService.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
                ' Auto lets MailKit choose between SSL and STARTTLS from the port and the server's
                ' capabilities.
                ClientService.Connect(_SMTPSrvParams.Address, _SMTPSrvParams.Port, MailKit.Security.SecureSocketOptions.Auto)
                ' Authenticate is called unconditionally, so UserName and UserPwd must hold valid
                ' credentials.
                ClientService.Authenticate(_SMTPSrvParams.UserName, _SMTPSrvParams.UserPwd)

                'Invia il messaggio
                ClientService.Send(Message)
                ' Disconnect(True) sends QUIT before the Using block disposes the client.
                ClientService.Disconnect(True)
            End Using

            ' Reached only after a successful send; recipients are joined with commas.
            Log.WriteLog(Log.LevelType.Info, Log.LoggerType.Program, String.Format("Inviata EMail Oggetto: {0} Da: {1} A: {2}", Subject, From, String.Join(",", [To])))

        Catch Ex As Exception
            ' The full exception goes to the error logger and only its message to the program
            ' logger, after which the result becomes False.
            Log.WriteLog(Log.LevelType.Errore, Log.LoggerType.Errors, Nothing, Ex)
            Log.WriteLog(Log.LevelType.Errore, Log.LoggerType.Program, Ex.Message)
            Ritorno = False
        End Try

        Return Ritorno
    End Function

    Public Function Send(From As String, [To] As String, Subject As String, Message As String, _
                         Optional Allegati() As String = Nothing, _
                         Optional ByVal IsBodyHtml As Boolean = False, _
                         Optional ByVal LogoImagePath As String = Nothing, _
                         Optional ByVal ToCC As String = Nothing) As Boolean

        Return Send(From, [To].Split(";"c),
                    Subject,
                    Message,
                    Allegati,
                    IsBodyHtml,
                    LogoImagePath,
                    If(String.IsNullOrEmpty(ToCC), Nothing, ToCC.Split(";"c)))
    End Function

    ''' <summary>
    ''' The settings object is kept by reference, so later changes to it affect later sends.
    ''' </summary>
    Public Sub New(SMTPSrvParams As SMTPSrvParams)
        _SMTPSrvParams = SMTPSrvParams
    End Sub

End Class

Public Module eEMail

    ''' <summary>
    ''' Controlla se e una EMail valida
    ''' </summary>
    Public Function EMailAddressISOK(IndirizzoMail As String) As Boolean
        Dim Mail_pattern As New System.Text.RegularExpressions.Regex("^[a-zA-Z]([\w\.-]*[a-zA-Z0-9])?@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*$")
        Return Mail_pattern.IsMatch(IndirizzoMail)
    End Function

End Module
