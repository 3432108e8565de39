' Exports payments as semicolon-separated posting lines for the ERP and appends them to one output
' file. WriteXLedger walks files, batches, payments and invoices and keeps the payments that
' belong to the requested client. For each account it looks up the company, GL accounts and
' agio/disagio quick-posting accounts from the profile, and it caches exchange rates per currency
' and payment date. Each exported batch gets one bank line from WriteXLedger_GLBankRecord before
' its first invoice line, then one line per final invoice, then an agio line when the summed
' difference is large enough. nAgioAmount is shared ByRef with the record writers, so they must
' run before the batch's agio line is written.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Module WriteSpecificERP
    ''' <summary>
    ''' Returns True only when no exception occurs; every failure, including the raised error for an
    ''' unknown account, leaves through the Catch as a PaymentException. sI_Account is ByRef and is
    ''' overwritten with each account that gets looked up.
    ''' </summary>
    Public Function WriteXLedger(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByVal iVB_FilenameInNo As Integer, ByVal sSpecial As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim i As Double
        Dim nTotalBatchAmount As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sDim1 As String
        Dim iLastFreetextNo As Short
        Dim sFreetext As String
        Dim sTmpFreetext As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bExportoBabel, bExportoBatch As Boolean
        Dim nSeqNoTotal As Double
        Dim bMatched As Boolean = False
        Dim sPayersName As String
        Dim bFilesetupOut As Boolean
        Dim sGLAccount, sVoucherNo, sVoucherPrefix As String
        Dim lCounter As Long = -1
        Dim bx As Boolean = False
        Dim iPadLeft As Short
        Dim sError, sCompanyNo, sToHash As String
        Dim sTxt1 As String
        Dim sLastI_Account As String
        Dim sGLResultsAccount As String = ""
        Dim bAccountFound As Boolean
        Dim nAgioAmount As Double = 0.0#
        Dim oDal As DAL = Nothing
        Dim sSQL As String = ""
        Dim sExchangeRates(,) As String = New String(1, 0) {} 'Array with ExchangeRate in NOK and currency-code
        Dim sExchangeRate As String = ""
        Dim sSetting(,,) As String
        Dim sXLUser As String = ""
        Dim sXLPW As String = ""
        '20.11.2020 - New values added to use quickposting accounts
        Dim aAgioAccount(,) As String
        Dim sAGIOGLAccount As String = ""
        Dim sDisAGIOGLAccount As String = ""
        Dim sTmpAgioAccount As String = ""
        Dim sTmpDisAgioAccount As String = ""
        Dim sDim1Input As String = ""
        Dim iUserid As Integer
        Dim iDBProfileId As Short
        Try

            iUserid = 1
            iDBProfileId = 1
            ' Settings are read for user 1 and ERP profile 1: the user name is at (0,1,0), the
            ' password at (0,2,0) and the connection string at (0,0,0).
            sSetting = bb_utils.GetERPDBInfo(iUserid, iDBProfileId, -1)
            sXLUser = sSetting(0, 1, 0)
            sXLPW = sSetting(0, 2, 0)
            ' When the password slot is empty, the password is taken from the connection string:
            ' the text after PWD= up to the next semicolon, or to the end of the string if no
            ' semicolon follows. The text compare also matches a lower-case pwd=.
            If EmptyString(sXLPW) Then
                sXLPW = sSetting(0, 0, 0)
                'Strip out from DSN-string
                If InStr(sXLPW, "PWD=", CompareMethod.Text) > 0 Then
                    sXLPW = Mid(sXLPW, InStr(sXLPW, "PWD=", CompareMethod.Text) + 4)
                    If InStr(sXLPW, ";", CompareMethod.Text) > 0 Then
                        sXLPW = Left(sXLPW, InStr(sXLPW, ";", CompareMethod.Text) - 1)
                    End If
                End If
            End If

            bFilesetupOut = False
            bExportoBabel = True  'To be made more intelligent
            sLastI_Account = ""
            oFs = New Scripting.FileSystemObject
            ' ForAppending with create set to True makes the file when it is missing and otherwise
            ' adds lines after the existing content, so repeated calls for several clients fill
            ' the same file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles

                'Check first if any of the payments on this file shall be exported
                'This check is only necessary if we have specified to export on account
                bExportoBabel = False

                ' In this first pass a payment qualifies when bMultiFiles is False, or when its
                ' VB_ClientNo is empty or equals sClientNo. The first qualifying payment ends both
                ' loops. StatusCode is not checked here, so a file with only status -1 payments
                ' still enters the export pass, but no lines are written for those payments.
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Have to check for bMultiFiles also in the search for exportable payments
                        If bMultiFiles = False Then
                            bExportoBabel = True
                        Else
                            If Len(oPayment.VB_ClientNo) > 0 Then
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bExportoBabel = True
                                End If
                            Else
                                bExportoBabel = True
                            End If
                        End If

                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch

                If bExportoBabel Then

                    i = 0.0#

                    For Each oBatch In oBabelFile.Batches

                        bExportoBatch = False

                        ' The same client test is applied per batch, with no early exit and no
                        ' status check.
                        For Each oPayment In oBatch.Payments
                            ' Have to check for bMultiFiles also in the search for exportable batches
                            If bMultiFiles = False Then
                                bExportoBatch = True
                            Else
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBatch = True
                                    End If
                                Else
                                    bExportoBatch = True
                                End If
                            End If
                        Next oPayment

                        If bExportoBatch Then

                            ' The flag is reset for every batch, so each exported batch writes its
                            ' own bank line.
                            bFilesetupOut = False
                            nTotalBatchAmount = 0.0#

                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                ' Payments with StatusCode "-1" are skipped completely: they
                                ' produce no lines and are not marked Exported.
                                If oPayment.StatusCode <> "-1" Then
                                    If bMultiFiles = False Then
                                        bExportoBabel = True
                                    Else
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoBabel = True
                                            End If
                                        Else
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If

                                If bExportoBabel Then

                                    ' When I_Account equals the previous payment's account, the
                                    ' lookup is skipped. The company, GL accounts, client, agio
                                    ' accounts and bAccountFound from the earlier lookup then stay
                                    ' in force.
                                    If oPayment.I_Account <> sLastI_Account Then
                                        If oPayment.VB_ProfileInUse Then
                                            sI_Account = oPayment.I_Account
                                            bAccountFound = False
                                            ' The search runs through every filesetup, client and
                                            ' account for an exact Account match. The first match
                                            ' wins, and the Exit For chain leaves oClient pointing
                                            ' at the matched client for the record writers.
                                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If sI_Account = oaccount.Account Then
                                                            sCompanyNo = oClient.CompNo
                                                            sGLAccount = Trim$(oaccount.GLAccount)
                                                            sGLResultsAccount = Trim$(oaccount.GLResultsAccount)
                                                            sLastI_Account = oPayment.I_Account
                                                            bAccountFound = True
                                                            '20.11.2020 - Added
                                                            iDBProfileId = 1
                                                            ' The returned array is read by columns: row 0 holds
                                                            ' the posting type name, row 1 the GL account and
                                                            ' row 6 the subanalysis value.
                                                            aAgioAccount = bb_utils.GetQuickPostingAccounts(iDBProfileId, oClient.Client_ID, False)
                                                            sAGIOGLAccount = ""
                                                            sDisAGIOGLAccount = ""
                                                            sTmpAgioAccount = ""
                                                            sTmpDisAgioAccount = ""
                                                            'Liability account used for agio
                                                            For i = 0 To aAgioAccount.GetUpperBound(1)
                                                                If aAgioAccount(0, i).ToUpper = "AGIO" Then
                                                                    sAGIOGLAccount = aAgioAccount(1, i).Trim  'Agio account
                                                                    sTmpAgioAccount = aAgioAccount(6, i).Trim  'Agio Subanalyse
                                                                End If
                                                                If aAgioAccount(0, i).ToUpper = "DISAGIO" Then
                                                                    sDisAGIOGLAccount = aAgioAccount(1, i).Trim  'Disagio account
                                                                    sTmpDisAgioAccount = aAgioAccount(6, i).Trim  'Disagio Subanalyse
                                                                End If
                                                            Next
                                                            ' When no DISAGIO entry exists, disagio uses the
                                                            ' agio account and the agio subanalysis.
                                                            If EmptyString(sDisAGIOGLAccount) Then
                                                                sDisAGIOGLAccount = sAGIOGLAccount
                                                                sTmpDisAgioAccount = sTmpAgioAccount
                                                            End If
                                                            '20.11.2020 - End added
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bAccountFound = True Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bAccountFound = True Then
                                                    Exit For
                                                End If
                                            Next oFilesetup
                                        End If
                                    End If

                                    ' This also fires when the first payment with a new account
                                    ' has VB_ProfileInUse False, because bAccountFound then still
                                    ' holds its starting value.
                                    If bAccountFound = False Then
                                        Err.Raise(12003, "WriteXLedger", LRS(12003, Nothing, Nothing, Nothing)) ' Klientnummeret finnes ikke
                                    End If

                                    bMatched = False
                                    'Check in our currency-array if we already have looked up an Exchange-rate for the currency and date for the payment
                                    For lCounter = 0 To UBound(sExchangeRates, 2)
                                        If sExchangeRates(0, lCounter) = oPayment.MON_TransferCurrency & oPayment.DATE_Payment Then
                                            bMatched = True
                                            Exit For
                                        End If
                                    Next lCounter

                                    If bMatched = False Then
                                        ' Every array shape created here has an upper bound of 1
                                        ' in dimension 1, so a new column is appended. The new key
                                        ' and rate go into that last column.
                                        If UBound(sExchangeRates, 1) > 0 Then
                                            ReDim Preserve sExchangeRates(1, UBound(sExchangeRates, 2) + 1)
                                        Else
                                            ReDim sExchangeRates(1, 0)
                                        End If

                                        'We have do find the exchange-rate from XLedger
                                        If oDal Is Nothing Then
                                            oDal = New DAL
                                            oDal.TypeOfDB = DAL.DatabaseType.ERPDB
                                            oDal.TypeOfMatching = DAL.MatchingType.Not_Specified   'No use to specify in this context
                                            oDal.Provider = DAL.ProviderType.WCF
                                            oDal.Connectionstring = ""
                                            oDal.UserID = sXLUser
                                            oDal.Password = sXLPW
                                            'ClientNo Used to find correct SetupID to use in BabelDB, but could be the same as in ERP-system
                                            oDal.ERPClientNo = oClient.ClientNo
                                            oDal.NameOfSearch = "GetExchangeRateData"
                                            oDal.NameOfCompany = oBabelFile.VB_Profile.CompanyName
                                        End If
                                        ' The query text becomes "GetExchangeRateData,
                                        ' CurrencyFromCode, " followed by the currency, a slash
                                        ' and the payment date.
                                        sSQL = "GetExchangeRateData, CurrencyFromCode, " & oPayment.MON_TransferCurrency & "/" & oPayment.DATE_Payment

                                        ' The rate stays "1" when the reader fails, returns no
                                        ' rows or returns an empty value.
                                        sExchangeRate = "1"
                                        oDal.SQL = sSQL
                                        If oDal.Reader_Execute(-1) Then
                                            Do While oDal.Reader_ReadRecord
                                                sExchangeRate = oDal.Reader_GetString("ExchangeRate", True)
                                                Exit Do 'Only the first record is used
                                            Loop
                                        End If
                                        If EmptyString(sExchangeRate) Then
                                            sExchangeRate = "1"
                                        End If
                                        ' For any currency other than NOK, a rate text of exactly
                                        ' "1" counts as missing and the user is asked for a rate.
                                        ' The yyyyMMdd date is shown as dd.MM.yyyy. An empty
                                        ' answer makes the CDbl at the rate assignment throw, and
                                        ' the Catch wraps that error.
                                        If oPayment.MON_TransferCurrency <> "NOK" And sExchangeRate = "1" Then
                                            sExchangeRate = InputBox("For valuta " & oPayment.MON_TransferCurrency & " dato " & Right(oPayment.DATE_Payment, 2) & "." & Mid(oPayment.DATE_Payment, 5, 2) & "." & Left(oPayment.DATE_Payment, 4) & " returnerer XLedger kurs = 1,00" & vbCrLf & vbCrLf & "Skriv inn korrekt valutakurs:", "Feil valutakurs")
                                            sExchangeRate = Replace(sExchangeRate, ".", ",") 'To use correct decimal-separator
                                        End If
                                        ' The payment's MON_LocalExchRate is set here because the
                                        ' record writers multiply amounts by it.
                                        sExchangeRates(0, UBound(sExchangeRates, 2)) = oPayment.MON_TransferCurrency & oPayment.DATE_Payment
                                        sExchangeRates(1, UBound(sExchangeRates, 2)) = sExchangeRate
                                        oPayment.MON_LocalExchRate = CDbl(sExchangeRate)
                                    Else
                                        'Found in list
                                        For lCounter = 0 To UBound(sExchangeRates, 2)
                                            If sExchangeRates(0, lCounter) = oPayment.MON_TransferCurrency & oPayment.DATE_Payment Then
                                                bMatched = True
                                                oPayment.MON_LocalExchRate = CDbl(sExchangeRates(1, lCounter))
                                                Exit For
                                            End If
                                        Next lCounter
                                    End If

                                    bx = True

                                    'If a new file -> Write the FileHeader
                                    If bFilesetupOut = False Then
                                        nAgioAmount = 0
                                        If sSpecial = "CYVERIO" Then
                                            'Check if invoices has any dim1-data
                                            For i = 1 To oPayment.Invoices.Count
                                                sDim1Input = oPayment.Invoices(i).Dim1
                                                If Not EmptyString(sDim1Input) Then
                                                    'First dim1-value will be used as Account
                                                    Exit For
                                                End If
                                            Next i
                                            sTmpAgioAccount = sDim1Input
                                            sTmpDisAgioAccount = sDim1Input
                                        End If
                                        ' The bank line carries the whole batch amount but takes
                                        ' its date, currency and rate from this first exported
                                        ' payment.
                                        sTxt1 = WriteXLedger_GLBankRecord(oBatch, oPayment, oClient, sGLAccount, sSpecial, nAgioAmount, sDim1Input)
                                        oFile.WriteLine(sTxt1)
                                        bFilesetupOut = True
                                    End If

                                    'The Payment object
                                    'Run all invoices
                                    iLastFreetextNo = 0
                                    sFreetext = ""
                                    ' Only the first two freetexts across all MATCH_Original
                                    ' invoices are used. The counter is not reset per invoice, so
                                    ' once two texts are taken, every later text exits at once.
                                    For Each oInvoice In oPayment.Invoices
                                        'Is it the masterinvoice (or the only invoice)?
                                        If oInvoice.MATCH_Original = True Then
                                            'Find the freetext to prefix each record for this payment
                                            For Each oFreeText In oInvoice.Freetexts
                                                iLastFreetextNo = iLastFreetextNo + 1
                                                If iLastFreetextNo = 1 Then
                                                    sFreetext = RTrim$(oFreeText.Text)
                                                ElseIf iLastFreetextNo = 2 Then
                                                    sFreetext = sFreetext & " " & RTrim$(oFreeText.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreeText
                                        End If
                                    Next oInvoice
                                    'Alltid konkatinere kontonummer og navn på betaler foran Freetext
                                    sFreetext = oPayment.E_Account.Trim & " " & Trim(oPayment.E_Name) & " " & sFreetext

                                    ' The shared prefix reads "E_Account E_Name text1 text2". With
                                    ' no freetexts it ends in a space, which the invoice writer
                                    ' trims.
                                    For Each oInvoice In oPayment.Invoices
                                        ' Only invoices flagged MATCH_Final with a non-zero amount
                                        ' produce lines; final invoices with zero amount are
                                        ' skipped silently.
                                        If oInvoice.MATCH_Final = True And oInvoice.MON_InvoiceAmount <> 0 Then

                                            'Add additional freetext to every line (E-reference, own customer number)
                                            sTmpFreetext = sFreetext
                                            ' Texts with Qualifier above 2 are each put in front
                                            ' of the current text, so texts A then B give "B A
                                            ' prefix".
                                            For Each oFreeText In oInvoice.Freetexts
                                                If oFreeText.Qualifier > 2 Then
                                                    sTmpFreetext = RTrim$(oFreeText.Text) & " " & sTmpFreetext
                                                End If
                                            Next oFreeText

                                            ' Any match type not listed falls back to the customer
                                            ' record, the same as OpenInvoice. Unmatched invoices
                                            ' go to the not-matched writer.
                                            If oInvoice.MATCH_Matched = True Then
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    sTxt1 = WriteXLedger_InvoiceRecord(oPayment, oInvoice, oClient, sTmpFreetext, sSpecial, sGLResultsAccount, nAgioAmount)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    sTxt1 = WriteXLedger_CustomerRecord(oPayment, oInvoice, oClient, sTmpFreetext, sSpecial, sGLResultsAccount, nAgioAmount)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    sTxt1 = WriteXLedger_GLRecord(oPayment, oInvoice, oClient, sTmpFreetext, sSpecial, nAgioAmount)
                                                Else
                                                    sTxt1 = WriteXLedger_CustomerRecord(oPayment, oInvoice, oClient, sTmpFreetext, sSpecial, sGLResultsAccount, nAgioAmount)
                                                End If
                                            Else
                                                'Unmatched
                                                sTxt1 = WriteXLedger_NotMatchedRecord(oPayment, oInvoice, oClient, sTmpFreetext, sSpecial, sGLResultsAccount)
                                            End If

                                            oFile.WriteLine(sTxt1)

                                        End If
                                    Next oInvoice
                                    ' The payment is marked exported even when none of its
                                    ' invoices produced a line.
                                    oPayment.Exported = True

                                End If
                            Next oPayment

                            'To write agio per Batch
                            If Math.Abs(nAgioAmount) > 0.5 Then
                                sTxt1 = WriteXLedger_AgioRecord(oPayment, nAgioAmount * -1, oClient, sSpecial, sAGIOGLAccount, sDisAGIOGLAccount, sTmpAgioAccount, sTmpDisAgioAccount)
                                oFile.WriteLine(sTxt1)
                                nAgioAmount = 0
                            End If

                        End If

                        ' This runs for every batch of an exported file that has a profile in use,
                        ' including batches that wrote nothing. FileSetups is indexed by
                        ' iFormat_ID.
                        If oBatch.VB_ProfileInUse Then
                            'Update info to the database
                            Select Case oBatch.VB_Profile.FileSetups((iFormat_ID)).SeqnoType
                                ' The filesetup's SeqNoTotal is set from nSeqNoTotal, and both the
                                ' profile and the filesetup are flagged as changed.
                                Case BabelFiles.SeqnoType.PerFilesetup
                                    ' Bruker SeqenceNumber fra Seqno for filsettet
                                    oBatch.VB_Profile.FileSetups((iFormat_ID)).SeqNoTotal = nSeqNoTotal
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups((iFormat_ID)).Status = Profile.CollectionStatus.SeqNoChange
                                ' The voucher number is the prefix plus nSeqNoTotal zero-padded to
                                ' iPadLeft; for example, prefix V, value 7 and width 4 give V0007.
                                ' It is stored on the last client that was looked up.
                                Case BabelFiles.SeqnoType.PerClient
                                    ' bruker SeqNo fra clientsetup. ligger under FileSetup
                                    If Not oClient Is Nothing Then
                                        sVoucherNo = sVoucherPrefix & PadLeft(Trim(Str(nSeqNoTotal)), iPadLeft, "0")
                                        oClient.VoucherNo = sVoucherNo
                                        oClient.Status = Profile.CollectionStatus.Changed
                                    End If
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups((iFormat_ID)).Status = Profile.CollectionStatus.ChangeUnder
                                ' Any other seqno type raises error 12002.
                                Case Else
                                    Err.Raise(12002, "WriteXLedger", LRS(12002, "XLedger", sFilenameOut, Nothing)) ' Ikke implementert
                            End Select

                        End If

                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception

            ' The wrapped exception carries the payment being processed and the output file name.
            Throw New Payment.PaymentException("Function: WriteXLedger" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            'Close the file and set to Nothing
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception occurred, because the Catch always throws.
        WriteXLedger = True

    End Function
    ''' <summary>
    ''' Builds one semicolon line for an invoice matched on invoice. Amounts are stored in
    ''' hundredths and written as units with a point decimal. The invoice's agio is added to the
    ''' ByRef nMON_AgioAmount.
    ''' </summary>
    Private Function WriteXLedger_InvoiceRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByVal sGLResultsAccount As String, ByRef nMON_AgioAmount As Double) As String
        Dim sText As String = ""
        Dim nMON_AgioThisInvoice As Double
        Dim nMON_DiscountOriginal As Double = 0.0#

        sText = sText & "PelnoVik;" 'SenderAppName          String(50) NOT IN USE, LAGT INN VED SENDING TIL WEbSERVICE
        sText = sText & "XL_InvoiceRecord;" 'SenderFunction     String(50) NOT IN USE, LAGT INN VED SENDING TIL WEbSERVICE
        ' Field order: client number, fixed BA, payment date, empty due date, period and year,
        ' payment date again, then the account.
        sText = sText & Trim$(oClient.ClientNo) & ";"
        sText = sText & "BA;"
        sText = sText & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" '--> This is the main date
        sText = sText & ";" ' DueDate,
        ' Period and year are joined without a separator, so the field is five characters long for
        ' periods 1 to 9 and six for periods 10 to 12.
        sText = sText & CStr(oClient.BB_Period) & CStr(oClient.BB_Year) & ";" ' Period and year
        sText = sText & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" '--> This is the main date
        ' A non-empty MyField2 replaces the results account from the profile.
        If Not EmptyString(oInvoice.MyField2) Then
            sText = sText & oInvoice.MyField2 & ";"
        Else
            sText = sText & sGLResultsAccount & ";"
        End If

        ' Dim1 and Dim2 - info
        sText = sText & ";" 'dim1, not used
        ' The first dimension slot is left empty, and Dim1 and Dim2 go into the two slots after
        ' it.
        sText = sText & oInvoice.Dim1 & ";"
        sText = sText & oInvoice.Dim2 & ";"
        sText = sText & ";" 'dim4
        sText = sText & ";" 'dim5
        sText = sText & ";" 'dim6
        sText = sText & ";" 'dim7
        sText = sText & ";" 'dim8
        sText = sText & ";" 'dim9
        sText = sText & ";" 'dim10
        sText = sText & ";" 'dim11

        ' Option Compare Text makes the "missing" test case-insensitive, so any capitalisation
        ' gives an empty customer field.
        If EmptyString(oInvoice.CustomerNo) Or oInvoice.CustomerNo = "missing" Then
            sText = sText & ";"
        Else
            sText = sText & Trim$(oInvoice.CustomerNo) & ";"
        End If
        ' The ERP name from matching is used when present; otherwise the payer name is used.
        If Not EmptyString(oInvoice.MATCH_ERPName) Then
            sText = sText & Trim$(oInvoice.MATCH_ERPName) & ";"
        Else
            sText = sText & Trim$(oPayment.E_Name) & ";"
        End If
        sText = sText & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" '--> This is the main date
        sText = sText & oInvoice.InvoiceNo & ";"
        sText = sText & ";" ' PayType             Integer PTypeItttt
        sText = sText & ";" ' PayForm               Integer PFormIttttt
        sText = sText & ";" ' PayCode                  "
        sText = sText & ";" ' AgreementCode         String(50)



        ' The text is cut to 255 characters and then trimmed, which also removes the trailing
        ' space of an empty prefix.
        sText = sText & Left$(sFreetext, 255).Trim & ";"

        sText = sText & ";"
        sText = sText & oPayment.MON_InvoiceCurrency & ";" 'CurrencyFrom
        '14.04.2014 -The sign must follow logic of original. If Original = -22,00 then MON_Invoice must be -22,00
        If oInvoice.MON_InvoiceAmount > 0 Then
            sText = sText & "-" & Replace(CStr(System.Math.Round(System.Math.Abs(oInvoice.MON_InvoiceAmount) / 100, 2)), ",", ".") & ";"
        Else
            sText = sText & Replace(CStr(System.Math.Round(System.Math.Abs(oInvoice.MON_InvoiceAmount) / 100, 2)), ",", ".") & ";"
        End If
        'Only export in different currencies if MON_InvoiceAmount is not the same as original amount
        If oInvoice.MON_InvoiceAmount <> CDbl(Replace(CStr(Val(oInvoice.MyField3)), ".", ",")) Then
            'If Original amount is paid in different currency from local
            nMON_DiscountOriginal = System.Math.Round(CDbl(Replace(Val(oInvoice.MyField3).ToString(), ".", ",")) * oPayment.MON_LocalExchRate, 2)
            ' When the amounts differ, the original local amount is scaled by the paid share. For
            ' example, MyField3 of 20000 at rate 10 gives 200000; times 10000/20000 this gives
            ' 100000, written as -1000.
            nMON_DiscountOriginal = System.Math.Round(nMON_DiscountOriginal * oInvoice.MON_InvoiceAmount / CDbl(Replace(CStr(Val(oInvoice.MyField3)), ".", ",")), 2)
            sText = sText & Replace((nMON_DiscountOriginal / -100).ToString(), ",", ".") & ";" 'AmountOriginal

            ' Agio is the paid amount in local hundredths minus the original local amount. In the
            ' example above, 10000×10 − 100000 = 0.
            nMON_AgioThisInvoice = (oInvoice.MON_InvoiceAmount * oPayment.MON_LocalExchRate) - nMON_DiscountOriginal

        Else
            ' Here MyField is taken as the original local amount in units and written negated. For
            ' example, amount 10000, rate 10 and MyField 1000 give an agio of 100000 − 1000×100 =
            ' 0.
            sText = sText & Replace(CStr(System.Math.Round(CDbl(Replace((Val(oInvoice.MyField) * -1).ToString(), ".", ",")), 2)), ",", ".") & ";" 'AmountOriginal
            nMON_AgioThisInvoice = (oInvoice.MON_InvoiceAmount * oPayment.MON_LocalExchRate) - (CDbl(Replace(oInvoice.MyField.ToString(), ".", ",")) * 100)
        End If
        ' The sum accumulates across all invoices of the batch until the caller writes or clears
        ' it.
        nMON_AgioAmount = nMON_AgioAmount + nMON_AgioThisInvoice

        sText = sText & ";" 'CurrencyTo
        sText = sText & ";" 'EraAmount,
        sText = sText & ";" 'D InOut
        sText = sText & "0;"
        ' For CYVERIO, Dim3 is written into an otherwise empty field, with CustomerNo used when
        ' Dim3 is empty.
        If sSpecial = "CYVERIO" Then
            sText = sText & ";;;;;;;;;;;;;;;;;;;"
            If oInvoice.Dim3 <> "" Then
                sText = sText & oInvoice.Dim3 & ";"
            Else
                sText = sText & oInvoice.CustomerNo & ";"
            End If
            sText = sText & ";;;"
        Else
            sText = sText & ";;;;;;;;;;;;;;;;;;;;;;;"
        End If
        ' Every record built here ends with an asterisk after its last separator.
        sText = sText & "*"

        WriteXLedger_InvoiceRecord = sText

    End Function
    ''' <summary>
    ''' Builds the single bank line for a batch. It uses the batch's total amount together with the
    ''' date, currency and exchange rate of the payment passed in.
    ''' </summary>
    Private Function WriteXLedger_GLBankRecord(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oClient As Client, ByRef sGLAccount As String, ByRef sSpecial As String, ByRef nMON_AgioAmount As Double, ByVal sDim1 As String) As String
        Dim sText As String = ""

        sText = sText & "PelnoVik;"
        sText = sText & "XL_GLBankRecord;"
        sText = sText & Trim$(oClient.ClientNo) & ";"
        sText = sText & "BA;"
        sText = sText & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" '--> This is the main date
        sText = sText & ";"
        sText = sText & CStr(oClient.BB_Period) & CStr(oClient.BB_Year) & ";" ' Period and year
        sText = sText & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" '--> This is the main date
        ' The GL account from the profile comes first, followed by the bank account the payment
        ' came in on.
        sText = sText & sGLAccount & ";" ' GL account
        sText = sText & Trim$(oPayment.I_Account) & ";" ' Own account
        ' The Dim1 value is non-empty only when the caller filled it from an invoice in the Dim1
        ' special case.
        sText = sText & sDim1 & ";" 'Dim1
        sText = sText & ";" 'customer
        sText = sText & ";" 'DIV5
        ' The payment's bank reference goes into the DIM6 slot.
        sText = sText & Trim$(oPayment.REF_Bank1) & ";" 'DIM6
        sText = sText & ";" 'DIM7
        sText = sText & ";" 'DIM8
        sText = sText & ";" 'DIM9
        sText = sText & ";" 'DIM10
        sText = sText & ";" 'DIM11
        sText = sText & ";" 'DIM12
        sText = sText & ";" 'DIM13
        sText = sText & ";" 'DIM14
        sText = sText & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" '--> This is the main date
        sText = sText & ";" 'IBAN
        sText = sText & ";" 'BBAN
        sText = sText & ";" 'I_Account
        sText = sText & ";" 'FREETEXT,
        sText = sText & ";" 'FreeText16-20

        ' The batch bank reference is cut to 255 characters and trimmed.
        sText = sText & Left$(oBatch.REF_Bank, 255).Trim & ";" 'Batch reference

        sText = sText & ";" 'DATE_Value
        sText = sText & oPayment.MON_InvoiceCurrency & ";" 'Currency
        ' The absolute batch amount is written in units; for example, 150000 is written as 1500.
        sText = sText & Replace(CStr(System.Math.Round(System.Math.Abs(oBatch.MON_InvoiceAmount) / 100, 2)), ",", ".") & ";" 'CurrencyAmountOriginal
        ' The local amount uses this payment's rate for the whole batch; for example, 150000 at
        ' rate 10.5 is written as 15750.
        sText = sText & Replace(CStr(System.Math.Round(System.Math.Abs(oBatch.MON_InvoiceAmount * oPayment.MON_LocalExchRate) / 100, 2)), ",", ".") & ";" 'AmountLocal
        sText = sText & ";" 'TRANSTYPE string
        sText = sText & ";" 'CurrencyRate
        sText = sText & ";" 'CurrencyTo
        sText = sText & "0;" 'InOut integer
        sText = sText & ";;;;;;;;;;;;;;;;;;;;;;;" 'Rest
        sText = sText & "*"

        WriteXLedger_GLBankRecord = sText

    End Function

End Module
