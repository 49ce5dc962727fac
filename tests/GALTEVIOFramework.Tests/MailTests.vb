''' <summary>
''' Sends real messages through the SMTP class to a throwaway listener on the loopback address and
''' checks the protocol lines it received. Each test starts a TcpListener on port 0 so the system
''' picks a free port, and hands that port to the mailer as text. ReceiveOne is started before
''' sending so the accept is already waiting. The test then waits for the listener's log with a
''' timeout and stops the listener in Finally.
''' </summary>
<Collection("web context")>
Public Class MailTests

    ''' <summary>
    ''' A one-message SMTP listener on 127.0.0.1; returns the commands and the message data it got.
    ''' </summary>
    Private Shared Function ReceiveOne(listener As TcpListener) As Task(Of String)
        ' Task.Run keeps the accept and the read loop off the test thread, so SendMail can run
        ' while the listener answers.
        Return Task.Run(Function()
                            Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                                Dim reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
                                Dim log As New Text.StringBuilder()
                                ' The greeting is written first, because an SMTP client waits for
                                ' 220 before it sends EHLO.
                                writer.WriteLine("220 127.0.0.1 ready")
                                Do
                                    Dim line As String = reader.ReadLine()
                                    If line Is Nothing Then Exit Do
                                    log.AppendLine(line)
                                    ' Only the first word selects the reply. MAIL FROM, RCPT TO
                                    ' and other commands fall through to "250 ok", which is enough
                                    ' for the client to carry on.
                                    Select Case line.Split(" "c)(0).ToUpperInvariant()
                                        Case "EHLO", "HELO" : writer.WriteLine("250 127.0.0.1")
                                        Case "DATA"
                                            writer.WriteLine("354 go on")
                                            ' Message lines, headers included, are logged until
                                            ' the lone dot that ends DATA, which is how the
                                            ' Subject line reaches the log.
                                            Do
                                                line = reader.ReadLine()
                                                If line Is Nothing OrElse line = "." Then Exit Do
                                                log.AppendLine(line)
                                            Loop
                                            writer.WriteLine("250 queued")
                                        Case "QUIT"
                                            writer.WriteLine("221 bye")
                                            ' Exit Do leaves the command loop, and the Using block
                                            ' then closes the stream and the client.
                                            Exit Do
                                        Case Else : writer.WriteLine("250 ok")
                                    End Select
                                Loop
                                Return log.ToString()
                            End Using
                        End Function)
    End Function

    <Fact>
    Public Sub SendMail_DeliversToSmtpServer()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim received As Task(Of String) = ReceiveOne(listener)
            Dim mail As New SMTP()
            mail.SMTPServer = "127.0.0.1"
            mail.SMTPPort = CStr(CType(listener.LocalEndpoint, IPEndPoint).Port)
            mail.FromAddress = "system@example.com"
            ' An address without a domain part is rejected, and AddTo returns False.
            Assert.False(mail.AddTo("not-an-address"))
            Assert.True(mail.AddTo("ann@example.com", "Ann"))
            mail.Subject = "Status report"
            mail.SetHTMLBody("<p>All tasks done</p>")
            Assert.True(mail.SendMail(logEmailToDB:=False))
            ' The 20-second wait bounds the test if the client never finishes; the listener task
            ' completes only after QUIT or a closed connection.
            Assert.True(received.Wait(TimeSpan.FromSeconds(20)))
            Dim text As String = received.Result
            Assert.Contains("MAIL FROM:<system@example.com>", text)
            Assert.Contains("RCPT TO:<ann@example.com>", text)
            Assert.Contains("Subject: Status report", text)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SendMail_DeliversToCcAndBcc()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim received As Task(Of String) = ReceiveOne(listener)
            Dim mail As New SMTP()
            mail.SMTPServer = "127.0.0.1"
            mail.SMTPPort = CStr(CType(listener.LocalEndpoint, IPEndPoint).Port)
            mail.FromAddress = "system@example.com"
            mail.AddTo("ann@example.com", "Ann")
            mail.AddCc("bob@example.com", "Bob")
            mail.AddBcc("cy@example.com", "Cy")
            mail.Subject = "Status report"
            mail.SetHTMLBody("<p>All tasks done</p>")
            Assert.True(mail.SendMail(logEmailToDB:=False))
            Assert.True(received.Wait(TimeSpan.FromSeconds(20)))
            ' The Cc and Bcc recipients each get their own RCPT TO command, so both appear in the
            ' log.
            Assert.Contains("RCPT TO:<bob@example.com>", received.Result)
            Assert.Contains("RCPT TO:<cy@example.com>", received.Result)
        Finally
            listener.Stop()
        End Try
    End Sub

End Class
