' The form lets the user edit and send an e-mail about the payment shown on the calling
' frmMATCH_Manual. On load it fills the subject, address and attachment box from the stored manual
' setup, and it fills a checked list with notification addresses from the database. Ticking or
' unticking a list entry adds or removes that address in the semicolon-separated address box. OK
' saves the setup, then builds the message body from labels on the calling form and sends it.
' Callers must supply that form through Passfrm and a Profile through SetProfile before OK is
' pressed, because SendMatchMail reads both.
Option Strict Off
Option Explicit On

Imports valdeNia

Friend Class frmMATCH_ManualeMail
	Inherits System.Windows.Forms.Form
	
	' --------------------------------------------------------------------
	' Brukes bare av frmMatchManual
	' --------------------------------------------------------------------
	
	' Variabeldeklarasjoner og API-deklarasjoner
	Private Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
	Const SRCCOPY As Integer = &HCC0020
	
	' 05.11.2007 Added next 2
	Dim oProfile As Profile
	''' <summary>
	''' Appended to the mail subject after a localized text. It stays empty unless setClientName is
	''' called.
	''' </summary>
	Dim sClientname As String = ""
	''' <summary>
	''' Path of the file added to the mail when the attachment box is checked. It is set through
	''' setAttachment.
	''' </summary>
	Dim sAttachment As String = ""
    ''' <summary>
    ''' The calling form, set by Passfrm. SendMatchMail reads its labels, its notification text and
    ''' RestAmount to build the mail body.
    ''' </summary>
    Dim frmMatchManual As frmMATCH_Manual

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Public Sub Passfrm(ByVal frm As frmMATCH_Manual)
        frmMatchManual = frm

    End Sub

    Private Sub frmMATCH_ManualeMail_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim bx As Boolean = False
        Dim sClientNo As String = ""
        Dim sCompanyName As String = ""
        Dim sCleanupDirectory As String = ""
        Dim sRemoveLastYear As String = ""
        Dim bCleanup As Boolean = False
        Dim bAutoMatchUseClientNo As Boolean = False
        Dim bAutomaticExportToReadyDir As Boolean = False
        Dim bAutomaticExport As Boolean = False
        Dim bAutomaticMatching As Boolean = False
        Dim bOverwriteCompanyNo As Boolean = False
        Dim seMailSubject As String = ""
        Dim seMailAddress As String = ""
        Dim beMailAttachment As Boolean = False

        Call FormvbStyle(Me, "dollar.jpg", 0, 110)
        Call FormLRSCaptions(Me)

        Dim bAskForDelete As Boolean = False
        Dim bShowInternalAutomatching As Boolean = True
        Dim bShowImportFromERP As Boolean = True
        Dim bDefaultImportFormatAlwaysVisible As Boolean = False
        Dim bAllowOverwriteClientName As Boolean = False
        Dim sSpecial As String = ""

        ' RestoreManualSetup fills all of these ByRef values, but this form uses only the e-mail
        ' subject, address and attachment flag.
        Call RestoreManualSetup(bx, sCompanyName, sClientNo, bAutomaticExport, bAutomaticExportToReadyDir, bAutomaticMatching, sRemoveLastYear, bCleanup, bAutoMatchUseClientNo, bOverwriteCompanyNo, sCleanupDirectory, seMailSubject, seMailAddress, beMailAttachment, bAskForDelete, bShowInternalAutomatching, bShowImportFromERP, bDefaultImportFormatAlwaysVisible, bAllowOverwriteClientName, sSpecial)

        txtSubject.Text = seMailSubject
        txteMail.Text = seMailAddress

        chkAttachment.CheckState = bVal(beMailAttachment)
        ' 30.08.05
        '' Changed the name of lsteMails and txteMail to small caps;
        RestoreNotifications()

        ' 27.03.2008
        FormSelectAllTextboxs(Me)

    End Sub

    ''' <summary>
    ''' Lists the eMail_Adress values stored for company 1 in the checked list, and hides the list
    ''' when there are none. On any failure it closes the connection and rethrows with the function
    ''' name in front. The connection is also closed after success, so no path leaves it open.
    ''' </summary>
    Private Sub RestoreNotifications()
        ' Velger notification relatert til Company;
        Dim dbNotification As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""

        Try
            '28.02.2013 added next lines
            ' 01.04.2013 changed Integer to string;
            Dim sCompany_ID As String = "1"

            dbNotification = New valdeNia.DAL
            dbNotification.TypeOfDB = DAL.DatabaseType.BBDB
            If dbNotification.ConnectToDB() = False Then
                Throw New System.Exception(dbNotification.ErrorMessage)
            End If

            sMySQL = "Select eMail_Adress FROM Notification " & "WHERE Company_ID = " & sCompany_ID

            dbNotification.SQL = sMySQL
            If dbNotification.Reader_Execute(-1) Then
                lsteMails.Items.Clear()
                Do While True
                    If Not dbNotification.Reader_ReadRecord Then
                        Exit Do
                    End If
                    lsteMails.Items.Add(dbNotification.Reader_GetString("eMail_Adress", True))
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & dbNotification.ErrorMessage)
            End If
            If lsteMails.Items.Count = 0 Then lsteMails.Visible = False
        Catch ex As Exception

            If Not dbNotification Is Nothing Then
                dbNotification.Close()
                dbNotification = Nothing
            End If
            Throw New System.Exception("Function: RestoreNotifications" & vbCrLf & ex.Message)
        End Try

        If Not dbNotification Is Nothing Then
            dbNotification.Close()
            dbNotification = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The address text is copied before saving. The mail therefore goes to the full address list,
    ''' while only its first 150 characters are stored. The save runs first, so if it throws, no
    ''' mail is sent and the form stays open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' Lagre til database og send mail
        Dim sTmp As String

        sTmp = txteMail.Text
        ' 25.10.2013
        ' Remove tabs, CR, LF
        txtSubject.Text = Replace(Replace(Replace(txtSubject.Text, vbTab, ""), vbCr, ""), vbLf, "")

        Call SaveManualSetupMail((txtSubject.Text), Microsoft.VisualBasic.Left(txteMail.Text, 150), CBool(chkAttachment.CheckState))
        Call SendMatchMail(txtSubject.Text, sTmp)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes subject, address and attachment flag to company 1's MATCH_Manual row as three
    ''' separate UPDATE statements. A failure on a later statement leaves the earlier ones applied.
    ''' Any error closes the connection and is rethrown with the function name.
    ''' </summary>
    Public Sub SaveManualSetupMail(ByRef seMailSubject As String, ByRef seMailAddress As String, ByRef beMailAttachment As Boolean)
        Dim dbManualSetup As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bNewRecord As Boolean = True

        ' Save setup;
        Try

            ' Connect to db
            dbManualSetup = New valdeNia.DAL
            dbManualSetup.TypeOfDB = DAL.DatabaseType.BBDB
            If dbManualSetup.ConnectToDB() = False Then
                Throw New System.Exception(dbManualSetup.ErrorMessage)
            End If

            sMySQL = "UPDATE MATCH_Manual SET eMailSubject = "
            ' Single quotes are doubled so that a subject such as O'Neil stays inside the SQL
            ' string literal.
            sMySQL = sMySQL & "'" & Replace(seMailSubject, "'", "''") & "'"
            sMySQL = sMySQL & " WHERE Company_ID = 1"

            dbManualSetup.SQL = sMySQL

            If dbManualSetup.ExecuteNonQuery Then
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & dbManualSetup.ErrorMessage)
            End If


            sMySQL = "UPDATE MATCH_Manual SET eMailAddress = "
            sMySQL = sMySQL & "'" & Replace(seMailAddress, "'", "''") & "'"
            sMySQL = sMySQL & " WHERE Company_ID = 1"

            dbManualSetup.SQL = sMySQL

            If dbManualSetup.ExecuteNonQuery Then
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & dbManualSetup.ErrorMessage)
            End If

            sMySQL = "UPDATE MATCH_Manual SET eMailAttachment = "
            ' The Boolean is concatenated in its string form, not quoted.
            sMySQL = sMySQL & beMailAttachment & ""
            sMySQL = sMySQL & " WHERE Company_ID = 1"

            dbManualSetup.SQL = sMySQL

            If dbManualSetup.ExecuteNonQuery Then
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & dbManualSetup.ErrorMessage)
            End If


        Catch ex As Exception

            If Not dbManualSetup Is Nothing Then
                dbManualSetup.Close()
                dbManualSetup = Nothing
            End If
            Throw New System.Exception("Function: frmMatch_ManualeMail:SaveManualSetupMail" & vbCrLf & ex.Message)

        End Try

        If Not dbManualSetup Is Nothing Then
            dbManualSetup.Close()
            dbManualSetup = Nothing
        End If


    End Sub

    ''' <summary>
    ''' Builds a plain-text body from the calling form's payer, date, account, amount, rest and
    ''' currency labels, then sends it through vbMail using the sender settings in oProfile.
    ''' sSubject is ByRef, so the client-name suffix also reaches the caller's argument. The suffix
    ''' is not in the stored subject, because the save already ran.
    ''' </summary>
    Private Sub SendMatchMail(ByRef sSubject As String, ByRef seMailAddress As String)

        Dim oMyMail As valdeNia.vbMail
        Dim sMessage As String = ""
        Dim sMsg As String = ""
        Dim sRest As String = ""
        Dim nCounter As Integer = 0
        Dim sTmpStreet As String = ""

        ' Send mail to given address/es;
        oMyMail = New valdeNia.vbMail

        ' For example, subject "Query" with client "ACME" becomes "Query " + the localized text +
        ' "ACME". With an empty client name, only the localized text is added.
        sSubject = sSubject & " " & LRS(60026, Nothing, Nothing, Nothing) & sClientname
        sMessage = ""
        ' The voucher line and its blank line are included only when the calling form shows the
        ' voucher number.
        If frmMatchManual.lblVoucherNo.Visible Then
            sMessage = sMessage & frmMatchManual.lblVoucherNo.Text & vbCrLf & vbCrLf
        End If
        sMessage = sMessage & LRS(62058, Nothing, Nothing, Nothing) & vbCrLf
        sMessage = sMessage & "----------------------------------------" & vbCrLf
        sMessage = sMessage & frmMatchManual.lblPayerName.Text & vbCrLf
        sMessage = sMessage & frmMatchManual.lblPayersAdr1.Text & vbCrLf
        sMessage = sMessage & frmMatchManual.lblPayersAdr2.Text & vbCrLf
        sMessage = sMessage & frmMatchManual.lblPayersAdr3.Text & vbCrLf
        sMessage = sMessage & "----------------------------------------" & vbCrLf
        sMessage = sMessage & vbCrLf
        sMessage = sMessage & LRS(60162, Nothing, Nothing, Nothing) & ": " & frmMatchManual.lblDate.Text & vbCrLf
        sMessage = sMessage & LRS(60163, Nothing, Nothing, Nothing) & ": " & frmMatchManual.lblToAccount.Text & vbCrLf
        sMessage = sMessage & LRS(60086, Nothing, Nothing, Nothing) & ": " & frmMatchManual.lblAmount.Text & vbCrLf
        ' RestAmount is formatted with a space as the thousands group. For example, 1234.5 appears
        ' as "1 234.50".
        sMessage = sMessage & LRS(60093, Nothing, Nothing, Nothing) & ": " & Format(frmMatchManual.RestAmount(), "## ##0.00") & vbCrLf
        sMessage = sMessage & LRS(60390, Nothing, Nothing, Nothing) & ": " & frmMatchManual.lblCurrency.Text & vbCrLf
        sMessage = sMessage & vbCrLf
        ' Set the messageText to the text the user wrote
        sMessage = sMessage & LRS(60074, Nothing, Nothing, Nothing) & vbCrLf
        sMessage = sMessage & "----------------------------------------" & vbCrLf
        ' Retrieve the message written by the user
        sMsg = frmMatchManual.txtNotification.Text
        ' Appends the user's text in 40-character pieces with no separator between them. A
        ' 95-character note becomes pieces of 40, 40 and 15 characters, which read back as the
        ' original text.
        Do While Len(sMsg) > 0
            sMessage = sMessage & Microsoft.VisualBasic.Left(sMsg, 40)
            sMsg = Mid(sMsg, 41)
        Loop
        If chkAttachment.CheckState = System.Windows.Forms.CheckState.Checked Then
            sMessage = sMessage & vbCrLf & LRS(62059, Nothing, Nothing, Nothing) & vbCrLf
        End If
        sMessage = sMessage & vbCrLf
        sMessage = sMessage & LRS(62076, Nothing, Nothing, Nothing) & vbCrLf

        ' This chooses a handler based on the profile. The next On Error replaces that choice, so
        ' errors in the send steps below go to ErrSendSMTP.
        If oProfile.EmailSMTP = True Then
            oMyMail.EMail_SMTP = True
            On Error GoTo ErrSendSMTP
        Else
            oMyMail.EMail_SMTP = False
            On Error GoTo ErrSendOLEISSUE
        End If

        On Error GoTo ErrSendSMTP
        ' The SMTP host is set only when SMTP is on and the host is not blank after trimming.
        If oProfile.EmailSMTP = True And Len(Trim$(oProfile.EmailSMTPHost)) > 0 Then
            oMyMail.EMail_SMTP = True
            oMyMail.eMailSMTPHost = oProfile.EmailSMTPHost
        End If
        oMyMail.eMailSender = oProfile.EmailSender
        oMyMail.eMailSenderDisplayName = oProfile.EmailDisplayName

        ' The whole semicolon-separated address text is passed as one receivers argument after
        ' trimming the outer spaces.
        oMyMail.AddReceivers(Trim$(seMailAddress), "")
        oMyMail.Subject = sSubject

        If chkAttachment.CheckState = System.Windows.Forms.CheckState.Checked Then
            oMyMail.AddAttachment(sAttachment)
        End If

        oMyMail.Body = sMessage
        oMyMail.Send()
        ' The confirmation box appears only when vbMail reports success. Otherwise the sub ends
        ' silently.
        If oMyMail.Success Then
            MsgBox(LRS(62026, Nothing, Nothing, Nothing), MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
        End If

        ' Dispose of the email object.
        oMyMail = Nothing
        ' Leaves the sub so that the normal path does not fall through into the error labels.
        Exit Sub

' Drops the mail object and re-raises the error as number 15011, keeping the original description
' for the caller.
ErrSendSMTP:
        oMyMail = Nothing
        sRest = Err.Description
        Err.Raise(15011, , sRest)

' Error number 32001 is swallowed, so the sub ends without a message. Any other error is re-raised
' as 15011.
ErrSendOLEISSUE:
        ' ignore if outlook is not available;
        If Err.Number = 32001 Then
            ' ignore
        Else
            sRest = Err.Description
            Err.Raise(15011, , sRest)
        End If

    End Sub
    ''' <summary>
    ''' Stores the caller's Profile. SendMatchMail reads its SMTP flag, host, sender and display
    ''' name.
    ''' </summary>
    Public Sub SetProfile(ByRef oP As Profile)
        oProfile = oP
    End Sub

    Public Sub setClientName(ByVal sName As String)
        sClientname = sName
    End Sub

    Public Sub setAttachment(ByVal sTmp As String)
        sAttachment = sTmp
    End Sub

    ''' <summary>
    ''' Keeps the address box in step with the checked list. Ticking "b@y" when the box holds "a@x"
    ''' gives "a@x;b@y". Unticking "a@x" then gives ";b@y", and the leading semicolon is trimmed to
    ''' leave "b@y".
    ''' </summary>
    Private Sub lsteMails_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lsteMails.SelectedIndexChanged
        If lsteMails.GetItemChecked(lsteMails.SelectedIndex) Then
            txteMail.Text = txteMail.Text & ";" & lsteMails.Text
        Else
            ' Replace removes every occurrence of the entry's text, including occurrences inside
            ' longer addresses that contain it.
            txteMail.Text = Replace(txteMail.Text, lsteMails.Text, "")
            txteMail.Text = Replace(txteMail.Text, ";;", ";")
        End If
        ' Removes a single leading and a single trailing semicolon left by the add or remove step.
        If Microsoft.VisualBasic.Left(txteMail.Text, 1) = ";" Then
            txteMail.Text = Mid(txteMail.Text, 2)
        End If
        If Microsoft.VisualBasic.Right(txteMail.Text, 1) = ";" Then
            txteMail.Text = Microsoft.VisualBasic.Left(txteMail.Text, Len(txteMail.Text) - 1)
        End If
    End Sub


End Class
