Imports Xunit

''' <summary>
''' The core's mail (vbMail over SMTP) against the SMTP stand-in of stubs/Servers, at the host and
''' port of the mail settings in tests/app.config, which vbMail's SmtpClient reads.
''' </summary>
Public Class MailTests

    <Fact>
    Public Sub Send_DeliversTheMessageAndItsAttachment_AndLeavesOutAFileThatIsNotThere()
        Dim oServer As New Servers.SmtpServer
        oServer.Start()
        Try
            Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "report" & Guid.NewGuid.ToString("N") & ".pdf")
            IO.File.WriteAllText(sFile, "Report 001, batches")
            ' As the company's e-mail setup sends its test mail: SMTP chosen, no host of its own.
            Dim oMail As New valdeNia.vbMail
            oMail.EMail_SMTP = True
            oMail.eMailSender = "pelnovik@nordlys.no"
            oMail.eMailSenderDisplayName = "PelnoVik"
            oMail.AddReceivers("support@nordlys.no", "Support")
            oMail.AddCCReceivers("clerk@nordlys.no")
            oMail.Subject = "PelnoVik Testmail"
            oMail.Body = "Testmail from PelnoVik with SMTP succesfully sendt!"
            oMail.AddAttachment(sFile)
            oMail.AddAttachment(sFile & ".missing")
            oMail.Send()

            Assert.True(oMail.Success)
            Dim oReceived As Servers.SmtpServer.Message = oServer.Messages().Single()
            Assert.Equal("pelnovik@nordlys.no", oReceived.From)
            Assert.Equal({"support@nordlys.no", "clerk@nordlys.no"}, oReceived.Recipients)
            Assert.Contains("Subject: PelnoVik Testmail", oReceived.Data)
            Assert.Contains("SMTP succesfully sendt", oReceived.Data)
            ' The file that is there travels as its attachment; the one that is not is left out.
            Assert.Contains("filename=" & IO.Path.GetFileName(sFile), oReceived.Data)
            Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("Report 001, batches")), oReceived.Data)
            Assert.DoesNotContain(".missing", oReceived.Data)
        Finally
            oServer.Stop()
        End Try
    End Sub

End Class
