' Stand-in for the MAPI mail class that the core calls (Simple MAPI through the Windows mail
' client, not here). SendMailPopup hands the message to the user's mail client to edit and send;
' here the message is written as an .eml file into the MAPI folder under the temporary folder,
' where a mail client can open it.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net.Mail

Public Class MAPI

    Private ReadOnly oMessage As New MailMessage()
    Private sLastError As String = ""

    Public Sub AddRecipientTo(ByVal email As String)
        oMessage.To.Add(email)
    End Sub

    Public Sub AddRecipientCC(ByVal email As String)
        oMessage.CC.Add(email)
    End Sub

    Public Sub AddRecipientBCC(ByVal email As String)
        oMessage.Bcc.Add(email)
    End Sub

    Public Sub AddAttachment(ByVal strAttachmentFileName As String)
        oMessage.Attachments.Add(New Attachment(strAttachmentFileName))
    End Sub

    ' 0 when the message was handed on; else MAPI's general failure (2), with GetLastError.
    Public Function SendMailPopup(ByVal strSubject As String, ByVal strBody As String) As Integer
        Try
            Dim sFolder As String = Path.Combine(Path.GetTempPath(), "MAPI")
            Directory.CreateDirectory(sFolder)
            oMessage.From = New MailAddress(Environment.UserName & "@" & Environment.MachineName)
            oMessage.Subject = strSubject
            oMessage.Body = strBody
            Using oClient As New SmtpClient()
                oClient.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                oClient.PickupDirectoryLocation = sFolder
                oClient.Send(oMessage)
            End Using
            sLastError = ""
            Return 0
        Catch ex As Exception
            sLastError = ex.Message
            Return 2
        Finally
            oMessage.Dispose()
        End Try
    End Function

    Public Function GetLastError() As String
        Return sLastError
    End Function

End Class
