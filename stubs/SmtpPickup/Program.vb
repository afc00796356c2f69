' Stand-in for the SMTP server that the site's mails (feedback, notifications) go to: it takes each
' message on 127.0.0.1 and writes it as a .eml file into the pickup folder, the way a mail pickup
' directory would hold it. Mono's mail client does not honour a pickup folder in web.config, so the
' site sends over SMTP to this. Usage: SmtpPickup.exe <port> <folder>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program

    Sub Main(args As String())
        Dim folder As String = args(1)
        Directory.CreateDirectory(folder)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(client, folder)) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient, folder As String)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim writer As New StreamWriter(stream, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim envelope As New StringBuilder
            writer.WriteLine("220 localhost SMTP pickup")
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                Select Case verb
                    Case "EHLO", "HELO"
                        writer.WriteLine("250 localhost")
                    Case "MAIL"
                        envelope.Clear()
                        envelope.AppendLine("X-Sender: " & line.Substring(line.IndexOf(":"c) + 1).Trim())
                        writer.WriteLine("250 OK")
                    Case "RCPT"
                        envelope.AppendLine("X-Receiver: " & line.Substring(line.IndexOf(":"c) + 1).Trim())
                        writer.WriteLine("250 OK")
                    Case "DATA"
                        writer.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                        Dim message As New StringBuilder(envelope.ToString())
                        Do
                            Dim dataLine As String = reader.ReadLine()
                            If dataLine Is Nothing OrElse dataLine = "." Then Exit Do
                            ' A leading dot is doubled by the sender (dot-stuffing).
                            message.AppendLine(If(dataLine.StartsWith(".."), dataLine.Substring(1), dataLine))
                        Loop
                        File.WriteAllText(Path.Combine(folder, Guid.NewGuid().ToString() & ".eml"), message.ToString())
                        writer.WriteLine("250 OK")
                    Case "QUIT"
                        writer.WriteLine("221 Bye")
                        Exit Do
                    Case Else
                        writer.WriteLine("250 OK")
                End Select
            Loop
        End Using
    End Sub

End Module
