Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports vb = Microsoft.VisualBasic

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set for the Intrum profile, where a matched payment's single invoice number is looked up
    ''' again when it is shown.
    ''' </summary>
    Private bThisIsIntrum As Boolean

    ''' <summary>
    ''' Builds the tool bar. Each item stands at the index of its Btn constant, and its Name is
    ''' what ToolbarMatchManual_ItemClicked dispatches on; the free indexes (5, 16, 18, 23, 32) are
    ''' separators. The images are the form's hidden picture boxes and the tips the menu texts.
    ''' </summary>
    Private Sub Toolbar_Load()
        Dim aNames() As String = {"First", "Previous", "Next", "Last", "GoToLastMatched", "-", "Match", "Undo", "Omit", "ShiftMode", "DeleteLine", "PrintForm", "eMail", "Note", "Save", "Continue", "-", "WhoLocked", "-", "LockUser", "SeekAmount", "SeekCustomer", "SeekInvoice", "-", "SeekFree1", "SeekFree2", "SeekFree3", "SeekFree4", "SeekFree5", "SeekFree6", "SeekFree7", "FreeSeek", "-", "lblInvoiceSeek", "InvoiceSeek"}
        Dim aImages() As System.Windows.Forms.PictureBox = {imgFirst, imgPrevious, imgNext, imgLast, imgGoToLastMatched, Nothing, imgTick, imgUndo, imgOmit, imgFront, imgDelete, imgPrintForm, imgeMail, imgYellowPin, imgSave, ImgContinue, Nothing, Nothing, Nothing, imgLockUser, imgFindAmount, imgFindCustomer, imgFindInvoice, Nothing, imgFind1, imgFind2, imgFind3, imgFind4, imgFind5, imgFind6, imgFind7, Nothing, Nothing, Nothing, Nothing}
        Dim aTexts() As String = {mnuFirst.Text, mnuPrevious.Text, mnuNext.Text, mnuLast.Text, mnuGoToLastMatched.Text, "", MnuMatch.Text, mnuUndoLast.Text, "", mnuInvoiceMode.Text, mnuDeleteLine.Text, mnuPrintThisItem.Text, mnuSendeMail.Text, mnuNote.Text, "", "", "", "", "", "", mnuFindAmount.Text, mnuFindCustomer.Text, mnuFindInvoice.Text, "", mnuSeekFree1.Text, mnuSeekFree2.Text, mnuSeekFree3.Text, mnuSeekFree4.Text, mnuSeekFree5.Text, mnuSeekFree6.Text, mnuSeekFree7.Text, "", "", mnuFindInvoice.Text, ""}
        Dim oItem As System.Windows.Forms.ToolStripItem
        Dim i As Integer

        ToolbarMatchManual.Items.Clear()
        ' Buttons without their picture show their name, so the bar wraps onto more rows rather
        ' than hide the invoice search in its overflow (where it can't take the focus).
        ToolbarMatchManual.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        For i = 0 To UBound(aNames)
            Select Case aNames(i)
                Case "-"
                    oItem = New System.Windows.Forms.ToolStripSeparator
                Case "WhoLocked", "lblInvoiceSeek"
                    oItem = New System.Windows.Forms.ToolStripLabel
                Case "FreeSeek"
                    oItem = New System.Windows.Forms.ToolStripTextBox
                Case "InvoiceSeek"
                    txtInvoiceSeek = New System.Windows.Forms.ToolStripTextBox
                    oItem = txtInvoiceSeek
                Case Else
                    oItem = New System.Windows.Forms.ToolStripButton
                    If Not aImages(i) Is Nothing Then
                        oItem.Image = aImages(i).Image
                    End If
                    If oItem.Image Is Nothing Then
                        oItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
                    Else
                        oItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
                    End If
            End Select
            oItem.Name = aNames(i)
            If TypeOf oItem Is System.Windows.Forms.ToolStripButton Then
                oItem.Text = aNames(i)
                oItem.ToolTipText = aTexts(i)
            ElseIf aNames(i) = "lblInvoiceSeek" Then
                oItem.Text = aTexts(i)
            End If
            ToolbarMatchManual.Items.Add(oItem)
        Next i

        ' The days of history for the searches that use BB_HistoryDays.
        If Not EmptyString(sHistoryDays) Then
            txtHistoryDays = New System.Windows.Forms.ToolStripTextBox
            txtHistoryDays.Name = "HistoryDays"
            txtHistoryDays.Text = sHistoryDays
            ToolbarMatchManual.Items.Add(txtHistoryDays)
        End If
        oItem = New System.Windows.Forms.ToolStripButton
        oItem.Name = "Exit"
        oItem.Text = "Exit"
        oItem.ToolTipText = mnuExit.Text
        If Not imgClose.Image Is Nothing Then
            oItem.Image = imgClose.Image
            oItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        End If
        ToolbarMatchManual.Items.Add(oItem)

    End Sub

    ''' <summary>
    ''' Places the matched items under the incoming payment, across the form down to the status
    ''' line, and sizes gridMatched to it. The frame is shown when bInit is set.
    ''' </summary>
    Private Sub SizeMatched(Optional ByRef bInit As Boolean = False)

        lMatched_Top = frameMATCH_Incoming.Top + frameMATCH_Incoming.Height + 5
        lMatched_Left = frameMATCH_Incoming.Left
        lMatched_Width = Me.ClientSize.Width - lMatched_Left - 5
        lMatched_Height = lblLine1.Top - lMatched_Top - 5

        If bInit Then
            frame_Matched.Top = lMatched_Top
            frame_Matched.Left = lMatched_Left
            frame_Matched.Width = lMatched_Width
            frame_Matched.Height = Math.Max(lMatched_Height, 60)
            gridMatched.Top = lblMatchedHeading.Top + lblMatchedHeading.Height + 2
            gridMatched.Left = 5
            gridMatched.Width = frame_Matched.Width - 10
            gridMatched.Height = frame_Matched.Height - gridMatched.Top - 5
            frame_Matched.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Places the ERP answers to the right of the incoming payment and sizes gridERP to them. The
    ''' frame itself is shown by the searches that fill it.
    ''' </summary>
    Private Sub SizeSeekResult(Optional ByRef bInit As Boolean = False)

        lSeek_Top = frameMATCH_Incoming.Top
        lSeek_Left = frameMATCH_Incoming.Left + frameMATCH_Incoming.Width + 5
        lSeek_Width = Me.ClientSize.Width - lSeek_Left - 5
        lSeek_Height = frameMATCH_Incoming.Height

        If bInit Then
            frameSeekResult.Top = lSeek_Top
            frameSeekResult.Left = lSeek_Left
            frameSeekResult.Width = Math.Max(lSeek_Width, 100)
            frameSeekResult.Height = lSeek_Height
            gridERP.Top = lblSeekHeading.Top + lblSeekHeading.Height + 2
            gridERP.Left = 16
            gridERP.Width = frameSeekResult.Width - gridERP.Left - 4
            gridERP.Height = frameSeekResult.Height - gridERP.Top - 4
        End If

    End Sub

    ''' <summary>
    ''' Puts the payment's note, and its pin, in the lower right corner of the incoming payment.
    ''' </summary>
    Private Sub SizeNote()

        txtNote.Left = frameMATCH_Incoming.Left + frameMATCH_Incoming.Width - txtNote.Width - 5
        txtNote.Top = frameMATCH_Incoming.Top + frameMATCH_Incoming.Height - txtNote.Height - 5
        imgYellowPin.Left = txtNote.Left - imgYellowPin.Width / 2
        imgYellowPin.Top = txtNote.Top - imgYellowPin.Height / 2
        txtNote.BringToFront()
        imgYellowPin.BringToFront()

    End Sub

    ''' <summary>
    ''' Builds gridMatched for the payment shown: the columns of setMatchedColumns (column 0 holds
    ''' the line's kind), shown as sMatchedColumns says and locked as sColumnsToEnter says; then the
    ''' payment itself on its ledger account as the GL line, one empty line for entries and the
    ''' total line.
    ''' </summary>
    Private Sub SprMatchedConstruct()
        Dim aHeaders() As String = {"", sBBRET_ClientNoLabel, sBBRET_CustomerNoLabel, sBBRET_InvoiceNoLabel, LRSCommon(41003), LRSCommon(41004), sBBRET_CurrencyLabel, sBBRET_ExchangeRateLabel, sBBRET_GeneralLedgerLabel, sBBRET_VendroNoLabel, sBBRET_VoucherNoLabel, sBBRET_NameLabel, sBBRET_DiscountLabel, sBBRET_FreetextLabel, "PayCode", "Rolle", "MatchID", "AKontoID", sBBRET_MyFieldLabel, "P", "Original", "Verification", sBBRET_CurrencyAmountLabel, sBBRET_Currency2Label, sBBRET_Dim1Label, sBBRET_Dim2Label, sBBRET_Dim3Label, sBBRET_Dim4Label, sBBRET_Dim5Label, sBBRET_Dim6Label, sBBRET_Dim7Label, sBBRET_Dim8Label, sBBRET_Dim9Label, sBBRET_Dim10Label, sBBRET_MyField2Label, sBBRET_MyField3Label, sBBRET_BackPaymentLabel, ""}
        Dim myCol As System.Windows.Forms.DataGridViewColumn
        Dim myRow As System.Windows.Forms.DataGridViewRow
        Dim i As Integer
        Dim j As Integer

        With gridMatched
            .Rows.Clear()
            .Columns.Clear()
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .RowHeadersVisible = False
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2
            .RowTemplate.Height = 18

            For i = 0 To lColMatchedSorting
                If i = lColMatchedPayCode Or i = lColMatchedRole Then
                    myCol = New System.Windows.Forms.DataGridViewComboBoxColumn
                Else
                    myCol = New System.Windows.Forms.DataGridViewTextBoxColumn
                End If
                myCol.HeaderText = aHeaders(i)
                myCol.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
                myCol.Visible = i > 0 AndAlso vb.Mid(sMatchedColumns, i, 1) = "1"
                If i = lColMatchedAmountDebit Or i = lColMatchedAmountCredit Or i = lColMatchedDiscountAmount Or i = lColMatchedCurrencyAmount Then
                    myCol.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
                End If
                myCol.ReadOnly = i = 0
                If Not aColumnsToNotEnterData Is Nothing Then
                    For j = 0 To UBound(aColumnsToNotEnterData)
                        If aColumnsToNotEnterData(j) = i + 1 Then
                            myCol.ReadOnly = True
                            myCol.DefaultCellStyle.BackColor = System.Drawing.Color.LightGoldenrodYellow
                        End If
                    Next j
                End If
                .Columns.Add(myCol)
            Next i
            bColMatchedExternalClientNoVisible = .Columns(lColMatchedExternalClientNo).Visible

            ' The payment, debit on the bank's ledger account.
            myRow = New System.Windows.Forms.DataGridViewRow
            myRow.CreateCells(gridMatched)
            myRow.Cells(0).Value = "GL"
            myRow.Cells(lColMatchedLedgerAccount).Value = sGLAccount
            If oPayment.MON_InvoiceAmount < 0 Then
                myRow.Cells(lColMatchedAmountCredit).Value = VB6.Format(oPayment.MON_InvoiceAmount / -100, "##,##0.00")
            Else
                myRow.Cells(lColMatchedAmountDebit).Value = VB6.Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
            End If
            myRow.Cells(lColMatchedCurrency).Value = oPayment.MON_InvoiceCurrency
            myRow.Cells(lColMatchedFreetext).Value = oPayment.E_Name
            myRow.Cells(lColMatchedSorting).Value = "0"
            myRow.ReadOnly = True
            myRow.DefaultCellStyle.BackColor = System.Drawing.Color.WhiteSmoke
            .Rows.Add(myRow)

            ' The line the user types an entry into.
            myRow = New System.Windows.Forms.DataGridViewRow
            myRow.CreateCells(gridMatched)
            myRow.Cells(0).Value = ""
            .Rows.Add(myRow)
            sprMatched_Freeze()
        End With

        sprMatchedUpdateTotalLine()

    End Sub

    ''' <summary>
    ''' Frees the GL line at the top, so rows can be inserted anywhere below it.
    ''' </summary>
    Private Sub sprMatched_Melt()
        If gridMatched.RowCount > 0 Then
            gridMatched.Rows(0).Frozen = False
        End If
    End Sub

    ''' <summary>
    ''' Freezes the GL line at the top, so it stays in sight when the matched items scroll.
    ''' </summary>
    Private Sub sprMatched_Freeze()
        If gridMatched.RowCount > 0 Then
            gridMatched.Rows(0).Frozen = True
        End If
    End Sub

    ''' <summary>
    ''' Fills gridERP with the rows oERPDal has just read, column by column as sprERP_Construct
    ''' built them (a fresh grid unless bAddToGrid, then added at the top with bInsertAtTop). The
    ''' BBRET_RED/GREEN/YELLOW/BLUE fields show as the row's colour; a red row can not be selected.
    ''' Rows already in gridMatched are ticked and the filter is applied. bOneRecord tells whether
    ''' one row was read, and sBestGuess returns the customer shared by all rows, or "not unique".
    ''' </summary>
    Private Sub sprERP_Fill(ByVal bInsertAtTop As Boolean, ByVal bAddToGrid As Boolean, Optional ByRef sBestGuess As String = "")
        Dim myRow As System.Windows.Forms.DataGridViewRow
        Dim iField As Integer
        Dim iCol As Integer
        Dim sName As String
        Dim sValue As String
        Dim lRows As Integer = 0
        Dim lInsertAt As Integer = 0

        If Not bAddToGrid Then
            sprERP_Construct()
        End If
        sBestGuess = ""

        Do While oERPDal.Reader_ReadRecord
            myRow = New System.Windows.Forms.DataGridViewRow
            myRow.CreateCells(gridERP)
            myRow.Height = 18
            myRow.Cells(0).Value = False
            iCol = 1
            For iField = 0 To oERPDal.Reader_FieldCount
                sName = UCase(oERPDal.Reader_GetFieldName(iField))
                If EmptyString(sName) Then Continue For
                sValue = oERPDal.Reader_GetField(iField)
                Select Case sName
                    Case "BBRET_RED", "BBRET_GREEN", "BBRET_YELLOW", "BBRET_BLUE"
                        If sValue = "True" Or Val(sValue) <> 0 Then
                            If sName = "BBRET_RED" Then
                                myRow.Cells(lCol_Color).Value = imgRed.Image
                                myRow.Cells(lCol_Color).ToolTipText = LRS(61009)
                            ElseIf sName = "BBRET_GREEN" Then
                                myRow.Cells(lCol_Color).Value = imgGreen.Image
                            ElseIf sName = "BBRET_YELLOW" Then
                                myRow.Cells(lCol_Color).Value = imgYellow.Image
                            Else
                                myRow.Cells(lCol_Color).Value = imgBlue.Image
                            End If
                        End If
                    Case Else
                        iCol = iCol + 1
                        If iCol > gridERP.ColumnCount - 1 Then Continue For
                        If gridERP.Columns(iCol).ValueType Is GetType(Double) Then
                            If IsNumeric(sValue) Then myRow.Cells(iCol).Value = CDbl(sValue)
                        ElseIf gridERP.Columns(iCol).ValueType Is GetType(Date) Then
                            If IsDate(sValue) Then myRow.Cells(iCol).Value = CDate(sValue)
                        Else
                            myRow.Cells(iCol).Value = sValue
                        End If
                End Select
            Next iField

            If bInsertAtTop And bAddToGrid Then
                gridERP.Rows.Insert(lInsertAt, myRow)
                lInsertAt = lInsertAt + 1
            Else
                gridERP.Rows.Add(myRow)
            End If
            lRows = lRows + 1

            If lCol_CustomerNo > 0 Then
                If lRows = 1 Then
                    sBestGuess = CStr(myRow.Cells(lCol_CustomerNo).Value)
                ElseIf sBestGuess <> CStr(myRow.Cells(lCol_CustomerNo).Value) Then
                    sBestGuess = "not unique"
                End If
            End If
            If lCol_Filter > 0 And bFilterIsOn Then
                If Hiderow(CStr(myRow.Cells(lCol_Filter).Value)) Then
                    myRow.Visible = False
                End If
            End If
        Loop
        oERPDal.Reader_Close()

        bOneRecord = lRows = 1
        DuplicatesInsprMatched()
        frameSeekResult.Visible = True
        lblSeek.Text = ""

    End Sub

    ''' <summary>
    ''' The text of a gridERP cell, "" for a column the query did not return (index below 2).
    ''' </summary>
    Private Function ERPCell(ByVal lRow As Integer, ByVal lCol As Integer) As String
        If lCol < 2 Then
            Return ""
        End If
        If gridERP.Rows(lRow).Cells(lCol).Value Is Nothing Then
            Return ""
        End If
        Return CStr(gridERP.Rows(lRow).Cells(lCol).Value)
    End Function

    ''' <summary>
    ''' Takes row lRow of gridERP over as a line in gridMatched, or takes it out again when it is
    ''' ticked and clicked in its tick column (iCol 0). The line's amount is nAmount, the rest still
    ''' unmatched with bRestAmount, otherwise the row's amount; nOriginalAmount is kept as the
    ''' line's original amount, and with sSpecialType "PARTPAY" a smaller line is a part payment.
    ''' bPostOnAccount posts on account (quick posting account number sQuickPosting when given),
    ''' bToSupplier on the row's customer as supplier. The free text is sFreetext, or sAutoText.
    ''' </summary>
    Private Sub UpdateSpreads(ByVal iCol As Integer, ByVal lRow As Integer, ByVal nAmount As Double, ByVal nOriginalAmount As Double, Optional ByVal bPostOnAccount As Boolean = False, Optional ByVal sFreetext As String = "", Optional ByVal bToSupplier As Boolean = False, Optional ByVal bRestAmount As Boolean = False, Optional ByVal sSpecialType As String = "", Optional ByVal nDiscountAmount As Double = 0, Optional ByVal sQuickPosting As String = "", Optional ByVal sAutoText As String = "")
        Dim sInvoiceNo As String
        Dim sCustomerNo As String
        Dim sVendorNo As String
        Dim sGLAccount As String = ""
        Dim sMatchID As String
        Dim sCurrency As String
        Dim nPostAmount As Double
        Dim lCounter As Integer
        Dim iQuick As Integer

        If lRow < 0 Or lRow > gridERP.RowCount - 1 Then
            Exit Sub
        End If
        sInvoiceNo = ERPCell(lRow, lCol_InvoiceNo)
        sMatchID = ERPCell(lRow, lCol_MatchID)
        If EmptyString(sMatchID) Then
            sMatchID = sInvoiceNo
        End If

        ' A second click on a ticked row takes its line out of gridMatched again.
        If iCol = 0 And gridERP.Rows(lRow).Cells(0).Value = True And Not bPostOnAccount Then
            For lCounter = gridMatched.RowCount - 3 To 1 Step -1
                If CStr(gridMatched.Rows(lCounter).Cells(lColMatchedMatchID).Value) = sMatchID And Not EmptyString(sMatchID) Then
                    gridMatched.CurrentCell = gridMatched.Rows(lCounter).Cells(gridMatched.Columns.GetFirstColumn(System.Windows.Forms.DataGridViewElementStates.Visible).Index)
                    DeleteLineMatched()
                    Exit For
                End If
            Next lCounter
            gridERP.Rows(lRow).Cells(0).Value = False
            Exit Sub
        End If

        If Not bPostOnAccount And Not EmptyString(sInvoiceNo) Then
            If FindDuplicatesInsprMatched(sInvoiceNo) Then
                Exit Sub
            End If
        End If

        If bRestAmount Then
            nPostAmount = Math.Round(RestAmount(), 2)
        ElseIf nAmount <> 0 Then
            nPostAmount = nAmount
        ElseIf IsNumeric(gridERP.Rows(lRow).Cells(lCol_Amount).Value) And lCol_Amount > 1 Then
            nPostAmount = CDbl(gridERP.Rows(lRow).Cells(lCol_Amount).Value)
        End If

        sCustomerNo = ERPCell(lRow, lCol_CustomerNo)
        sVendorNo = ERPCell(lRow, lCol_VendorNo)
        If bToSupplier Then
            sVendorNo = sCustomerNo
            sCustomerNo = ""
        End If
        If bPostOnAccount And Not EmptyString(sQuickPosting) And Not vb_Utils.Array_IsEmpty(aQuickPostingAccounts) Then
            iQuick = Val(sQuickPosting) - 1
            If iQuick >= 0 And iQuick <= UBound(aQuickPostingAccounts, 2) Then
                sGLAccount = aQuickPostingAccounts(1, iQuick)
            End If
        End If
        sCurrency = ERPCell(lRow, lCol_Currency)
        If EmptyString(sCurrency) Then
            sCurrency = oPayment.MON_InvoiceCurrency
        End If
        If EmptyString(sFreetext) Then
            sFreetext = sAutoText
        End If

        UpdateSpreadsFromManualMenu(iCol, lRow, sSpecial, bPostOnAccount, ERPCell(lRow, lCol_ExternalClientNo), sCustomerNo, sVendorNo, sGLAccount, nPostAmount, nDiscountAmount, sInvoiceNo, sCurrency, ERPCell(lRow, lCol_ARName), sMatchID, ERPCell(lRow, lCol_aKontoID), ERPCell(lRow, lCol_MyField), sFreetext, ERPCell(lRow, lCol_MyField2), ERPCell(lRow, lCol_MyField3), ERPCell(lRow, lCol_Dim1), ERPCell(lRow, lCol_Dim2), ERPCell(lRow, lCol_Dim3), ERPCell(lRow, lCol_Dim4), ERPCell(lRow, lCol_Dim5), ERPCell(lRow, lCol_Dim6), ERPCell(lRow, lCol_Dim7), ERPCell(lRow, lCol_Dim8), ERPCell(lRow, lCol_Dim9), ERPCell(lRow, lCol_Dim10), "")

        ' UpdateSpreadsFromManualMenu added the line above the empty line and the total line.
        With gridMatched.Rows(gridMatched.RowCount - 3)
            .Cells(lColMatchedSorting).Value = "1"
            If nOriginalAmount <> 0 Then
                .Cells(lColMatchedOriginalAmount).Value = VB6.Format(nOriginalAmount, "##,##0.00")
            End If
            If sSpecialType = "PARTPAY" And Math.Abs(nPostAmount) < Math.Abs(nOriginalAmount) Then
                .Cells(lColMatchedPartlyMatched).Value = "P"
            End If
        End With
        gridERP_row = lRow

    End Sub

    ''' <summary>
    ''' Searches the ERP with the customer search (third-dimension slot 2 of aQueryArray) for the
    ''' payer of the payment shown. bShowResult shows the answers; bFromShowData is the quiet search
    ''' when a payment is shown, which leaves the focus and the message line alone.
    ''' </summary>
    Private Sub FindCustomer(Optional ByVal bShowResult As Boolean = True, Optional ByVal bFromShowData As Boolean = False)
        SeekInERP(2, Trim(Str(oPayment.MON_InvoiceAmount)), bShowResult, bFromShowData)
    End Sub

    ''' <summary>
    ''' Searches the ERP with the amount search (slot 1 of aQueryArray) for items of the amount not
    ''' yet matched, in hundredths as BB_Amount.
    ''' </summary>
    Private Sub FindAmount()
        SeekInERP(1, Trim(Str(Math.Round(RestAmount() * 100, 0))), True, False)
    End Sub

    ''' <summary>
    ''' Runs search iSeek of each connected ERP profile, with the payment's values, the free search
    ''' text as BB_MyText and sAmount as BB_Amount, and shows the answers in gridERP.
    ''' </summary>
    Private Sub SeekInERP(ByVal iSeek As Integer, ByVal sAmount As String, ByVal bShowResult As Boolean, ByVal bQuiet As Boolean)
        Dim iCounter As Integer
        Dim sSQL As String
        Dim bSearchMade As Boolean = False

        Try
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            bFilterIsOn = True
            For iCounter = 0 To iERPArrayIndex
                Select Case iCounter
                    Case 0
                        oERPDal = oERPDal1
                    Case 1
                        oERPDal = oERPDal2
                    Case 2
                        oERPDal = oERPDal3
                    Case 3
                        oERPDal = oERPDal4
                    Case Else
                        oERPDal = oERPDal5
                End Select
                If oERPDal Is Nothing Or UBound(aQueryArray, 3) < iSeek Then Continue For
                sSQL = aQueryArray(iCounter, 0, iSeek)
                If EmptyString(sSQL) Then Continue For
                If sSQL.ToUpper.Contains("NOT IN USE") Or sSQL.ToUpper.Contains("IKKE I BRUK") Then Continue For
                bFilterInUse = InStr(1, sSQL, "BBRET_Filter", CompareMethod.Text) > 0

                oERPDal.NameOfSearch = aQueryArray(iCounter, 4, iSeek)
                oERPDal.NameOfCompany = oBabelFile.VB_Profile.CompanyName
                oERPDal.CodeOfCompany = oBabelFile.VB_Profile.Custom1Value
                sSQL = Replace(sSQL, "BB_MyText", QuoteSQLValue(ToolbarMatchManual.Items(BtntxtFreeSeek).Text), , , CompareMethod.Text)
                sSQL = bb_utils.PrepareSQL(sSQL, oPayment, oClient.ClientNo, sAmount, "", oClient.Name)
                oERPDal.SQL = sSQL
                If Not oERPDal.Reader_Execute() Then
                    Throw New Exception(oERPDal.ErrorMessage)
                End If
                If oERPDal.Reader_HasRows Then
                    sprERP_Fill(False, bSearchMade)
                    bSearchMade = True
                Else
                    oERPDal.Reader_Close()
                End If
            Next iCounter

            If bSearchMade Then
                frameSeekResult.Visible = bShowResult
                If Not bQuiet Then
                    lblError.Text = ""
                End If
            Else
                gridERP.Rows.Clear()
                frameSeekResult.Visible = False
                FilterVisible(False)
                lblSeek.Text = LRS(60150)
                If Not bQuiet Then
                    lblError.Text = LRS(60150)
                End If
            End If
            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""
            Cursor.Current = System.Windows.Forms.Cursors.Default
            If bLoaded And bSearchMade And bShowResult And Not bQuiet Then
                gridERP.Focus()
            End If

        Catch ex As Exception
            Cursor.Current = System.Windows.Forms.Cursors.Default
            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""
            gridERP.Rows.Clear()
            MsgBox(LRS(15601) & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Posts what is still unmatched on account of the customer of the row right-clicked.
    ''' </summary>
    Private Sub mnuOnAccountgridERP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOnAccountgridERP.Click
        UpdateSpreads(lCol_Amount, gridERP_row, 0, 0, True, "", False, True, "", 0, "", "")
    End Sub

    ''' <summary>
    ''' Posts what is still unmatched on account of the row's customer as a supplier.
    ''' </summary>
    Private Sub mnuOnAccountVendorgridERP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOnAccountVendorgridERP.Click
        UpdateSpreads(lCol_Amount, gridERP_row, 0, 0, True, "", True, True, "", 0, "", "")
    End Sub

    ''' <summary>
    ''' Matches the row with the amount in its rest amount column (RESTBELØP), or with what is
    ''' still unmatched when the query has no such column.
    ''' </summary>
    Private Sub mnuRestbelopgridERP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRestbelopgridERP.Click
        If lCol_Restbelop > 1 And IsNumeric(gridERP.Rows(gridERP_row).Cells(lCol_Restbelop).Value) Then
            UpdateSpreads(lCol_Restbelop, gridERP_row, CDbl(gridERP.Rows(gridERP_row).Cells(lCol_Restbelop).Value), 0, False, "", False, False, "", 0, "", "")
        Else
            UpdateSpreads(lCol_Amount, gridERP_row, 0, 0, False, "", False, True, "", 0, "", "")
        End If
    End Sub

    ''' <summary>
    ''' The configured menu items of the right-click menu post by the manual menu line that has
    ''' the item's text.
    ''' </summary>
    Private Sub mnuManualItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuManualItem1.Click, mnuManualItem2.Click, mnuManualItem3.Click, mnuManualItem4.Click, mnuManualItem5.Click, mnuManualItem6.Click, mnuManualItem7.Click, mnuManualItem8.Click, mnuManualItem9.Click, mnuManualItem10.Click
        UpdateSpreadUseManualMenItemLine(CType(eventSender, System.Windows.Forms.ToolStripMenuItem).Text)
    End Sub

    Private Sub mnuFirst_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFirst.Click
        FirstItem()
    End Sub

    Private Sub mnuPrevious_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrevious.Click
        PreviousItem(True)
    End Sub

    Private Sub mnuNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNext.Click
        NextItem(True)
    End Sub

    Private Sub mnuLast_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuLast.Click
        LastItem()
    End Sub

    ''' <summary>
    ''' Takes the whole matching of the payment shown away, saves it unmatched and shows it anew.
    ''' </summary>
    Private Sub mnuNullifyMatching_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNullifyMatching.Click
        If oPayment Is Nothing Then
            Exit Sub
        End If
        If oPayment.MATCH_Undo() Then
            If EmptyString(oPayment.MATCH_HowMatched) Then
                oPayment.MATCH_HowMatched = LRS(60216, Environ("Username"), Nothing, Nothing)
            Else
                oPayment.MATCH_HowMatched = oPayment.MATCH_HowMatched & vbCrLf & LRS(60216, Environ("Username"), Nothing, Nothing)
            End If
            bActivePaymentIsMatched = False
            If oBabelFiles.MATCH_SavePayment() Then
                ShowData(True)
            Else
                lblError.Text = oBabelFiles.MATCH_ErrorText
            End If
        Else
            MsgBox(LRS(60171), MsgBoxStyle.Information)
        End If
    End Sub

    ''' <summary>
    ''' Remembers the row and column under the mouse, so the right-click menu acts on that row.
    ''' </summary>
    Private Sub gridERP_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles gridERP.CellMouseDown
        If e.RowIndex > -1 Then
            gridERP_row = e.RowIndex
            gridERP_col = e.ColumnIndex
            If e.Button = System.Windows.Forms.MouseButtons.Right And e.ColumnIndex > -1 Then
                gridERP.CurrentCell = gridERP.Rows(e.RowIndex).Cells(e.ColumnIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Space or Enter on a row of gridERP selects it, as a click in its tick column does.
    ''' </summary>
    Private Sub gridERP_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridERP.KeyUp
        If gridERP.CurrentRow Is Nothing Then
            Exit Sub
        End If
        If e.KeyCode = System.Windows.Forms.Keys.Space Or e.KeyCode = System.Windows.Forms.Keys.Return Then
            gridERP_row = gridERP.CurrentRow.Index
            gridERP_CellClick(gridERP, New System.Windows.Forms.DataGridViewCellEventArgs(0, gridERP.CurrentRow.Index))
            e.Handled = True
        End If
    End Sub

    Private Sub gridMatched_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridMatched.CellClick
        gridMatched_row = e.RowIndex
        gridMatched_col = e.ColumnIndex
    End Sub

    ''' <summary>
    ''' An entry typed into the empty line becomes a registered line (REG) with the payment's
    ''' currency, and a new empty line is added under it. The totals follow every edit, and a
    ''' balanced payment is matched at once when the setup jumps to the next.
    ''' </summary>
    Private Sub gridMatched_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridMatched.CellEndEdit
        Dim myRow As System.Windows.Forms.DataGridViewRow

        If e.RowIndex < 0 Or e.RowIndex > gridMatched.RowCount - 1 Then
            Exit Sub
        End If
        With gridMatched.Rows(e.RowIndex)
            If CStr(.Cells(0).Value) = "" And Not EmptyString(CStr(.Cells(e.ColumnIndex).Value)) Then
                .Cells(0).Value = "REG"
                If EmptyString(CStr(.Cells(lColMatchedCurrency).Value)) Then
                    .Cells(lColMatchedCurrency).Value = oPayment.MON_InvoiceCurrency
                End If
                myRow = New System.Windows.Forms.DataGridViewRow
                myRow.CreateCells(gridMatched)
                myRow.Cells(0).Value = ""
                sprMatched_Melt()
                gridMatched.Rows.Insert(gridMatched.RowCount - 1, myRow)
                sprMatched_Freeze()
            End If
            If e.ColumnIndex = lColMatchedAmountDebit Or e.ColumnIndex = lColMatchedAmountCredit Then
                If IsNumeric(.Cells(e.ColumnIndex).Value) Then
                    .Cells(e.ColumnIndex).Value = VB6.Format(CDbl(.Cells(e.ColumnIndex).Value), "##,##0.00")
                End If
            End If
        End With
        sprMatchedUpdateTotalLine()
        If bJumpToNextFromSetup And CStr(gridMatched.Rows(e.RowIndex).Cells(0).Value) = "REG" Then
            If System.Math.Abs(RestAmount()) < 0.001 Then
                MatchItem(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delete takes the line away, as the tool bar's Delete line does.
    ''' </summary>
    Private Sub gridMatched_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles gridMatched.KeyUp
        If e.KeyCode = System.Windows.Forms.Keys.Delete And Not gridMatched.IsCurrentCellInEditMode Then
            If Not gridMatched.CurrentRow Is Nothing Then
                DeleteLineMatched()
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Imports a file of the profile's first swap file setup and swaps its invoices into the
    ''' payment shown.
    ''' </summary>
    Private Sub cmdImportFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdImportFile.Click
        Dim aFilenameArray(0, 0) As String
        Dim lCounter As Integer = 0
        Dim oDialog As New System.Windows.Forms.OpenFileDialog

        If Not bSwapFilesExists Or oPayment Is Nothing Then
            Exit Sub
        End If
        oDialog.FileName = aSwapFilesArray(1, 0)
        If oDialog.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            aFilenameArray(0, 0) = oDialog.FileName
            If TreatSpecial.SwapFileChangeInvoiceInfo(aFilenameArray, oPayment, lCounter, Val(aSwapFilesArray(8, 0)), aSwapFilesArray(3, 0) = "True", sSpecial, True) Then
                If oBabelFiles.MATCH_SavePayment() Then
                    ShowData(True)
                Else
                    lblError.Text = oBabelFiles.MATCH_ErrorText
                End If
            End If
        End If
    End Sub

End Class
