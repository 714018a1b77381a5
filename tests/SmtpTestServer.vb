Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' A small SMTP server for the mail test, on 127.0.0.1 and a free port: it takes any login and
''' keeps the text of each message it receives. (netDumbster drops multipart messages under Mono:
''' its conversion to System.Net.Mail reads a Content-Id that Mono leaves null.)
''' </summary>
Public Class SmtpTestServer
    Implements IDisposable

    Private ReadOnly _Listener As New TcpListener(IPAddress.Loopback, 0)

    Public ReadOnly Received As New Concurrent.ConcurrentQueue(Of String)

    Public ReadOnly Property Port As Integer

    Public Sub New()
        _Listener.Start()
        Port = CType(_Listener.LocalEndpoint, IPEndPoint).Port
        Task.Run(AddressOf Serve)
    End Sub

    Private Sub Serve()
        Try
            Do
                Using Client As TcpClient = _Listener.AcceptTcpClient(), Reader As New StreamReader(Client.GetStream()),
                      Writer As New StreamWriter(Client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                    Writer.WriteLine("220 localhost")
                    Dim Line As String = Reader.ReadLine()
                    Do Until Line Is Nothing OrElse Line.ToUpperInvariant = "QUIT"
                        Select Case Line.Split(" "c)(0).ToUpperInvariant
                            Case "EHLO" : Writer.WriteLine("250-localhost" & vbCrLf & "250 AUTH PLAIN")
                            Case "AUTH" : Writer.WriteLine("235 Authentication successful")
                            Case "DATA"
                                Writer.WriteLine("354 End data with <CRLF>.<CRLF>")
                                Dim Data As New Text.StringBuilder
                                Line = Reader.ReadLine()
                                Do Until Line = "."
                                    Data.Append(If(Line.StartsWith("."), Line.Substring(1), Line)).Append(vbCrLf)
                                    Line = Reader.ReadLine()
                                Loop
                                Received.Enqueue(Data.ToString)
                                Writer.WriteLine("250 OK")
                            Case Else : Writer.WriteLine("250 OK")
                        End Select
                        Line = Reader.ReadLine()
                    Loop
                    Writer.WriteLine("221 Bye")
                End Using
            Loop
        Catch Ex As Exception When TypeOf Ex Is SocketException OrElse TypeOf Ex Is ObjectDisposedException
            ' The listener was stopped.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Listener.Stop()
    End Sub

End Class
