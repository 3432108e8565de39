Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Data.SqlClient

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

#Region " Code concerning search"
    ''' <summary>
    ''' Runs the invoice search against each configured ERP data-access object (oERPDal1 to
    ''' oERPDal5, for indexes 0 to iERPArrayIndex) and fills gridERP with the rows found. The search
    ''' term is taken from the first non-empty source in this order: sPassedInvoice, the
    ''' invoice-seek box, the free-seek box, the selected notification text, the clipboard, and
    ''' finally the current invoice's InvoiceNo. On an exact search that returns one record, the
    ''' matching row can be picked and matched automatically. Any error or thrown exception jumps to
    ''' err_Renamed and ends the whole loop.
    ''' </summary>
    Private Sub FindInvoice(Optional ByRef sPassedInvoice As String = "")

        ' sPassedInvoice comes from frmPayment_Manual, where you can search invoice from the payment
        Dim sSearchString As String
        Dim iCounter As Integer
        Dim i As Integer
        Dim sTmp, sMatchString, sMyText, sInvoiceNo As String
        Dim bFoundInvoice, bFirstRound, bExactMatch, bTelnoFen, bQueryRun As Boolean
        Dim lRow As Integer
        Dim iHistoryDays As Integer

        ' Passed to sprERP_Fill. Later the reselect step compares it against "" and against the
        ' text "not unique", and only other values trigger a reselect.
        Dim sBestGuess As String = ""
        Dim bFound As Boolean = False
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Exceptions thrown below when Reader_Execute fails also land here, because unstructured
        ' error handling catches them.
        On Error GoTo err_Renamed

        'Added 21.01.2010
        ' Rewritten 06.08.2012
        bFilterIsOn = True
        ' Reset before the loop and set again for each query, depending on whether its template
        ' contains BBRET_Filter.
        bFilterInUse = False
        lblError.Text = "" '22.01.2019 Added
        bExactMatch = False
        ' sMyText is the placeholder token inside the SQL template that is replaced by the search
        ' term. Because Replace uses CompareMethod.Text, the token is found regardless of its
        ' case.
        If sSpecial = "TELNOFEN" Or sSpecial = "GARTEVO" Or sSpecial = "KN" Or _
            sSpecial = "NORSK_FENRATIA" Then
            sMyText = "BB_MyText"
        Else
            sMyText = "BB_InvoiceIdentifier"
        End If

        ' 22.07.2016 - If paste-value in invoiceNo-search-box
        Dim sClipBoardInvoiceNo As String = Trim(My.Computer.Clipboard.GetText())
        ' This exact literal text is treated as an empty clipboard, so it is never used as a
        ' search term.
        If sClipBoardInvoiceNo = "Clipboard.GetText" Then
            sClipBoardInvoiceNo = ""
        End If

        ' Stays True until some data-access object returns rows. It is passed to sprERP_Fill as
        ' Not bFirstRound, and the empty-result reset below only runs while it is still True.
        bFirstRound = True
        ' iCounter indexes both the first dimension of aQueryArray and the oERPDal1..oERPDal5
        ' choice below, so only indexes 0 to 4 map to a data-access object.
        For iCounter = 0 To iERPArrayIndex

            ' 20.01.2010 - moved to here
            bFilterIsOn = True
            ' Must set DAL-file based on ERPArrayIndex

            If iCounter = 0 Then
                ' Points the shared oERPDal at the object for this index, or at Nothing so that
                ' the index is skipped by the checks below.
                If Not oERPDal1 Is Nothing Then
                    oERPDal = oERPDal1
                Else
                    oERPDal = Nothing
                End If

            ElseIf iCounter = 1 Then
                If Not oERPDal2 Is Nothing Then
                    oERPDal = oERPDal2
                Else
                    oERPDal = Nothing
                End If

            ElseIf iCounter = 2 Then
                If Not oERPDal3 Is Nothing Then
                    oERPDal = oERPDal3
                Else
                    oERPDal = Nothing
                End If

            ElseIf iCounter = 3 Then
                If Not oERPDal4 Is Nothing Then
                    oERPDal = oERPDal4
                Else
                    oERPDal = Nothing
                End If

            ElseIf iCounter = 4 Then
                If Not oERPDal5 Is Nothing Then
                    oERPDal = oERPDal5
                Else
                    oERPDal = Nothing
                End If

            End If

            If Not oERPDal Is Nothing Then
                ' Element (iCounter, 4, 3) is given to the data-access object as the search name,
                ' together with the profile's company name and Custom1Value.
                oERPDal.NameOfSearch = aQueryArray(iCounter, 4, 3)
                oERPDal.NameOfCompany = oBabelFile.VB_Profile.CompanyName
                oERPDal.CodeOfCompany = oBabelFile.VB_Profile.Custom1Value
            End If

            If Not oERPDal Is Nothing Then
                ' Element (iCounter, 0, 3) is the SQL template and (iCounter, 2, 3) is a
                ' special-match marker. The query runs only when the marker is blank; otherwise
                ' the error box near the end of the loop is shown.
                sSearchString = aQueryArray(iCounter, 0, 3)
                sTmp = Trim(UCase(aQueryArray(iCounter, 2, 3)))
                If sTmp = "" Then
                    ' Templates marked "NOT IN USE" or "IKKE I BRUK", in any case because of
                    ' ToUpper, are skipped silently for this data-access object.
                    If Not sSearchString.ToUpper.Contains("NOT IN USE") And Not sSearchString.ToUpper.Contains("IKKE I BRUK") Then

                        bQueryRun = False
                        ' A query runs only when at least one search-term source is non-empty, or
                        ' for GARRALIX. Without a term, the Else branch further down clears the
                        ' grid and hides the results for this data-access object.
                        If Len(oPayment.Invoices(lRealInvoiceCounter).InvoiceNo) > 0 Or Len(ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text) > 0 Or Len(txtNotification.SelectedText) > 0 Or Len(ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text) > 0 Or Len(sClipBoardInvoiceNo) > 0 Or Len(sPassedInvoice) > 0 Or sSpecial = "GARRALIX" Then
                            bQueryRun = True

                            sSearchString = aQueryArray(iCounter, 0, 3)
                            ' The case-insensitive InStr check sets bFilterInUse for each template
                            ' on its own, so the last template that runs decides its final value.
                            If InStr(1, sSearchString, "BBRET_Filter", CompareMethod.Text) > 0 Then
                                bFilterInUse = True
                            Else
                                bFilterInUse = False
                            End If

                            ' if the search comes from Payment_Manual (Lookup Invoice)
                            If Not EmptyString(sPassedInvoice) Then
                                ' Single quotes are doubled so the term stays inside its SQL
                                ' string literal; for example O'Hara becomes O''Hara.
                                sSearchString = Replace(sSearchString, sMyText, Replace(Trim(sPassedInvoice), "'", "''"), , , CompareMethod.Text)
                                sInvoiceNo = Trim(sPassedInvoice)
                            ElseIf Len(ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text) > 0 Then
                                sMatchString = ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text
                                ' 06.08.2012 Added next line
                                sInvoiceNo = Trim(ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text)
                                sSearchString = Replace(sSearchString, sMyText, Replace(Trim(ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text), "'", "''"), , , CompareMethod.Text)
                                ' Only a search from the invoice-seek box counts as exact. The
                                ' flag is never reset inside the loop, so it also applies to every
                                ' later data-access object.
                                bExactMatch = True
                                If InStr(1, sSearchString, "BBRET_Red", CompareMethod.Text) > 0 Then
                                    ' bTelnoFen is set when the template contains BBRET_Red, and
                                    ' is never cleared here. In the autoselect step, it refuses
                                    ' rows whose colour cell has the tooltip LRS(61009).
                                    bTelnoFen = True
                                End If
                            ElseIf Len(ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text) > 0 Then
                                ' Added special code for SOLVETRO_Innbetalinger in wich all numeric values will be searched for,
                                ' and reprsented at once
                                If sSpecial = "SOLVETRO_INNBETALINGER" Then
                                    ' For SOLVETRO_INNBETALINGER, the free-seek box itself is
                                    ' overwritten with digits only, unless the template contains
                                    ' "invoices,". Later data-access objects therefore see the
                                    ' stripped text too.
                                    If InStr(sSearchString, "invoices,") = 0 Then
                                        ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text = KeepNumericsOnly(ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text)
                                    End If
                                End If
                                sSearchString = Replace(sSearchString, sMyText, Replace(Trim(ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text), "'", "''"), , , CompareMethod.Text)
                                sInvoiceNo = Trim(ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text)
                                ' 05.12.2013 - Text was not deselected. Done here:
                                txtNotification.SelectionLength = 0
                            ElseIf Len(txtNotification.SelectedText) > 0 Then
                                ' For GARNOTO, the selected text becomes the case number, and the
                                ' template is not edited here. The template goes unchanged to
                                ' K90_Search.
                                If sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY" Then
                                    sInvoiceNo = Trim(txtNotification.SelectedText)
                                    txtNotification.SelectionLength = 0
                                Else
                                    ' In this branch sInvoiceNo is not set, so it keeps any value
                                    ' from an earlier data-access object.
                                    sSearchString = Replace(sSearchString, sMyText, Replace(Trim(txtNotification.SelectedText), "'", "''"), , , CompareMethod.Text)
                                    txtNotification.SelectionLength = 0
                                End If
                            ElseIf Len(sClipBoardInvoiceNo) > 0 Then
                                sSearchString = Replace(sSearchString, sMyText, Replace(Trim(sClipBoardInvoiceNo), "'", "''"), , , CompareMethod.Text)
                                sInvoiceNo = Trim(sClipBoardInvoiceNo)
                                ' 05.12.2013 - Text was not deselected. Done here:
                                txtNotification.SelectionLength = 0
                            Else
                                ' This is the fallback term: the current invoice number, used
                                ' untrimmed, unlike the other sources.
                                sSearchString = Replace(sSearchString, sMyText, Replace(oPayment.Invoices(lRealInvoiceCounter).InvoiceNo, "'", "''"), , , CompareMethod.Text)
                                sInvoiceNo = oPayment.Invoices(lRealInvoiceCounter).InvoiceNo
                            End If

                            ' 26.08.2016 replace HistoryDaysParameter
                            If Not txtHistoryDays Is Nothing Then
                                ' The days value replaces BB_HistoryDays only when the box parses
                                ' as an integer, and it is written in invariant form (for example
                                ' "30"). Non-numeric text leaves the placeholder in the SQL.
                                If txtHistoryDays.Text.Length <> 0 And sSearchString.IndexOf("BB_HistoryDays", 1) > 0 Then
                                    If Integer.TryParse(txtHistoryDays.Text.Trim(), iHistoryDays) Then
                                        sSearchString = Replace(sSearchString, "BB_HistoryDays", iHistoryDays.ToString(System.Globalization.CultureInfo.InvariantCulture), , , CompareMethod.Text)
                                    End If
                                End If
                            End If
                            If sSpecial = "VISMA_COLLECTORS" Then
                                ' For VISMA_COLLECTORS, the BB_CollectorClients placeholder is
                                ' replaced by the list held in sVismaCollectorsPossibleClients.
                                sSearchString = Replace(sSearchString, "BB_CollectorClients", sVismaCollectorsPossibleClients, , , CompareMethod.Text)
                            End If
                            ' 14.08.2017 - Added special for Garnoto Inkasso
                            If sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY" Then
                                ' Slashes are removed from the case number, so "1234/5" becomes
                                ' "12345". It is sent as "Saksnr=12345" to K90_Search along with
                                ' the template, amount, data-access object and trimmed
                                ' Custom1Value. No Reader_Execute is called on this path, so the
                                ' HasRows check reads whatever state the data-access object has
                                ' after that call.
                                sInvoiceNo = Replace(sInvoiceNo, "/", "")

                                AutoMatch.K90_Search("Saksnr=" & sInvoiceNo, sSearchString, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim())

                                ' others
                            ElseIf sSpecial = "SG FINANS" Then
                                ' 13.08.2019 - Check if ClientManagerBranch shall be used
                                If Me.chkSGRegion.CheckState = CheckState.Checked Then
                                    ' The placeholder is replaced together with its quotes, so the
                                    ' SQL compares against the AD.ClientManagerBranch column
                                    ' instead of a string literal.
                                    sSearchString = Replace(sSearchString, "'BB_ClientNo'", "AD.ClientManagerBranch", , , CompareMethod.Text)
                                End If

                                ' 13.08.2019 - Check if Kundenr is to be used
                                sMatchString = txtSGCustomerNo.Text
                                ' With no customer number, the clause is removed only when the
                                ' template contains exactly this text (case-insensitive). Any
                                ' other spelling of the clause stays in the SQL.
                                If EmptyString(sMatchString) Then
                                    ' 30.09.2019 - replace the trailing JOIN
                                    sSearchString = Replace(sSearchString, "AND AD.ClientNumber = RIGHT('0000000' + 'BB_CustomerNo',7)", "", , , CompareMethod.Text)

                                    sMatchString = ""
                                Else
                                    sMatchString = Trim(Me.txtSGCustomerNo.Text)
                                End If

                                ' Str puts a leading space before positive numbers and always uses
                                ' "." as the decimal separator, so Trim turns 1234.5 into
                                ' "1234.5".
                                sSearchString = PrepareSQL(sSearchString, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)), sMatchString, oClient.Name)
                                oERPDal.SQL = sSearchString
                                ' A failed execute becomes an exception carrying the data-access
                                ' object's ErrorMessage, which err_Renamed shows after LRS(15601).
                                If Not oERPDal.Reader_Execute() Then
                                    Throw New Exception(oERPDal.ErrorMessage)
                                End If

                            Else

                                ' All other profiles pass an empty customer number to PrepareSQL.
                                sSearchString = PrepareSQL(sSearchString, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)), "", oClient.Name)
                                oERPDal.SQL = sSearchString
                                If Not oERPDal.Reader_Execute() Then
                                    Throw New Exception(oERPDal.ErrorMessage)
                                End If

                            End If
                        End If

                        ' AndAlso keeps the reader from being touched when no query ran. An exact
                        ' search that already has rows in gridERP uses sprERP_Fill(True, True, …);
                        ' other searches pass Not bFirstRound as the second argument.
                        If bQueryRun AndAlso oERPDal.Reader_HasRows Then
                            ' 06.08.2012 added next line. 06.08.2012 sInvoiceNo
                            If sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY" Then
                                sprERP_Fill(False, False, "")
                            Else
                                If bExactMatch = True And gridERP.RowCount > 0 Then
                                    sprERP_Fill(True, True, sBestGuess)
                                Else
                                    sprERP_Fill(False, Not bFirstRound, sBestGuess)
                                End If
                            End If
                            ' Once any data-access object returns rows, later empty results no
                            ' longer clear the grid.
                            bFirstRound = False

                            ' 31.08.2017 - additional test for Garnoto
                            If (sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY") And sInvoiceNo = "99999999" Then
                                MsgBox("Da ser det ut som om dere skal teste ny kode for å hindre postering av saksnummer 0/")

                                If bOneRecord Then
                                    MsgBox("bOneRecord = True, det er korrekt.")
                                    If gridERP.Rows(0).Cells(lCol_InvoiceNo).Value = "0/" Then
                                        MsgBox("Fakturanummer er satt til 0/ og vi er kommet dit vi vil. Sannsynligvis går dette bra, men vi får se.")
                                        bOneRecord = False
                                        bExactMatch = False
                                        lblError.Text = LRS(60106)
                                        lblSeek.Text = LRS(60150)
                                        FilterVisible((False))
                                        gridERP.Rows.Clear()
                                        frameSeekResult.Visible = False

                                    Else
                                        MsgBox("Saksnummer var satt til noe annet enn forventet. Meldi til Ola at fakturanummer er satt til: " & gridERP.Rows(0).Cells(lCol_InvoiceNo).Value)

                                    End If
                                Else
                                    MsgBox("bOneRecord = False, og allerede der blei det feil gett.")
                                End If
                            End If

                            ' Autoselect
                            If bExactMatch And bOneRecord Then
                                ' Only if one record
                                bFoundInvoice = False
                                ' Autoselect runs only for an exact search where bOneRecord is
                                ' set. A row qualifies when its invoice cell equals sInvoiceNo;
                                ' for GARNOTO every row qualifies.
                                For lRow = 0 To gridERP.RowCount - 1
                                    If gridERP.Rows(lRow).Cells(lCol_InvoiceNo).Value = sInvoiceNo Or sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY" Then
                                        bFoundInvoice = True
                                        ' Column 0 must be False, or bThisIsRenlabex must be set,
                                        ' before the row is added with UpdateSpreads. Otherwise
                                        ' the code only beeps.
                                        If gridERP.Rows(lRow).Cells(0).Value = False Or bThisIsRenlabex Then
                                            ' With bTelnoFen set, a row whose colour tooltip
                                            ' equals LRS(61009) is refused with a message instead
                                            ' of being added.
                                            If bTelnoFen And gridERP.Rows(lRow).Cells(lCol_Color).ToolTipText = LRS(61009) Then
                                                Beep()
                                                ' 31.08.2017 - Added this If & the next lines
                                                If sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY" Then
                                                    MsgBox("Du kan ikke postere mot en anonymisert sak.", MsgBoxStyle.Information, LRS(61011))
                                                Else
                                                    MsgBox(LRS(61010), MsgBoxStyle.Information, LRS(61011))
                                                End If
                                            Else
                                                UpdateSpreads(0, lRow, 0, 0)
                                                If bJumpToNextFromSetup Then
                                                    ' The tolerance absorbs floating-point rounding. For
                                                    ' example, a debit of 100.00 against a credit of
                                                    ' 99.9995 differs by 0.0005 and counts as balanced,
                                                    ' so MatchItem is tried; success leaves the loop.
                                                    If System.Math.Abs(TotalDebit() - TotalCredit()) < 0.001 Then
                                                        If MatchItem() Then Exit For
                                                    End If
                                                End If
                                            End If
                                        Else
                                            Beep()
                                        End If
                                    End If
                                Next lRow
                                ' When no row qualified, the same SQL is executed again and the
                                ' grid refilled with (False, False, ""), and the rows are searched
                                ' a second time. In this second pass only the invoice number
                                ' matches, with no GARNOTO wildcard and no Renlabex exception.
                                If Not bFoundInvoice Then
                                    ' 15.01.2018 Added next line.
                                    oERPDal.SQL = sSearchString
                                    If Not oERPDal.Reader_Execute() Then
                                        Throw New Exception(oERPDal.ErrorMessage)
                                    End If
                                    sprERP_Fill(False, False, "")
                                    ' end fix
                                    ' 18.08.2017 - B:
                                    For lRow = 0 To gridERP.RowCount - 1
                                        If gridERP.Rows(lRow).Cells(lCol_InvoiceNo).Value = sInvoiceNo Then
                                            bFoundInvoice = True
                                            If gridERP.Rows(lRow).Cells(0).Value = False Then
                                                If bTelnoFen And gridERP.Rows(lRow).Cells(lCol_Color).ToolTipText = LRS(61009) Then
                                                    Beep()
                                                    If sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY" Then
                                                        MsgBox("Du kan ikke postere mot en anonymisert sak.", MsgBoxStyle.Information, LRS(61011))
                                                    Else
                                                        MsgBox(LRS(61010), MsgBoxStyle.Information, LRS(61011))
                                                    End If
                                                Else
                                                    UpdateSpreads(0, lRow, 0, 0)
                                                    If bJumpToNextFromSetup Then
                                                        If System.Math.Abs(TotalDebit() - TotalCredit()) < 0.001 Then
                                                            If MatchItem() Then Exit For
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                Beep()
                                            End If
                                        End If
                                    Next lRow
                                End If
                            Else
                                ' 13.01.2017
                                If bExactMatch And Not bOneRecord Then
                                    ' 15.02.2018
                                    oERPDal.SQL = sSearchString
                                    ' An exact search that returns several records is executed
                                    ' again and shown with sprERP_Fill(False, False, ""), and no
                                    ' row is picked automatically.
                                    If Not oERPDal.Reader_Execute() Then
                                        Throw New Exception(oERPDal.ErrorMessage)
                                    End If
                                    sprERP_Fill(False, False, "")
                                Else
                                    lblSeek.Text = ""
                                    lblError.Text = ""
                                    ' The code looks for the first index i in the third dimension
                                    ' of aQueryArray where element (0, BtnSave, i) is "True".
                                    ' bFound guards against the loop running past UBound.
                                    ' FreeSearch then receives i - 3 (for example, 2 when i is 5),
                                    ' and the first row whose invoice equals sInvoiceNo is
                                    ' selected.
                                    If sBestGuess <> "" And sBestGuess <> "not unique" Then
                                        bFound = False
                                        ' Do we find SaveText, and if we do, do we have BestGuessSavedItem chosen?
                                        ' Then reselect
                                        For i = 0 To UBound(Me.aQueryArray, 3)
                                            If Me.aQueryArray(0, BtnSave, i) = "True" Then
                                                bFound = True
                                                Exit For
                                            End If
                                        Next i
                                        If bFound Then
                                            FreeSearch(i - 3, "", sBestGuess)
                                            With gridERP
                                                .ClearSelection()
                                                For lRow = 0 To .RowCount - 1
                                                    If .Rows(lRow).Cells(lCol_InvoiceNo).Value = sInvoiceNo Then
                                                        .Rows(lRow).Selected = True
                                                        Exit For
                                                    End If
                                                Next lRow
                                            End With
                                        End If
                                    End If
                                End If
                            End If

                        Else
                            ' for RENNOREN we must try several searchstrings
                            '###########################################
                            If sSpecial = "RENNOREN" Then
                                ' When an exact RENNOREN search finds nothing, the code tries the
                                ' alternative template at (iCounter, 0, 7), always using BB_MyText
                                ' as the placeholder. It rebuilds the grid with sprERP_Construct
                                ' before filling.
                                If bExactMatch = True Then
                                    sSearchString = aQueryArray(iCounter, 0, 7)
                                    sMatchString = ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text
                                    ' 06.08.2012 Added next line
                                    sInvoiceNo = Trim(ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text)
                                    sSearchString = Replace(sSearchString, "BB_MyText", Replace(Trim(ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text), "'", "''"), , , CompareMethod.Text)

                                    oERPDal.SQL = sSearchString
                                    If Not oERPDal.Reader_Execute() Then
                                        Throw New Exception(oERPDal.ErrorMessage)
                                    End If
                                    sprERP_Construct()

                                    If oERPDal.Reader_HasRows Then
                                        sprERP_Fill(False, True, "")
                                        bFirstRound = False
                                    End If

                                    bFoundInvoice = False
                                    For lRow = 0 To gridERP.RowCount - 1
                                        ' In this layout the invoice number is read one column to
                                        ' the right of lCol_InvoiceNo.
                                        If gridERP.Rows(lRow).Cells(lCol_InvoiceNo + 1).Value = sInvoiceNo Then
                                            bFoundInvoice = True
                                            If gridERP.Rows(lRow).Cells(0).Value = False Then
                                                UpdateSpreads(0, lRow, 0, 0)
                                                If bJumpToNextFromSetup Then
                                                    If System.Math.Abs(TotalDebit() - TotalCredit()) < 0.001 Then
                                                        If MatchItem() Then Exit For
                                                    End If
                                                End If
                                            Else
                                                Beep()
                                            End If
                                        End If

                                    Next lRow
                                End If
                            End If

                            ' Empty
                            If bFirstRound = True Then
                                ' This runs only while no data-access object has returned rows
                                ' yet. A non-exact search rebuilds and empties the grid and hides
                                ' the results, while an exact search only beeps and leaves the
                                ' grid as it is. A later data-access object can still fill the
                                ' grid.
                                If bExactMatch = False Then

                                    sprERP_Construct()
                                    gridERP.Rows.Clear()

                                    lblSeek.Text = LRS(60150)
                                    lblError.Text = LRS(60150) 'Added 09.01.2007
                                    FilterVisible((False))
                                    frameSeekResult.Visible = False
                                Else
                                    Beep()
                                End If
                            End If
                        End If
                    Else
                        ' There was no search term, so the results are cleared and hidden, with
                        ' LRS(60106) shown as the error.
                        lblError.Text = LRS(60106)
                        lblSeek.Text = LRS(60150)
                        FilterVisible((False))
                        gridERP.Rows.Clear()
                        frameSeekResult.Visible = False
                    End If
                Else
                    ' Reached when the special-match marker is not blank.
                    MsgBox("FindInvoice: Error in SpecialMatch " & Trim(UCase(aQueryArray(iCounter, 2, 1))), MsgBoxStyle.Exclamation)
                End If
            End If

        Next iCounter

        ' Both search boxes are cleared after the last data-access object. The clipboard is not
        ' cleared, so the next search with empty boxes and no selection uses the clipboard text
        ' again before falling back to the invoice number.
        ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text = ""
        ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text = ""
        Cursor.Current = System.Windows.Forms.Cursors.Default

        ' After an exact search, focus returns to the invoice box, ready for the next number.
        ' Otherwise focus goes to the grid, if it is enabled and the result frame is showing.
        If bLoaded And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Enabled And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Visible And bExactMatch Then
            ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Select()
        Else
            If bLoaded And gridERP.Enabled = True And frameSeekResult.Visible Then
                gridERP.Focus()
            End If
        End If

        Exit Sub
' There is no Resume, so the remaining data-access objects are skipped. Cursor, search boxes and
' grid are reset before the error is shown.
err_Renamed:
        Cursor.Current = System.Windows.Forms.Cursors.Default

        ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text = ""
        ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text = ""
        gridERP.Rows.Clear()
        MsgBox(LRS(15601) & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)

    End Sub
    ''' <summary>
    ''' Returns True when sInvoice already appears in gridMatched and the user declines to add it
    ''' again. The scan covers rows 0 to RowCount - 3, so the last two rows are never checked; with
    ''' RowCount 5, rows 0 to 2 are checked, and with 2 or fewer rows nothing is.
    ''' </summary>
    Private Function FindDuplicatesInsprMatched(ByRef sInvoice As String) As Boolean
        Dim bDuplicate As Boolean
        Dim lLoopRow As Integer '- For next

        ' loop through grid
        With gridMatched
            For lLoopRow = 0 To .RowCount - 3
                If .Rows(lLoopRow).Cells(lColMatchedInvoice).Value = sInvoice Then
                    bDuplicate = True
                    Exit For
                End If
            Next
        End With

        ' turns off duplicate invoicings for Evdarel - they already have duplicate
        ' rows for several costs on the same invoice
        If sSpecial = "EVDAREL" Then
            ' For EVDAREL the result is always False, whatever the scan found.
            bDuplicate = False
        Else
            If bDuplicate Then
                ' DefaultButton2 makes No the default, so pressing Enter keeps the invoice flagged
                ' as a duplicate; only Yes clears the flag.
                If MsgBox(sInvoice & " " & LRS(61007), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "PelnoVik") = MsgBoxResult.Yes Then
                    bDuplicate = False
                End If
            End If
        End If

        FindDuplicatesInsprMatched = bDuplicate
    End Function

#End Region

End Class
