Imports System.IO
Imports Xunit

Public Class EMailTests

    ''' <summary>
    ''' Parses the raw DATA text that SmtpTestServer captured back into a message, so that its
    ''' headers and parts can be checked.
    ''' </summary>
    Private Shared Function Load(Text As String) As MimeKit.MimeMessage
        Return MimeKit.MimeMessage.Load(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(Text)))
    End Function

    <Fact>
    Public Sub SendsThroughServer()
        Dim Folder As String = ProcessesTests.NewFolder()
        Dim Allegato As String = Path.Combine(Folder, "nota.txt")
        File.WriteAllText(Allegato, "allegato")
        Dim Logo As String = Path.Combine(Folder, "logo.png")
        ' These few bytes are enough, because only the file name and Content-Id of the embedded
        ' part are checked.
        File.WriteAllBytes(Logo, {137, 80, 78, 71})

        Using Server As New SmtpTestServer
            ' The test server accepts any AUTH command, so any user name and password pass.
            Dim Mail As New EMail(New EMail.SMTPSrvParams With {.Address = "127.0.0.1", .Port = Server.Port, .UserName = "utente", .UserPwd = "segreta"})
            Assert.True(Mail.Send("da@example.it", {"a@example.it", "b@example.it"}, "Oggetto", "Testo ", {Allegato}, True, Logo, {"cc@example.it"}))
            Assert.True(Mail.Send("da@example.it", "a@example.it;b@example.it", "Secondo", "Ciao", ToCC:="cc@example.it"))
            ' A recipient list ending in ';' makes Send return False. The count of 2 below shows
            ' that this third message never reached the server.
            Assert.False(Mail.Send("da@example.it", "a@example.it;", "Terzo", "Ciao"))
            Assert.Equal(2, Server.Received.Count)

            Dim Messaggi As MimeKit.MimeMessage() = Server.Received.Select(AddressOf Load).ToArray
            For Each Messaggio In Messaggi
                Assert.Equal("da@example.it", Messaggio.From.Mailboxes.Single.Address)
                ' The array form and the semicolon-separated string both give the same two To
                ' addresses, in the same order.
                Assert.Equal({"a@example.it", "b@example.it"}, Messaggio.To.Mailboxes.Select(Function(M) M.Address))
                Assert.Equal("cc@example.it", Messaggio.Cc.Mailboxes.Single.Address)
            Next
            Assert.Equal({"Oggetto", "Secondo"}, Messaggi.Select(Function(M) M.Subject))
            Assert.Equal("Ciao", Messaggi(1).TextBody.TrimEnd)
            Assert.Null(Messaggi(1).HtmlBody)

            Dim Primo As MimeKit.MimeMessage = Messaggi(0)
            Assert.Equal("Testo ", Primo.TextBody)
            Dim Immagine = Primo.BodyParts.OfType(Of MimeKit.MimePart).Single(Function(P) P.FileName = "logo.png")
            ' With a logo, the HTML body begins with the image, referenced by its Content-Id. The
            ' trailing space of the text is dropped in the HTML but kept in the plain body.
            Assert.Equal("<br><img src=cid:" & Immagine.ContentId & "><br>" & vbLf & "Testo", Primo.HtmlBody)
            Dim Parte = Primo.Attachments.OfType(Of MimeKit.MimePart).Single
            Assert.Equal("nota.txt", Parte.FileName)
            Using Contenuto As New StreamReader(Parte.Content.Open())
                Assert.Equal("allegato", Contenuto.ReadToEnd)
            End Using
        End Using

        ' The port of a server already stopped: nothing listens there.
        Dim Porta As Integer
        Using Fermo As New SmtpTestServer
            Porta = Fermo.Port
        End Using
        ' A refused connection is reported as False rather than thrown.
        Assert.False(New EMail(New EMail.SMTPSrvParams With {.Address = "127.0.0.1", .Port = Porta}).Send("da@example.it", "a@example.it", "X", "Y"))
    End Sub

End Class
