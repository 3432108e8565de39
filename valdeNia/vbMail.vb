' Builds an outgoing mail message and sends it through one of two paths. Callers first set sender,
' subject, body and server properties, and add To, CC and BCC recipients and attachment paths.
' Each recipient list is kept as two parallel arrays, one for addresses and one for display names.
' Send then delivers through System.Net.Mail when EMail_SMTP is true, or through the MAPI class
' otherwise, and records the outcome in Success. Recipients and attachments build up across calls
' and are never cleared, so a second Send on the same instance goes to everyone added so far.
Option Compare Text
Public Class vbMail
    Private s_eMailSender As String = ""
    Private s_eMailSenderDisplayName As String = ""
    ''' <summary>
    ''' Parallel to aMailReceiver. Index i of this array holds the display name for address i, and
    ''' both arrays always grow together.
    ''' </summary>
    Private aMailDisplayName() As String = Nothing
    Private aMailReceiver() As String
    Private aMailCC() As String = Nothing
    Private aMailCCDisplayName() As String = Nothing
    Private aMailBcc() As String = Nothing
    Private aMailBccDisplayName() As String = Nothing
    Private s_eMailReplyTo As String = ""
    Private s_eMailSMTPHost As String = ""
    ''' <summary>
    ''' A value of zero or less means the SMTP client keeps its default port, because Send only
    ''' assigns the port when this value is positive.
    ''' </summary>
    Private s_EmailSMTPPort As Integer
    Private s_Subject As String
    Private s_Body As String
    Private aAttachments() As String
    Private b_Email_SMTP As Boolean
    Private s_UserName As String
    Private s_PassWord As String
    Private bSuccess As Boolean
    ''' <summary>
    ''' Only the MAPI error path reads this flag. The SMTP error path shows its message box whatever
    ''' this flag is set to.
    ''' </summary>
    Private bBBIsInSilentMode As Boolean
    Private Const mapOrigList As Integer = 0
    Private Const mapToList As Integer = 1
    Private Const mapCcList As Integer = 2
    Private Const mapBccList As Integer = 3
    ''' <summary>
    ''' bSuccess starts True, so Success reads True before any Send has run.
    ''' </summary>
    Public Sub New()
        s_eMailSMTPHost = ""
        b_Email_SMTP = False
        aMailReceiver = Nothing
        s_Subject = ""
        aAttachments = Nothing
        s_UserName = ""
        s_PassWord = ""
        bSuccess = True
    End Sub

    Public Property EMail_SMTP() As Boolean
        Get
            Return b_Email_SMTP
        End Get
        Set(ByVal Value As Boolean)
            b_Email_SMTP = Value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return s_Subject
        End Get
        Set(ByVal value As String)
            s_Subject = value
        End Set
    End Property
    Public Property Body() As String
        Get
            Return s_Body
        End Get
        Set(ByVal value As String)
            s_Body = value
        End Set
    End Property

    Public Property eMailSender() As String
        Get
            Return s_eMailSender
        End Get
        Set(ByVal Value As String)
            s_eMailSender = Value
        End Set
    End Property
    Public Property eMailSenderDisplayName() As String
        Get
            Return s_eMailSenderDisplayName
        End Get
        Set(ByVal value As String)
            s_eMailSenderDisplayName = value
        End Set
    End Property
    Public Property eMailReplyTo() As String
        Get
            Return s_eMailReplyTo
        End Get
        Set(ByVal Value As String)
            s_eMailReplyTo = Value
        End Set
    End Property

    Public Property eMailSMTPHost() As String
        Get
            Return s_eMailSMTPHost
        End Get
        Set(ByVal Value As String)
            s_eMailSMTPHost = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is typed String but stores an Integer, so Visual Basic converts in both
    ''' directions. Setting "587" stores 587 and reading it back gives "587". A non-numeric string
    ''' throws an exception on assignment.
    ''' </summary>
    Public Property eMailSMTPPort() As String
        Get
            Return s_EmailSMTPPort
        End Get
        Set(ByVal Value As String)
            s_EmailSMTPPort = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            Return s_UserName
        End Get
        Set(ByVal Value As String)
            s_UserName = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return s_PassWord
        End Get
        Set(ByVal Value As String)
            s_PassWord = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only: the flag is read only inside Send, on the MAPI error path.
    ''' </summary>
    Public WriteOnly Property BBIsInSilentMode() As Boolean
        Set(ByVal value As Boolean)
            bBBIsInSilentMode = value
        End Set
    End Property
    Public ReadOnly Property Success() As Boolean
        Get
            Return bSuccess
        End Get
    End Property
    ''' <summary>
    ''' An empty address is ignored, and because Visual Basic compares Nothing equal to "", a
    ''' Nothing address is ignored too. A missing display name falls back to the address itself. The
    ''' first call creates one-element arrays, and each later call grows both arrays by one so their
    ''' indexes stay aligned. For example, after two calls both arrays have an upper bound of 1.
    ''' Duplicate addresses are not checked for.
    ''' </summary>
    Public Sub AddReceivers(ByVal sEmail As String, Optional ByVal sDisplayName As String = "")
        If sEmail <> "" Then
            If sDisplayName = "" Then
                sDisplayName = sEmail
            End If
            If vb_Utils.Array_IsEmpty(aMailReceiver) Then
                ReDim aMailReceiver(0)
                ReDim aMailDisplayName(0)
                aMailReceiver(0) = sEmail
                aMailDisplayName(0) = sDisplayName
            Else
                ReDim Preserve aMailReceiver(UBound(aMailReceiver) + 1)
                ReDim Preserve aMailDisplayName(UBound(aMailDisplayName) + 1)
                aMailReceiver(UBound(aMailReceiver)) = sEmail
                aMailDisplayName(UBound(aMailDisplayName)) = sDisplayName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as AddReceivers, applied to the CC address and display-name arrays.
    ''' </summary>
    Public Sub AddCCReceivers(ByVal sEmail As String, Optional ByVal sDisplayName As String = "")
        If sEmail <> "" Then
            If sDisplayName = "" Then
                sDisplayName = sEmail
            End If
            If vb_Utils.Array_IsEmpty(aMailCC) Then
                ReDim aMailCC(0)
                ReDim aMailCCDisplayName(0)
                aMailCC(0) = sEmail
                aMailCCDisplayName(0) = sDisplayName
            Else
                ReDim Preserve aMailCC(UBound(aMailCC) + 1)
                ReDim Preserve aMailCCDisplayName(UBound(aMailCCDisplayName) + 1)
                aMailCC(UBound(aMailCC)) = sEmail
                aMailCCDisplayName(UBound(aMailCCDisplayName)) = sDisplayName
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as AddReceivers, applied to the BCC address and display-name arrays.
    ''' </summary>
    Public Sub AddBCCReceivers(ByVal sEmail As String, Optional ByVal sDisplayName As String = "")
        If sEmail <> "" Then
            If sDisplayName = "" Then
                sDisplayName = sEmail
            End If
            If vb_Utils.Array_IsEmpty(aMailBcc) Then
                ReDim aMailBcc(0)
                ReDim aMailBccDisplayName(0)
                aMailBcc(0) = sEmail
                aMailBccDisplayName(0) = sDisplayName
            Else
                ReDim Preserve aMailBcc(UBound(aMailBcc) + 1)
                ReDim Preserve aMailBccDisplayName(UBound(aMailBccDisplayName) + 1)
                aMailBcc(UBound(aMailBcc)) = sEmail
                aMailBccDisplayName(UBound(aMailBccDisplayName)) = sDisplayName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the path is stored here. Send checks whether the file exists and skips it if it does
    ''' not.
    ''' </summary>
    Public Sub AddAttachment(ByVal sFilename As String)
        If sFilename <> "" Then
            If vb_Utils.Array_IsEmpty(aAttachments) Then
                ReDim aAttachments(0)
                aAttachments(0) = sFilename
            Else
                ReDim Preserve aAttachments(UBound(aAttachments) + 1)
                aAttachments(UBound(aAttachments)) = sFilename
            End If
        End If
    End Sub

    Public Sub Send()
        Dim i As Integer

        ' Reset at the start so a failure from an earlier Send does not carry over.
        bSuccess = True

        If b_Email_SMTP Then
            Dim oMessage As System.Net.Mail.MailMessage
            Dim client As System.Net.Mail.SmtpClient
            Dim Attachments As System.Net.Mail.AttachmentCollection
            Dim Attachment As System.Net.Mail.Attachment
            oMessage = New System.Net.Mail.MailMessage()
            client = New System.Net.Mail.SmtpClient

            Try

                ' The From address is set only when a sender was given.
                If s_eMailSender <> "" Then ' 05.05.2015
                    oMessage.From = New System.Net.Mail.MailAddress(s_eMailSender, s_eMailSenderDisplayName)
                End If
                If Not vb_Utils.Array_IsEmpty(aMailReceiver) Then
                    For i = 0 To UBound(aMailReceiver)
                        ' The display name comes from the same index in the parallel array. A
                        ' malformed address throws here, and the Catch below turns that into a
                        ' failed send.
                        oMessage.To.Add(New System.Net.Mail.MailAddress(aMailReceiver(i), aMailDisplayName(i)))
                    Next i
                End If
                If Not vb_Utils.Array_IsEmpty(aMailCC) Then
                    For i = 0 To UBound(aMailCC)
                        oMessage.CC.Add(New System.Net.Mail.MailAddress(aMailCC(i), aMailCCDisplayName(i)))
                    Next i
                End If
                If Not vb_Utils.Array_IsEmpty(aMailBcc) Then
                    For i = 0 To UBound(aMailBcc)
                        oMessage.Bcc.Add(New System.Net.Mail.MailAddress(aMailBcc(i), aMailBccDisplayName(i)))
                    Next i
                End If
                oMessage.Subject = s_Subject


                oMessage.Body = s_Body
                If s_eMailSMTPHost <> "" Then ' 18.07.2014
                    client.Host = s_eMailSMTPHost
                End If
                ' Skipped for zero, so the client's default port stays in effect when no port was
                ' set.
                If s_EmailSMTPPort > 0 Then
                    client.Port = s_EmailSMTPPort
                End If
                client.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
                ' Credentials are always assigned, even when the user name and password are empty
                ' strings.
                client.Credentials = New System.Net.NetworkCredential(s_UserName, s_PassWord)
                If Not vb_Utils.Array_IsEmpty(aAttachments) Then
                    For i = 0 To UBound(aAttachments)
                        ' Dir returns an empty string when the file is not found. A missing
                        ' attachment is therefore left out without any error, and the mail is
                        ' still sent.
                        If Len(Dir(aAttachments(i))) > 0 Then
                            Attachments = oMessage.Attachments
                            Attachment = New System.Net.Mail.Attachment(aAttachments(i))
                            Attachments.Add(Attachment)
                        End If
                    Next i

                End If
                client.Send(oMessage)
                ' Attachment stays Nothing when none of the listed files existed, so cleanup runs
                ' only if at least one attachment was actually added.
                If Not vb_Utils.Array_IsEmpty(aAttachments) AndAlso Attachment IsNot Nothing Then
                    Attachment.Dispose()
                    Attachment = Nothing
                    Attachments.Clear()
                    Attachments.Dispose()
                    Attachments = Nothing
                End If
                oMessage = Nothing
                client = Nothing
            Catch ex As System.Exception
                bSuccess = False
                MessageBox.Show(ex.Message)
                oMessage = Nothing
                client = Nothing
            End Try
        Else

            ' Use MAPI for standard sending:
            Dim lErrorNo As Integer
            ' The MAPI path passes only the bare addresses, subject, body and attachments. Display
            ' names, sender, reply-to, host, port and credentials are not used here.
            Dim oMAPI As MAPI
            oMAPI = New MAPI

            Try
                If Not vb_Utils.Array_IsEmpty(aMailReceiver) Then
                    For i = 0 To UBound(aMailReceiver)
                        oMAPI.AddRecipientTo(aMailReceiver(i))
                    Next i
                End If
                If Not vb_Utils.Array_IsEmpty(aMailCC) Then
                    For i = 0 To UBound(aMailCC)
                        oMAPI.AddRecipientCC(aMailCC(i))
                    Next i
                End If
                If Not vb_Utils.Array_IsEmpty(aMailBcc) Then
                    For i = 0 To UBound(aMailBcc)
                        oMAPI.AddRecipientBCC(aMailBcc(i))
                    Next i
                End If

                If Not vb_Utils.Array_IsEmpty(aAttachments) Then
                    For i = 0 To UBound(aAttachments)
                        ' As on the SMTP path, files that Dir cannot find are skipped without any
                        ' error.
                        If Len(Dir(aAttachments(i))) > 0 Then
                            oMAPI.AddAttachment(aAttachments(i))
                        End If
                    Next i
                End If

                ' The MAPI class returns an error number here.
                lErrorNo = oMAPI.SendMailPopup(s_Subject, s_Body)
                ' The Integer is tested as a Boolean, so any nonzero value counts as a failure.
                ' For example, 0 keeps Success True and 2 sets it False.
                If lErrorNo Then
                    bSuccess = False
                End If
                oMAPI = Nothing
            Catch ex As System.Exception
                bSuccess = False
                ' Silent mode suppresses the box. Otherwise the box shows the MAPI object's last
                ' error followed by the exception text.
                If Not bBBIsInSilentMode Then
                    MessageBox.Show(oMAPI.GetLastError & vbCrLf & ex.Message)
                End If
                oMAPI = Nothing
            End Try
        End If

    End Sub

End Class
