' Applies a configured manual menu entry to the manual matching form by turning it into one or
' more rows in gridMatched. UpdateSpreadUseManualMenItemLine reads the entry's settings from the
' ManualMenuItem table and may ask the user for an amount. It can also fill placeholders in a
' lookup SQL from the selected gridERP row and run that SQL against the ERP database. It then
' walks the entry's line definitions; each column of the three-dimensional array becomes one
' posting line, built from fixed values, the ERP grid, the payment, the lookup record or the
' current debit/credit balance. Each finished line goes to UpdateSpreadsFromManualMenu, which
' inserts a row above the last two rows of gridMatched, fills the columns that exist and have
' values, and refreshes the total line.
Imports valdeNia
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    'Runtime variables


    'XNET 24.01.2014
    'XNET - end

    'XokNET 06.05.2011 added next Private Sub
    Private Sub UpdateSpreadUseManualMenItemLine(ByVal sManualItemText As String)

        ' Never assigned, so RetrieveManualMenuItemLine below receives its default value False.
        Dim i As Boolean
        Dim sSQL As String
        Dim sBB_SQL As String
        Dim sAskFor As String
        Dim sAskForDefaultValue As String
        Dim sMatchCustomerNo As String
        Dim sMenuSpecial As String
        Dim sExternalClientNo As String
        Dim sCustomerNo As String
        Dim sVendorNo As String
        Dim nAmount As Double
        Dim nTotalDebit As Double
        Dim nTotalCredit As Double
        Dim sDiscountAmount As String
        Dim nDiscountAmount As Double
        Dim sInvoiceNo As String
        Dim sMatchID As String
        Dim saKontoID As String
        Dim sMyField As String
        Dim sCurrency As String
        Dim sName As String
        Dim sTmp As String
        Dim Dim1 As String
        Dim Dim2 As String
        Dim Dim3 As String
        Dim Dim4 As String
        Dim Dim5 As String
        Dim Dim6 As String
        Dim Dim7 As String
        Dim Dim8 As String
        Dim Dim9 As String
        Dim Dim10 As String
        Dim Freetext As String
        Dim MyField As String
        Dim MyField2 As String
        Dim MyField3 As String
        Dim nInputBoxAmount As Double
        Dim sInputValue As String
        Dim lRow As Integer
        Dim lCol As Integer
        Dim lCounter As Integer
        Dim lCounter2 As Integer
        Dim lNumberOfMatches As Integer
        Dim sOutput As String
        Dim nLengthOfOutPut As Integer
        Dim sTmpString As String
        Dim sFreeText As String
        Dim sSpreadFreeText As String
        Dim sBackPaymentAccount As String
        Dim bBackPayment As Boolean
        Dim bAmountChanged As Boolean
        Dim bMATCH_SQLOK As Boolean
        Dim sMATCH_SQL As String
        ' Both readers start as Nothing so the cleanup blocks in Catch and after the Try can tell
        ' which connections were actually opened.
        Dim rs As DAL = Nothing
        Dim rstMatch As DAL = Nothing
        Dim sThisMatchCustomerNo As String
        Dim dSpreadAmount As Double
        Dim bPostOnAccount As Boolean

        Try

            'Retrieve the neccesary number of ManualMenuItemLines
            aManualMenuItemLine = bb_utils.RetrieveManualMenuItemLine(Me.oBabelFile.VB_Profile.Company_ID, i, sManualItemText)

            'Get the totals
            nTotalDebit = TotalDebit()
            ' The two totals feed both the BB_Amount default for the input prompt and the
            ' balancing amount used by AmountCredit/AmountDebit lines when no amount is typed.
            nTotalCredit = TotalCredit()

            'Initate all variables
            sMATCH_SQL = String.Empty
            sMenuSpecial = String.Empty
            bMATCH_SQLOK = False
            If Not rs Is Nothing Then
                rs.Close()
                rs = Nothing
            End If

            'Connect to the database
            rs = New DAL
            ' The menu entry's configuration is read from the BBDB connection, while the lookup
            ' SQL further down runs on a separate ERPDB connection.
            rs.TypeOfDB = DAL.DatabaseType.BBDB
            If Not rs.ConnectToDB() Then
                Throw New Exception(rs.ErrorMessage)
            End If

            'Run the statement
            bBackPayment = False
            ' QOrder comes from the first two characters of the menu text, e.g. "03 Fee" gives
            ' "03", Val gives 3, and the query uses QOrder = 3. Menu text shorter than two
            ' characters makes Substring throw.
            sSQL = "SELECT BB_SQL, Special, AskFor, AskForDefaultValue, BackPayment FROM ManualMenuItem WHERE Company_ID = " & CStr(oPayment.VB_Profile.Company_ID) & " AND QOrder = " & CInt(Val(sManualItemText.Substring(0, 2).Trim)).ToString
            rs.SQL = sSQL
            If rs.Reader_Execute Then
                If rs.Reader_HasRows Then
                    ' If several rows match, each pass overwrites the settings, so the last row
                    ' read wins.
                    Do While rs.Reader_ReadRecord
                        sMATCH_SQL = rs.Reader_GetString("BB_SQL", True)
                        sMenuSpecial = rs.Reader_GetString("Special", True)
                        sAskFor = rs.Reader_GetString("AskFor", True)
                        sAskForDefaultValue = rs.Reader_GetString("AskForDefaultValue", True)
                        bBackPayment = CBool(rs.Reader_GetString("BackPayment", True))

                        ' BB_Amount as default becomes the absolute balance, e.g. debit 1500 and
                        ' credit 1200 give "300", and 1200 against 1500 gives "300" as well.
                        If sAskForDefaultValue = "BB_Amount" Then
                            sAskForDefaultValue = CStr(Math.Abs(nTotalDebit - nTotalCredit))
                        End If

                    Loop
                End If
            Else
                ' The localized text from LRSCommon(45002) is prefixed to the DAL error, and the
                ' Catch block below closes the connection.
                Throw New Exception(LRSCommon(45002) & rs.ErrorMessage)
            End If
            If Not rs Is Nothing Then
                rs.Close()
                rs = Nothing
            End If

            'AskForInput
            nInputBoxAmount = 0
            ' The prompt appears only when AskFor contains BB_Amount, in any letter case.
            If sAskFor.IndexOf("BB_Amount", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then

                ' An empty result, whether from Cancel or an empty entry, leaves nInputBoxAmount
                ' at 0, and the amount lines then fall back to the debit/credit balance.
                sInputValue = InputBox(LRS(62071), , sAskForDefaultValue, -1, -1)
                If sInputValue = "" Then
                    ' Cancel pushed
                Else
                    ' The converted value is divided by 100 to get the amount used below.
                    nInputBoxAmount = ConvertToAmount(sInputValue, " ", ",.", True) / 100
                End If

            End If

            ' BB_SQL holds a name that GetSQLFromName turns into the statement text; an empty
            ' result skips the lookup, and bMATCH_SQLOK stays False.
            If Not EmptyString(sMATCH_SQL) Then
                sMATCH_SQL = bb_utils.GetSQLFromName(oPayment.VB_Profile.Company_ID, sMATCH_SQL, oClient.DBProfile_ID, 5)

                If Not EmptyString(sMATCH_SQL) Then
                    'The special code has been retrieved / created
                    'Variables to send inn can be
                    '***** Handling of customer/supplier/paymentnumbers
                    'Customerno
                    'InvoiceNo
                    'MatchID
                    'My own field
                    '***** Handles replacement of clients Codeword with value
                    'KONTOUTTRYKKETERM(aKontoutskriftTerm)
                    'KONTOUTTRYKKETVALUTASEK(aKontoutskriftValutaSek)
                    '***** Handles replacement of payments ToOwnAccount with value
                    'PAYMENT_TOOWNACCOUNT
                    'PAYMENT_TOOWNACCOUNTEXPENSE
                    'TOOWNACCOUNT(aTilEgenkonto)
                    'TOOWNACCOUNTEXPENSE(aTilEgenkontoKostbrytning)
                    '***** Handles replacement of payments MySelf with value
                    'CODEWORD(aKodeord)
                    '***** Handles replacement of clients ClientNo with value

                    If sMATCH_SQL.IndexOf("BB_CustomerNo", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        'Check if you must replace the customerno
                        If lCol_CustomerNo > 0 Then
                            ' The customer number is not put into the SQL here; it is handed to
                            ' PrepareSQL as sThisMatchCustomerNo, which stays empty when the
                            ' placeholder or the grid column is absent.
                            sThisMatchCustomerNo = CStr(gridERP.Rows(gridERP_row).Cells(lCol_CustomerNo).Value)
                        Else
                            sThisMatchCustomerNo = ""
                        End If
                    Else
                        sThisMatchCustomerNo = ""
                    End If

                    If sMATCH_SQL.IndexOf("BB_InvoiceIdentifier", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        'Check if you must replace the invoiceno
                        If lCol_InvoiceNo > 0 Then
                            ' Replace with start 1, count -1 and CompareMethod.Text swaps every
                            ' occurrence regardless of case. QuoteSQLValue only doubles single
                            ' quotes, so the stored SQL must supply the quotes around the
                            ' placeholder.
                            sMATCH_SQL = Replace(sMATCH_SQL, "BB_InvoiceIdentifier", QuoteSQLValue(CStr(gridERP.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value)), 1, -1, CompareMethod.Text)
                        Else
                            ' When the grid has no such column, the placeholder stays in the SQL
                            ' and only the payment's MATCH_InvoiceNumber is cleared; the same
                            ' pattern repeats for BB_MatchID and BB_MyField.
                            oPayment.MATCH_InvoiceNumber = ""
                        End If
                    Else
                        oPayment.MATCH_InvoiceNumber = ""
                    End If

                    If sMATCH_SQL.IndexOf("BB_MatchID", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        'Check if you must replace the MatchID
                        If lCol_MatchID > 0 Then
                            sMATCH_SQL = Replace(sMATCH_SQL, "BB_MatchID", QuoteSQLValue(CStr(gridERP.Rows(gridERP_row).Cells(lCol_MatchID).Value)), 1, -1, CompareMethod.Text)
                        Else
                            oPayment.MATCH_InvoiceNumber = ""
                        End If
                    Else
                        oPayment.MATCH_InvoiceNumber = ""
                    End If

                    If sMATCH_SQL.IndexOf("BB_MyField", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        'Check if you must replace the MyField
                        If lCol_MyField > 0 Then
                            sMATCH_SQL = Replace(sMATCH_SQL, "BB_MyField", QuoteSQLValue(CStr(gridERP.Rows(gridERP_row).Cells(lCol_MyField).Value)), 1, -1, CompareMethod.Text)
                        Else
                            oPayment.MATCH_InvoiceNumber = ""
                        End If
                    Else
                        oPayment.MATCH_InvoiceNumber = ""
                    End If

                    ' PrepareSQL gets the payment, client number, invoice amount as trimmed text,
                    ' the customer number found above and the client name for the remaining
                    ' substitutions.
                    sMATCH_SQL = bb_utils.PrepareSQL(sMATCH_SQL, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)), sThisMatchCustomerNo, oClient.Name)

                    'RUN THE STATEMENT, and act according to the number of records found
                    'XNET 20.01.2014
                    rstMatch = New DAL
                    ' The lookup always uses DBProfile_ID 1 for the company of the current
                    ' payment.
                    rstMatch.TypeOfDB = DAL.DatabaseType.ERPDB
                    rstMatch.Company_ID = CInt(oPayment.VB_Profile.Company_ID)
                    rstMatch.DBProfile_ID = 1 'Change to variable if havardware others than #1 is used
                    If Not rstMatch.ConnectToDB() Then
                        Throw New Exception(rstMatch.ErrorMessage)
                    End If
                    rstMatch.SQL = sMATCH_SQL
                    If rstMatch.Reader_Execute() Then
                        If rstMatch.Reader_HasRows Then
                            ' Only the first record is needed: the loop exits at once, leaving the
                            ' reader positioned on that record so source code 4 below can read its
                            ' columns.
                            Do While rstMatch.Reader_ReadRecord()
                                bMATCH_SQLOK = True
                                Exit Do
                            Loop
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & rstMatch.ErrorMessage)
                    End If
                End If
            End If

            'Retrieve the values from the ManualMenuItemLine
            For lCol = 0 To aManualMenuItemLine.GetUpperBound(2)
                ' Each column of aManualMenuItemLine is one posting line, so all field values are
                ' reset before its rows are read.
                sExternalClientNo = String.Empty
                sCustomerNo = String.Empty
                sVendorNo = String.Empty
                nAmount = 0
                sDiscountAmount = "0"
                sInvoiceNo = String.Empty
                sCurrency = String.Empty
                sName = String.Empty
                ' sGLAccount is not declared in this method, so this reset and the later
                ' assignments change form-level state.
                sGLAccount = String.Empty
                sMatchID = String.Empty
                saKontoID = String.Empty
                sMyField = String.Empty
                sSpreadFreeText = String.Empty
                MyField2 = String.Empty
                MyField3 = String.Empty
                Dim1 = String.Empty
                Dim2 = String.Empty
                Dim3 = String.Empty
                Dim4 = String.Empty
                Dim5 = String.Empty
                Dim6 = String.Empty
                Dim7 = String.Empty
                Dim8 = String.Empty
                Dim9 = String.Empty
                Dim10 = String.Empty
                sBB_SQL = String.Empty
                sTmp = String.Empty
                For lRow = 0 To aManualMenuItemLine.GetUpperBound(1)

                    ' Index 1 holds the target field name, index 2 the fixed value or source
                    ' column/parameter, and index 3 the source code.
                    sBB_SQL = aManualMenuItemLine(1, lRow, lCol)
                    bAmountChanged = False

                    ' fiks. XNET 06.04.2011
                    If Not sBB_SQL Is Nothing Then
                        ' The source code decides where sTmp comes from; the second Select below
                        ' then decides which posting field receives it.
                        Select Case CInt(aManualMenuItemLine(3, lRow, lCol))
                            Case 1
                                'Fixed value
                                sTmp = aManualMenuItemLine(2, lRow, lCol)
                            ' Source 2 reads from gridERP using the field name plus the extra
                            ' parameter at index 2.
                            Case 2
                                'From the ERPGrid
                                ' Only from current payment!
                                sTmp = GetValueFromGridERP(sBB_SQL, aManualMenuItemLine(2, lRow, lCol))
                            Case 3
                                'From this payment
                                sTmp = GetValueFromPayment(sBB_SQL)
                            ' Source 4 reads the column named at index 2 from the first lookup
                            ' record, and only when the lookup returned rows.
                            Case 4
                                'From matched sums - actually not supported when matching manually
                                If bMATCH_SQLOK Then
                                    'Only get first record retrieved
                                    sTmp = rstMatch.Reader_GetString(aManualMenuItemLine(2, lRow, lCol), True)
                                Else
                                End If
                            ' Source 5 takes no value here; it only flags that an amount field
                            ' should use the typed amount or the balance.
                            Case 5
                                'From the ManualMenuItemLine
                                bAmountChanged = True
                            Case Else
                                ' An unknown source code is reported to the user, and processing
                                ' continues with the second Select.
                                MsgBox("Felt: " & sBB_SQL & vbCrLf & "Koden " & aManualMenuItemLine(0, lRow, lCol) & " for hvor datagrunnlaget skal hentes, er ikke deinfert i koden og vil ikke benyttes i posteringen.)", MsgBoxStyle.OkOnly, "Feil feltnavn")
                        End Select

                        'Vi har hentet informasjonen - velg riktig handling
                        Select Case aManualMenuItemLine(1, lRow, lCol)
                            ' Credit amounts end up positive. With source 5 and no typed amount,
                            ' debit 1000 and credit 1250 give -250, which is flipped to 250.
                            Case "AmountCredit"
                                If bAmountChanged Then
                                    If nInputBoxAmount <> 0 Then
                                        nAmount = nInputBoxAmount
                                    Else
                                        nAmount = (nTotalDebit - nTotalCredit)
                                        If nAmount < 0 Then
                                            nAmount = nAmount * -1
                                        End If
                                    End If
                                Else
                                    ' A non-numeric or empty sTmp makes CDbl throw, which the
                                    ' Catch block wraps and rethrows.
                                    nAmount = CDbl(sTmp)
                                End If

                            ' Debit amounts end up negative: a typed 400 becomes -400; with debit
                            ' 1250 and credit 1000 the balance 250 becomes -250, while a negative
                            ' balance is kept as is.
                            Case "AmountDebit"
                                If bAmountChanged Then
                                    If nInputBoxAmount <> 0 Then
                                        nAmount = nInputBoxAmount * -1
                                    Else
                                        nAmount = (nTotalDebit - nTotalCredit)
                                        If nAmount > 0 Then
                                            nAmount = nAmount * -1
                                        End If
                                    End If

                                Else
                                    nAmount = CDbl(sTmp)
                                End If
                            Case "CustomerNo"
                                sCustomerNo = sTmp
                            Case "aKontoID"
                                saKontoID = sTmp
                            Case "Currency"
                                sCurrency = sTmp
                            Case "Dim1"
                                Dim1 = sTmp
                            Case "Dim2"
                                Dim2 = sTmp
                            Case "Dim3"
                                Dim3 = sTmp
                            Case "Dim4"
                                Dim4 = sTmp
                            Case "Dim5"
                                Dim5 = sTmp
                            Case "Dim6"
                                Dim6 = sTmp
                            Case "Dim7"
                                Dim7 = sTmp
                            Case "Dim8"
                                Dim8 = sTmp
                            Case "Dim9"
                                Dim9 = sTmp
                            Case "Dim10"
                                Dim10 = sTmp
                            Case "DiscountAmount"
                                ' The Double is stored back into a String and converted again with
                                ' CDbl when the line is passed on.
                                sDiscountAmount = CDbl(sTmp)
                            Case "ExternalClientNo"
                                sExternalClientNo = sTmp
                            Case "Extra1"
                                MyField = sTmp
                            Case "GLAccount"
                                sGLAccount = sTmp
                            Case "InvoiceNo"
                                sInvoiceNo = sTmp
                            Case "MatchID"
                                sMatchID = sTmp
                            Case "MyField"
                                sMyField = sTmp
                            Case "MyField2"
                                MyField2 = sTmp
                            Case "MyField3"
                                MyField3 = sTmp
                            Case "Name"
                                sName = sTmp
                            ' Free text is kept until all rows of this column are read, because
                            ' the back-payment prompt may still replace it.
                            Case "FreeText"
                                'Buffer the string, and pick it up when columns are evaluated
                                sSpreadFreeText = ReplaceDateTimeStamp(sTmp, False)

                                'new 05.08.2019
                                If Not EmptyString(sSpreadFreeText) Then
                                    ' The check and the Replace are case-sensitive, so only the
                                    ' exact token BB_InvoiceNo is swapped for the INVOICENO value
                                    ' from gridERP.
                                    If sSpreadFreeText.IndexOf("BB_InvoiceNo") > -1 Then
                                        sSpreadFreeText = Replace(sSpreadFreeText, "BB_InvoiceNo", GetValueFromGridERP("INVOICENO", String.Empty))
                                    End If
                                End If
                            Case "VendorNo"
                                sVendorNo = sTmp
                            Case Else
                                ' Unknown field names are reported, and their value is dropped
                                ' from the posting.
                                MsgBox("Feltet " & aManualMenuItemLine(1, lRow, lCol) & " er ikke deinfert i koden og vil ikke benyttes i posteringen.)", MsgBoxStyle.OkOnly, "Feil feltnavn")
                        End Select
                    End If
                Next lRow

                ' bBackPayment is cleared after the first prompt, so only the first posting line
                ' asks for and carries a back-payment account.
                If bBackPayment Then
                    ' Force user to a correct value!
                    sInputValue = InputBox(LRS(62072), , Me.oPayment.E_Account.Trim, -1, -1)
                    If sInputValue = "" Then
                        ' Cancel pushed, must fill in
                    Else
                        ' Dots are stripped from the typed account, e.g. "12.34" becomes "1234";
                        ' on an empty entry the account keeps its earlier value.
                        sBackPaymentAccount = Replace(sInputValue, ".", "", 1, -1, CompareMethod.Binary)
                    End If
                    ' The buffered free text is offered as the default, and line breaks are
                    ' removed from the answer.
                    sInputValue = InputBox(LRS(62073), , sSpreadFreeText, -1, -1)
                    If sInputValue = "" Then
                        ' Cancel pushed, must fill in
                    Else
                        sSpreadFreeText = Replace(sInputValue, vbCrLf, "", 1, -1, CompareMethod.Binary)
                    End If
                    bBackPayment = False
                Else
                    ' Later lines pass an empty account; the call below uses the form-level
                    ' sSpecial rather than sMenuSpecial and always passes bPostOnAccount as False.
                    sBackPaymentAccount = ""
                End If

                'Update the spreadsheet
                Call UpdateSpreadsFromManualMenu((gridERP_col), gridERP_row, sSpecial, False, sExternalClientNo, sCustomerNo, sVendorNo, sGLAccount, nAmount, CDbl(sDiscountAmount), sInvoiceNo, sCurrency, sName, sMatchID, saKontoID, sMyField, sSpreadFreeText, MyField2, MyField3, Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10, sBackPaymentAccount)

            Next lCol

        Catch ex As Exception

            ' Both connections are closed before rethrowing so a failure does not leave readers
            ' open.
            If Not rs Is Nothing Then
                rs.Close()
                rs = Nothing
            End If
            If Not rstMatch Is Nothing Then
                rstMatch.Close()
                rstMatch = Nothing
            End If

            ' The new exception keeps only the original message text, prefixed with a function
            ' label.
            Throw New Exception("Function: RetrieveManualMenuItem" & vbCrLf & ex.Message)

        End Try

        ' Normal completion closes whichever connections are still open, including the ERP reader
        ' used by source code 4.
        If Not rs Is Nothing Then
            rs.Close()
            rs = Nothing
        End If

        If Not rstMatch Is Nothing Then
            rstMatch.Close()
            rstMatch = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes for embedding in SQL text, e.g. O'Brien becomes O''Brien; Nothing
    ''' becomes an empty string. No surrounding quotes are added.
    ''' </summary>
    Private Function QuoteSQLValue(ByVal sValue As String) As String
        If sValue Is Nothing Then
            Return String.Empty
        End If
        Return sValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Adds one posting row to gridMatched from already resolved field values. Columns are written
    ''' only when their index variable is set and the value is non-empty, except the on-account and
    ''' back-payment cases handled below.
    ''' </summary>
    Public Sub UpdateSpreadsFromManualMenu(ByVal Col As Integer, ByVal Row As Integer, ByVal sLocalSpecial As String, ByVal bPostOnAccount As Boolean, ByVal sExternalClientNo As String, ByVal sCustomerNo As String, ByVal sVendorNo As String, ByVal sGLAccount As String, ByVal nAmount As Double, ByVal nDiscountAmount As Double, ByVal sInvoiceNo As String, ByVal sCurrency As String, ByVal sName As String, ByVal sMatchID As String, ByVal saKontoID As String, ByVal sMyField As String, ByVal sFreetext As String, ByVal sMyField2 As String, ByVal sMyField3 As String, ByVal sDim1 As String, ByVal sDim2 As String, ByVal sDim3 As String, ByVal sDim4 As String, ByVal sDim5 As String, ByVal sDim6 As String, ByVal sDim7 As String, ByVal sDim8 As String, ByVal sDim9 As String, ByVal sDim10 As String, ByVal sBackPaymentAccount As String)

        Dim bCheck As Boolean
        Dim iPos As Long
        Dim iLength As Long
        Dim iMatchedRow As Short
        Dim lNumberOfMatches As Integer
        Dim dSum As Double
        Dim lCounter As Integer

        With Me.gridERP

            ' Ticks column 0 of the source gridERP row so it shows as used by this posting;
            ' on-account rows leave it unchanged.
            If Not bPostOnAccount Then
                .Rows(Row).Cells(0).Value = True
            End If

            'OK, first add a row into gridMatched;
            sprMatched_Melt()
            ' The grid is unfrozen for the insert and frozen again. Inserting at RowCount - 2
            ' keeps the last two rows below the new one: with 5 rows, the new row goes to index 3,
            ' RowCount becomes 6, and 6 - 3 points back to it.
            Me.gridMatched.Rows.Insert(gridMatched.RowCount - 2, 1)
            sprMatched_Freeze()

            'Set the row to be used;
            iMatchedRow = gridMatched.RowCount - 3

            'CommercialID is always a «dummy»-value, just to handle more than one
            '  row in the gridMatched
            If bPostOnAccount Then
                ' Column 0 only marks the row type: "DIFF" for on-account postings, "0" otherwise.
                gridMatched.Rows(iMatchedRow).Cells(0).Value = "DIFF"
            Else
                gridMatched.Rows(iMatchedRow).Cells(0).Value = "0"
            End If

            ' Column indexes of 0 or less mean the column is not configured, so each field is
            ' skipped.
            If lColMatchedExternalClientNo > 0 And Not EmptyString(sExternalClientNo) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedExternalClientNo).Value = sExternalClientNo
            If lColMatchedCustomerNo > 0 And Not EmptyString(sCustomerNo) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedCustomerNo).Value = sCustomerNo
            If lColMatchedSupplierNo > 0 And Not EmptyString(sVendorNo) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedSupplierNo).Value = sVendorNo
            ' Discounts are written negated, e.g. 25 shows as -25.00; on-account rows show 0.00
            ' instead.
            If lColMatchedDiscountAmount > 0 And nDiscountAmount <> 0 Then
                If bPostOnAccount Then
                    gridMatched.Rows(iMatchedRow).Cells(lColMatchedDiscountAmount).Value = VB6.Format(0, "##,##0.00")
                Else
                    gridMatched.Rows(iMatchedRow).Cells(lColMatchedDiscountAmount).Value = VB6.Format(nDiscountAmount * -1, "##,##0.00")
                End If
            End If

            ' The invoice column accepts index 0, unlike the others, and is skipped for on-account
            ' postings.
            If lColMatchedInvoice > -1 And Not EmptyString(sInvoiceNo) And Not bPostOnAccount Then

                gridMatched.Rows(iMatchedRow).Cells(lColMatchedInvoice).Value = sInvoiceNo
                If Len(Trim(CStr(gridMatched.Rows(iMatchedRow).Cells(lColMatchedInvoice).Value))) > 0 Then
                    ' FindSelStartAndLength returns a 1-based start and fills iLength, hence the
                    ' minus one; 0 means the invoice number is not in the notification text.
                    iPos = FindSelStartAndLength((Me.txtNotification.Text), sInvoiceNo, iLength)
                    If iPos > 0 Then
                        txtNotification.SelectionStart = (iPos - 1)
                        txtNotification.SelectionLength = iLength
                        txtNotification.SelectionColor = System.Drawing.Color.Blue
                        ' Resetting the length leaves the blue colour on the found text while
                        ' removing the visible selection.
                        txtNotification.SelectionLength = 0
                    End If
                End If

            End If


            ' The sign picks the column: -250 writes 250.00 to the debit column, while 250 or 0
            ' writes to the credit column. The guard checks the gridERP amount column, not a
            ' gridMatched one.
            If lCol_Amount > 0 Then
                If nAmount < 0 Then
                    gridMatched.Rows(iMatchedRow).Cells(lColMatchedAmountDebit).Value = VB6.Format((nAmount * -1), "##,##0.00")
                Else
                    gridMatched.Rows(iMatchedRow).Cells(lColMatchedAmountCredit).Value = VB6.Format(nAmount, "##,##0.00")
                End If
            End If

            If lColMatchedCurrency > 0 And Not EmptyString(sCurrency) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedCurrency).Value = sCurrency
            If lColMatchedARName > 0 And Not EmptyString(sName) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedARName).Value = sName
            If lColMatchedMatchID > 0 And Not EmptyString(sMatchID) And Not bPostOnAccount Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedMatchID).Value = sMatchID
            If lColMatchedAKontoID > 0 And Not EmptyString(saKontoID) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedAKontoID).Value = saKontoID
            ' On-account postings put the customer number in the a-konto column and always write
            ' the external client number, even when empty.
            If bPostOnAccount And lColMatchedAKontoID > 0 Then
                gridMatched.Rows(iMatchedRow).Cells(lColMatchedAKontoID).Value = sCustomerNo
                If lColMatchedExternalClientNo > 0 Then
                    gridMatched.Rows(iMatchedRow).Cells(lColMatchedExternalClientNo).Value = sExternalClientNo
                End If
            End If
            If lColMatchedMyField > 0 And Not EmptyString(sMyField) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedMyField).Value = sMyField
            If lColMatchedMyField2 > 0 And Not EmptyString(sMyField2) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedMyField2).Value = sMyField2
            If lColMatchedMyField3 > 0 And Not EmptyString(sMyField3) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedMyField3).Value = sMyField3

            If lColMatchedDimension1 > 0 And Not EmptyString(sDim1) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension1).Value = sDim1
            If lColMatchedDimension2 > 0 And Not EmptyString(sDim2) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension2).Value = sDim2
            If lColMatchedDimension3 > 0 And Not EmptyString(sDim3) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension3).Value = sDim3
            If lColMatchedDimension4 > 0 And Not EmptyString(sDim4) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension4).Value = sDim4
            If lColMatchedDimension5 > 0 And Not EmptyString(sDim5) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension5).Value = sDim5
            If lColMatchedDimension6 > 0 And Not EmptyString(sDim6) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension6).Value = sDim6
            If lColMatchedDimension7 > 0 And Not EmptyString(sDim7) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension7).Value = sDim7
            If lColMatchedDimension8 > 0 And Not EmptyString(sDim8) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension8).Value = sDim8
            If lColMatchedDimension9 > 0 And Not EmptyString(sDim9) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension9).Value = sDim9
            If lColMatchedDimension10 > 0 And Not EmptyString(sDim10) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedDimension10).Value = sDim10

            If lColMatchedFreetext > 0 And Not EmptyString(sFreetext) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedFreetext).Value = sFreetext
            If lColMatchedLedgerAccount > 0 And Not EmptyString(sGLAccount) Then gridMatched.Rows(iMatchedRow).Cells(lColMatchedLedgerAccount).Value = sGLAccount

            ' An empty back-payment account clears the cell rather than leaving it untouched.
            If lColBackPaymentAccount > 0 Then
                If Not EmptyString(sBackPaymentAccount) Then
                    gridMatched.Rows(iMatchedRow).Cells(lColBackPaymentAccount).Value = sBackPaymentAccount
                Else
                    gridMatched.Rows(iMatchedRow).Cells(lColBackPaymentAccount).Value = ""
                End If
            End If

        End With

        ' The total line is recalculated after every added row so it includes the new amounts.
        Call sprMatchedUpdateTotalLine()

    End Sub
End Class
