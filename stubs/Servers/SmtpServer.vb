' Stand-in for a mail server (none is to be had here): an SMTP server on this machine
' (System.Net.Sockets.TcpListener) at the host and port of the mail settings
' (system.net/mailSettings/smtp/network), that takes what a client sends (HELO/EHLO, MAIL, RCPT,
' DATA, RSET, NOOP, QUIT) and keeps each message it receives. The served netDumbster drops the
' connection here on a message with an attachment (under Mono), which the core's mails carry.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Namespace Servers

    Public Class SmtpServer

        ''' <summary>One message as received: the envelope and the text between DATA and the closing dot.</summary>
        Public Class Message
            Public From As String
            Public Recipients As New List(Of String)
            Public Data As String
        End Class

        Private oListener As TcpListener
        Private aMessages As New List(Of Message)

        Public Sub Start()
            Dim oSection As Net.Configuration.SmtpSection = CType(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), Net.Configuration.SmtpSection)
            oListener = New TcpListener(IPAddress.Parse(oSection.Network.Host), oSection.Network.Port)
            oListener.Start()
            Dim oThread As New Thread(AddressOf Listen)
            oThread.IsBackground = True
            oThread.Start()
        End Sub

        Public Sub [Stop]()
            oListener.Stop()
        End Sub

        Public Function Messages() As Message()
            SyncLock aMessages
                Return aMessages.ToArray()
            End SyncLock
        End Function

        Private Sub Listen()
            Try
                Do
                    Dim oClient As TcpClient = oListener.AcceptTcpClient()
                    Dim oThread As New Thread(Sub() Talk(oClient))
                    oThread.IsBackground = True
                    oThread.Start()
                Loop
            Catch ex As SocketException
                ' stopped
            End Try
        End Sub

        Private Sub Talk(ByVal oClient As TcpClient)
            Using oClient
                Dim oStream As NetworkStream = oClient.GetStream()
                Dim oReader As New StreamReader(oStream, Encoding.ASCII)
                Dim oWriter As New StreamWriter(oStream, Encoding.ASCII)
                oWriter.NewLine = vbCrLf
                oWriter.AutoFlush = True
                Dim oMessage As New Message
                oWriter.WriteLine("220 localhost SMTP stand-in")
                Do
                    Dim sLine As String = oReader.ReadLine()
                    If sLine Is Nothing Then Exit Do
                    Dim sVerb As String = sLine.Split(" "c)(0).ToUpperInvariant()
                    Select Case sVerb
                        Case "HELO", "EHLO"
                            oWriter.WriteLine("250 localhost")
                        Case "MAIL"
                            oMessage = New Message
                            oMessage.From = Address(sLine)
                            oWriter.WriteLine("250 OK")
                        Case "RCPT"
                            If oMessage.From Is Nothing Then
                                oWriter.WriteLine("503 MAIL first")
                            Else
                                oMessage.Recipients.Add(Address(sLine))
                                oWriter.WriteLine("250 OK")
                            End If
                        Case "DATA"
                            If oMessage.Recipients.Count = 0 Then
                                oWriter.WriteLine("503 RCPT first")
                            Else
                                oWriter.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                                Dim oData As New StringBuilder
                                Do
                                    sLine = oReader.ReadLine()
                                    If sLine Is Nothing OrElse sLine = "." Then Exit Do
                                    ' A leading dot of a line is doubled by the client.
                                    If sLine.StartsWith(".") Then sLine = sLine.Substring(1)
                                    oData.Append(sLine).Append(vbCrLf)
                                Loop
                                oMessage.Data = oData.ToString()
                                SyncLock aMessages
                                    aMessages.Add(oMessage)
                                End SyncLock
                                oMessage = New Message
                                oWriter.WriteLine("250 OK")
                            End If
                        Case "RSET"
                            oMessage = New Message
                            oWriter.WriteLine("250 OK")
                        Case "NOOP"
                            oWriter.WriteLine("250 OK")
                        Case "QUIT"
                            oWriter.WriteLine("221 Bye")
                            Exit Do
                        Case Else
                            oWriter.WriteLine("502 Command not implemented")
                    End Select
                Loop
            End Using
        End Sub

        ' The address between the angle brackets of "MAIL FROM:<a@b>" or "RCPT TO:<a@b>".
        Private Shared Function Address(ByVal sLine As String) As String
            Dim iStart As Integer = sLine.IndexOf("<"c)
            Dim iEnd As Integer = sLine.IndexOf(">"c)
            If iStart >= 0 And iEnd > iStart Then
                Return sLine.Substring(iStart + 1, iEnd - iStart - 1)
            End If
            Return sLine.Substring(sLine.IndexOf(":"c) + 1).Trim()
        End Function

    End Class

End Namespace
