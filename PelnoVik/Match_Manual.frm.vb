Option Strict Off
Option Explicit On
Partial Friend Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form
    Public WithEvents mnuInvoiceMode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPaymentMode As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents imgYellowPin As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Either raises a 19703 to 19707 error with the reason no identification is possible, or
    ''' returns the value to search for and sets iColumnNo to the grid column to search in. When
    ''' both texts exist but the pattern is not made only of F's, the return stays empty and
    ''' iColumnNo keeps its incoming value.
    ''' </summary>
    Private Function FindMatchingInfo(ByRef oClient As valdeNia.Client, ByRef bGLError As Boolean, ByRef sGLText As String, ByRef sCustomerText As String, ByRef sInvoiceText As String, ByRef iColumnNo As Short) As String
        ' Account contains what we can use of AccountInfo, rejected are unused domestic account and foreign account
        ' In caller we use Account to otain TransactionInfo (InvoiceInfo), unless we return
        ' an emty Account, then we use the Account, if empty (never empty however, since if there is no
        ' Transaction Info we return Account):
        Dim sValue, sPattern As String

        If Len(sCustomerText) = 0 Then
            ' No CustomerInfo;
            If Len(sInvoiceText) = 0 Then
                ' Neither CustomerInfo nor InvoiceInfo, exit us
                If bGLError Then
                    Err.Raise(19703, "ManualMatching", LRS(19703, oClient.ClientNo, oClient.Name))
                Else
                    ' Customer : No identification
                    Err.Raise(19704, "Manual Matching", LRS(19704))
                End If
            Else
                ' Only InvoiceInfo
                If bGLError Then
                    ' Customer = <GL> : Identification lost
                    Err.Raise(19705, "Manual Matching", LRS(19705))
                Else
                    ' Neither CustomerInfo nor AKontoInfo nor both, return what we have of the InvoiceInfo

                    If oClient.MatchPatternType = 4 Or Len(oClient.MatchPattern) = 0 Then
                        ' The whole Transaction is used to identify

                        ' No specification of pattern, and no Account-information (Account never empty, since InvoiceInfo exists
                        ' Customer = <Invoice only>  : No identification
                        Err.Raise(19706, "Manual Matching", LRS(19706))
                    Else
                        sPattern = oClient.MatchPattern
                        FindMatchingInfo = CheckMatched(sPattern, sInvoiceText, "")
                    End If
                End If
            End If
        Else
            ' We have CustomerInfo
            If Len(sInvoiceText) > 0 Then
                ' We have both CustomerInfo and InvoiceInfo
                ' See if we have anything that can identify this CustomerInfo - else - we quit
                ' MATCH_AMOUNT and MATCH_FIELD depends on this being done; otherwise we wont know the Columnnumber to use
                If oClient.MatchPatternType = 4 Then
                    ' Customer = aKonto-pattern   : No identification
                    Err.Raise(19707, "Manual Matching", LRS(19707))
                Else
                    'The old call to CheckMatch required the Pattern to be verified for every row
                    'We now verify the Pattern for every row in this function
                    If Len(Trim(oClient.MatchPattern)) > 0 Then
                        ' MATCH_FIELD
                        sPattern = Trim(oClient.MatchPattern)
                        ' A pattern such as "FFFF" becomes empty here, which means the invoice
                        ' text itself is the identification.
                        sValue = Replace(sPattern, "F", "")
                        If Len(sValue) = 0 Then
                            ' If only F's, then use the field as ID
                            FindMatchingInfo = sInvoiceText
                            iColumnNo = lColMatchedAKontoID
                        End If
                    End If
                End If
            Else
                ' We have only CustomerInfo
                ' Try to make sense of this Info
                FindMatchingInfo = FindAKontoAccount(oClient.AkontoPattern, sCustomerText)
                iColumnNo = lColMatchedMatchID
            End If
        End If

    End Function

    ''' <summary>
    ''' Builds an account from a pattern: the characters before the first run of C's are kept, the
    ''' run is filled with the given account, and the rest of the pattern is appended. Only the
    ''' first run of C's is replaced; later C's are copied as they stand.
    ''' </summary>
    Private Function FindAKontoAccount(ByRef sAkontoPattern As String, ByRef sAccount As String) As String
        ' A pattern is specified
        ' If the pattern !CC%, then assume that
        ' 1.Only numbers are entered : Use the pattern
        ' 2. External account is entered: Refuse unless it is identical to the patterns fixed part
        ' 3. The pattern contains one or more %, and any other characters;
        '    - The account is expected to differ only in these %-positions;
        '    - but we assume that not only numerals but
        '      other characters as well may be typed in the account
        Dim iPos, PourcentPos, iLen, i As Short
        Dim sAkonto As String

        ' Both parameters are ByRef, so the trimmed pattern and the padded account are written
        ' back to the caller's variables.
        sAkontoPattern = Trim(sAkontoPattern)

        'Note! if there is other characters in the Pattern
        '            Real Account must be not only numerals

        If Len(sAkontoPattern) > 0 Then
            iPos = InStr(sAkontoPattern, "C")
            PourcentPos = 0
            If iPos > 0 Then
                For i = iPos To Len(sAkontoPattern)
                    If Mid(sAkontoPattern, i, 1) = "C" Then
                        PourcentPos = PourcentPos + 1
                    Else
                        Exit For
                    End If
                Next i
            End If
            sAkonto = ""

            ' Any characters in front of the %-signs:
            If iPos > 0 Then
                sAkonto = Microsoft.VisualBasic.Left(sAkontoPattern, iPos - 1)
            End If
            ' Replace the CCCCCC in sAkontoPattern with the similar neighbouring characters in sAccount
            If Len(sAccount) > PourcentPos Then
                ' An account longer than the run of C's is refused. A pattern without any C gives
                ' a run of 0, so any non-empty account is refused, and an empty account returns
                ' the whole pattern.
                Err.Raise(valdeNia.BabelFiles.FileErrors.InvalidAccount, , LRS(60152, sAccount, sAkontoPattern))
            Else
                ' The account is padded to exactly the length of the run of C's, so prefix plus
                ' padded account ends where the run ended, and the suffix below starts right after
                ' it. With pattern "12CCCC9" and account "34": prefix "12", run of 4, so the
                ' result is "12", the four-character padded account, then "9".
                sAccount = PadLeft(sAccount, PourcentPos, "0")
            End If
            sAkonto = sAkonto & sAccount
            ' Any other characters after the %-signs:
            If Len(sAkontoPattern) > Len(sAkonto) Then
                sAkonto = sAkonto & Mid(sAkontoPattern, Len(sAkonto) + 1)
            End If

        Else
            sAkonto = sAccount
        End If

        Return sAkonto

    End Function

    Public Sub mnuMatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MnuMatch.Click
        MatchItem(False)
    End Sub

    Public Sub mnuFindAmount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFindAmount.Click
        FindAmount()
    End Sub

    Public Sub mnuFindCustomer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFindCustomer.Click
        FindCustomer(True, False)
    End Sub

    Public Sub mnuFindInvoice_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFindInvoice.Click
        FindInvoice("")
    End Sub

    Public Sub mnuSeekFree1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSeekFree1.Click
        FreeSearch(1, "", "")
    End Sub

    Public Sub mnuSeekFree2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSeekFree2.Click
        FreeSearch(2, "", "")
    End Sub

    Public Sub mnuSeekFree3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSeekFree3.Click
        FreeSearch(3, "", "")
    End Sub

    Public Sub mnuSeekFree4_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSeekFree4.Click
        FreeSearch(4, "", "")
    End Sub

    Public Sub mnuSeekFree5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSeekFree5.Click
        FreeSearch(5, "", "")
    End Sub

    Public Sub mnuSeekFree6_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSeekFree6.Click
        FreeSearch(6, "", "")
    End Sub

    Public Sub mnuSeekFree7_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSeekFree7.Click
        FreeSearch(7, "", "")
    End Sub

    ''' <summary>
    ''' Checks the entered texts against the pattern. Only the first run of C's and the first run of
    ''' I's are counted. Every failed rule is collected, and all of them are raised together as
    ''' error 19708. An empty pattern skips all checks.
    ''' </summary>
    Private Function CheckMatched(ByRef sMatchPattern As String, ByRef sInvoiceText As String, ByRef sCustomerText As String) As String
        Dim sMsg As String
        Dim iPos, iPourcentPos, iLen, i As Short
        Dim iiPos, iiPourcentPos, iiLen, ii As Short
        Dim bError As Boolean

        sMatchPattern = Trim(sMatchPattern)
        iPos = InStr(sMatchPattern, "C")
        iPourcentPos = 0
        iiPos = InStr(sMatchPattern, "I")
        iiPourcentPos = 0

        If Len(sMatchPattern) > 0 Then

            If iPos > 0 Then
                For i = iPos To Len(sMatchPattern)
                    If Mid(sMatchPattern, i, 1) = "C" Then
                        iPourcentPos = iPourcentPos + 1
                    Else
                        Exit For
                    End If
                Next i
            End If

            If iiPos > 0 Then
                For ii = iiPos To Len(sMatchPattern)
                    If Mid(sMatchPattern, ii, 1) = "I" Then
                        iiPourcentPos = iiPourcentPos + 1
                    Else
                        Exit For
                    End If
                Next ii
            End If

            bError = False
            sMsg = ""

            ' An invoice text longer than the run of I's is refused. With pattern "IIIII", an
            ' invoice of "123456" (6 > 5) fails.
            If Len(sInvoiceText) > iiPourcentPos Then
                bError = True
                sMsg = LRS(19709)
            End If

            If Len(sCustomerText) > iPourcentPos Then
                If bError Then
                    sMsg = sMsg & vbCrLf
                End If
                bError = True
                sMsg = sMsg & LRS(19710)
            End If

            ' A pattern with I's requires invoice text, and a pattern with C's requires customer
            ' text.
            If iiPourcentPos > 0 And Len(sInvoiceText) = 0 Then
                If bError Then
                    sMsg = sMsg & vbCrLf
                End If
                bError = True
                sMsg = sMsg & LRS(19711)
            End If

            If iPourcentPos > 0 And Len(sCustomerText) = 0 Then
                If bError Then
                    sMsg = sMsg & vbCrLf
                End If
                bError = True
                sMsg = sMsg & LRS(19712)
            End If

        End If

        If bError Then
            Err.Raise(19708, "Manual Matching", LRS(19708) & vbCrLf & vbCrLf & sMsg)
        End If

    End Function

    Private Sub ToolbarMatchManual_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolbarMatchManual.ItemClicked

        Select Case e.ClickedItem.Name

            Case "First"
                FirstItem()
            Case "Previous"
                PreviousItem(True)
            Case "Next"
                NextItem(True)
            Case "Last"
                LastItem()
            Case "Match"
                MatchItem(False)
            Case "GoToLastMatched"
                ShowLastMacthedPayment()
            Case "Undo"
                UndoMatching()
            Case "DeleteLine"
                DeleteLineMatched()
            Case "Omit"
                OmitPayment(True)
            Case "PrintForm"
                frmPrint(Me)
            Case "eMail"

                Dim sTmpFolder As String
                Dim bm As Bitmap
                ' The notification is shown before the capture and hidden after it, so it appears
                ' only in the e-mailed image.
                ShowtxtNotificationForPrint()
                ' Convert form to a jpg-file
                bm = New Drawing.Bitmap(Me.Width, Me.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                Me.DrawToBitmap(bm, New Rectangle(Point.Empty, bm.Size))
                If BB_UseSQLServer() Then
                    ' Somewhat variable as to where TEMP-folder may be
                    sTmpFolder = System.IO.Path.GetTempPath
                    ' The file name depends only on the Windows user name, so each e-mail
                    ' overwrites the previous screenshot of the same user.
                    bm.Save(sTmpFolder & "\" & Environ("Username") & "tmp.jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                Else
                    ' vbb database
                    sTmpFolder = BB_DatabasePath(False, True, True)
                    ' Keeps only the folder of the database path; for example "C:\Data\db.mdb"
                    ' gives "C:\Data".
                    sTmpFolder = Microsoft.VisualBasic.Left(sTmpFolder, InStrRev(sTmpFolder, "\") - 1)
                    bm.Save(sTmpFolder & "\" & Environ("Username") & "tmp.jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                End If
                HidetxtNotificationForPrint()
                bm.Dispose()
                frmMATCH_ManualeMail.SetProfile(oBabelFiles.VB_Profile)
                frmMATCH_ManualeMail.setClientName(oClient.Name)
                frmMATCH_ManualeMail.setAttachment(sTmpFolder & "\" & Environ("Username") & "tmp.jpg")
                frmMATCH_ManualeMail.Passfrm(Me)
                frmMATCH_ManualeMail.ShowDialog()

            Case "Note"
                If Not txtNote.Visible Then
                    imgYellowPin.Visible = True
                    txtNote.Visible = True
                    ' The flag is true only while the stored note is loaded into the box. It is
                    ' cleared again when this case ends.
                    bInitialPresentation = True
                    txtNote.Text = oPayment.Match_Note
                    txtNote.Focus()
                Else
                    txtNote.Visible = False
                    imgYellowPin.Visible = False
                End If
                bInitialPresentation = False
            Case "Save"
                MatchItem(True)
            Case "Continue"
                ExitManual(True, False)
            Case "LockUser"
                ' Have to lock the Payment to the User, so that noone else
                ' can process this. Only one user can have it as processed.
                ' If a user have payments open, only he can process it
                ' mark payment with my userID
                ' Present payment should be a filled payment
                If Not (oPayment Is Nothing) Then
                    ' will lock the actual payment to the user;
                    ' December 2017: Toggling locking status:
                    If oBabelFiles.MyUserID <> oBabelFiles.UserIDInPayment Then
                        ' Lock:
                        oBabelFiles.UserIDInPayment = oBabelFiles.MyUserID
                    Else
                        ' UnLock:
                        oBabelFiles.UserIDInPayment = ""
                    End If
                    ' The button shows the current owner's user ID, or nothing when the payment is
                    ' unlocked.
                    ToolbarMatchManual.Items(btnWhoLocked).Text = oBabelFiles.UserIDInPayment
                End If
            Case "SeekAmount"
                FindAmount()
            Case "SeekCustomer"
                FindCustomer(True, False)
            Case "SeekInvoice"
                FindInvoice("")
            Case "SeekFree1"
                FreeSearch(1, "", "")
            Case "SeekFree2"
                FreeSearch(2, "", "")
            Case "SeekFree3"
                FreeSearch(3, "", "")
            Case "SeekFree4"
                FreeSearch(4, "", "")
            Case "SeekFree5"
                FreeSearch(5, "", "")
            Case "SeekFree6"
                FreeSearch(6, "", "")
            Case "SeekFree7"
                FreeSearch(7, "", "")
            Case "ShiftMode"
            Case "Exit"
                ExitManual(True, False)
        End Select
    End Sub

    Private Sub frmMATCH_Manual_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If ToolbarMatchManual.Items(BtntxtInvoiceSeek).Selected Then
            ' BtnNote is 13, which is the Enter key's character code, so Enter in the selected
            ' invoice search box starts the invoice search.
            If KeyAscii = BtnNote Then
                FindInvoice("")
                eventArgs.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mode 1 matches payments and Mode 2 edits invoices. Each menu item is enabled only in the
    ''' other mode.
    ''' </summary>
    Private Sub ShiftMode()
        ' toggle between modes;
        ' - Find manual match for payment
        ' - change content in an Invoice

        If Mode = 1 Then
            Mode = 2
            mnuInvoiceMode.Enabled = False
            mnuPaymentMode.Enabled = True
            lblNoOfInvoices.Visible = True
            ' The invoice count is taken before moving to the first invoice and redrawing, so the
            ' label is current when shown.
            iNoOfInvoices = NoOfInvoices()
            FirstInvoice()
            ShowData(False)
        Else
            Mode = 1
            mnuInvoiceMode.Enabled = True
            mnuPaymentMode.Enabled = False
            lblNoOfInvoices.Visible = False
            ShowData(False)
        End If


    End Sub

    Private Sub lblFromAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblFromAccount.Click
        ToolbarMatchManual.Items(BtntxtFreeSeek).Text = lblFromAccount.Text
    End Sub

    Private Sub lblFromAccount_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblFromAccount.DoubleClick
        Clipboard.Clear()
        ' The account goes to the clipboard before the customer search starts.
        Clipboard.SetDataObject(lblFromAccount.Text, False, 5, 200)
        FindCustomer(True, False)
    End Sub

    Private Sub gridERP_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridERP.CellClick
        Dim i As Integer
        Dim sTmpText As String
        Dim iSelCol As Integer
        Dim iSelRow As Integer
        Dim sTmp As String
        Dim bMarkAsSelected As Boolean

        ' Seems like the eventhandler "gridERP_CellClick" is fired when cellimg_click is raised
        ' Bring data from grid into matchingfields. Veldata is accessible for updates in levels beneath

        If e.RowIndex > -1 Then

            If e.ColumnIndex = 0 Then
                bMarkAsSelected = True
                If lCol_Color > 0 Then
                    ' Column 0 is the selection box. A row can always be unticked, but a row is
                    ' not ticked while its colour cell carries the LRS(61009) tooltip.
                    If gridERP.Rows(e.RowIndex).Cells(0).Value = False Then
                        If gridERP.Rows(e.RowIndex).Cells(lCol_Color).ToolTipText = LRS(61009) Then
                            bMarkAsSelected = False
                        End If
                    End If
                End If

                ' Added 08.08.2019
                If bMarkAsSelected Then
                    If sSpecial = "GALRINO" Then
                        If EmptyString(gridERP.Rows(e.RowIndex).Cells(lCol_InvoiceNo).Value) Then
                            MsgBox("Du kan ikke postere en post som ikke har et fakturanummer.", , "Feil i føring")
                            Exit Sub
                        End If
                    End If

                    If sSpecial = "WELRARIO_EQ" Then
                        ' Column 0 holds the selection box, so 0 here means no invoice number
                        ' column is known.
                        If lCol_InvoiceNo = 0 Then
                            MsgBox("Du kan ikke postere en post som ikke har et fakturanummer." & vbCrLf & "Høyreklikk for aKonto føring.", , "Feil i føring")
                            Exit Sub

                        End If
                    End If
                    UpdateSpreads(e.ColumnIndex, e.RowIndex, 0, 0, False, "", False, False, "", 0, "", "")

                    If bJumpToNextFromSetup Then
                        ' Check if totally matched:
                        If System.Math.Abs(TotalDebit() - TotalCredit()) < 0.001 Then
                            MatchItem(False)
                        End If
                    End If

                Else
                    ' for anonymized items and other special cases, don't mark as selected
                    ' Added 06.04.2020
                    If sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY" Then
                        MsgBox("Du kan ikke postere mot en anonymisert sak.", MsgBoxStyle.Information, LRS(61011))
                    Else
                        MsgBox(LRS(61010), MsgBoxStyle.Information, LRS(61011))
                    End If
                    Exit Sub
                End If

            ElseIf e.ColumnIndex = lCol_Color Then
                ' when user clicks directly on tooltip
            Else

                With gridERP
                    If e.ColumnIndex = lCol_Amount Then
                        ' Str always uses a period as decimal separator and puts a leading space
                        ' before a non-negative amount.
                        sTmp = Str(.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                    Else
                        sTmp = CStr(.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                    End If

                    If e.ColumnIndex = 0 Then
                        ' don't change free seek
                        sTmp = ""
                    Else
                        ' set free search to columncontent
                        If Not sTmp Is Nothing Then
                            If Not EmptyString(sTmp) Then
                                ' Clicking any other cell puts its content into the free search
                                ' box and on the clipboard. SetDataObject tries 5 times, 200 ms
                                ' apart, and with False the data does not stay on the clipboard
                                ' after the program exits.
                                ToolbarMatchManual.Items(BtntxtFreeSeek).Text = sTmp
                                Clipboard.Clear() ' XNET 06.01.2011
                                Clipboard.SetDataObject(sTmp, False, 5, 200) ' XNET 06.01.2011
                            End If
                        End If
                    End If
                End With

            End If

        End If

    End Sub

End Class
