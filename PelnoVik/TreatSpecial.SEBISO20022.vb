' Prepares outgoing ISO 20022 payment files before export, and post-processes the status files
' that come back for them. TreatSEBISO20022 first removes old history, gives each file a message
' reference and saves the data to the database. It then makes two passes over every payment. The
' first pass fills the debit-side SWIFT code, country and pay type. The second rewrites Danish
' FI-card payments, moves references into free text for cross-border payments, classifies Swedish
' SEK receiver accounts and flags SEPA payments. TreatSEBISO20022_Return restores stored payment,
' batch or file data over one shared database connection, keeps the status the bank sent, and then
' sets a final status on each file and batch.
Option Strict Off
Option Explicit On

Partial Module TreatSpecial

    ''' <summary>
    ''' Returns True after every payment of every file has been adjusted in place. Any exception is
    ''' caught and thrown again as a new exception whose text holds the current step from sMsg, so
    ''' callers see a failure as an exception, not as a False result.
    ''' </summary>
    Public Function TreatSEBISO20022(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim bOK As Boolean = True
        Dim sMsg As String = ""
        Dim lCounter As Long
        Dim sAccount As String
        Dim sSenderSWIFT As String
        Dim sReceiverSWIFT As String
        Dim sOwnRef As String
        Dim iFormat_ID As Integer
        Dim bSwedish As Boolean
        Dim bFIDomestic As Boolean
        Dim bFIFound As Boolean
        ' sOldAccount, sBankNo and sCountryCode act as a cache across payments, so the
        ' debit-account lookup runs only when the account changes. They start as Nothing, which VB
        ' compares equal to an empty string, so a first payment with a blank debit account skips
        ' the lookup.
        Dim sOldAccount As String
        Dim sBankNo As String
        Dim sCountryCode As String
        Dim sFI As String = ""
        Dim sFINo As String = ""
        Dim sTmp As String = ""
        Dim sCreditAdviceBank As String = ""
        Dim sExtractedFINo As String = ""
        ' Reset for each Danish payment. It stays True only while every invoice yields a valid FI
        ' reference with the same creditor number.
        Dim bAllAreFI71Payment As Boolean = True
        Dim bFound As Boolean = False

        Try

            ' sMsg always holds the step being run, in Norwegian, so the Catch can report where
            ' the failure happened.
            sMsg = "Sletter gamle betalingsdata fra database"

            ' HistoryDelDays comes from the profile. A value of zero or less turns off the removal
            ' of old payments.
            lCounter = oBabelFiles.VB_Profile.HistoryDelDays
            If lCounter > 0 Then
                oBabelFiles.MATCH_RemoveOldPayments(lCounter)
            End If

            ' Files that already carry an EDI message number keep it. Only empty ones get a
            ' generated reference, and this happens before the save below, so the save sees it.
            For Each oBabelFile In oBabelFiles
                If vb_Utils.EmptyString(oBabelFile.EDI_MessageNo) Then
                    oBabelFile.EDI_MessageNo = CreateMessageReference(oBabelFile, 0)
                End If
            Next oBabelFile

            sMsg = "Lagrer betalingsdata til database"
            ' Runs before any of the payment rewrites below, so the pay codes, accounts and
            ' references changed later in this function are changed after this save.
            oBabelFiles.ISO20022_SaveData(False, False, True, False, True, True)

            'If we have E-accounts, check if direct or indirect transfer.
            'Also set the PayType to be able to check the order relative to other countries
            sMsg = "Sjekker klient/kontooppsett"

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'Find SWIFT-adress
                        If sOldAccount <> Trim(oPayment.I_Account) Then
                            sOldAccount = Trim(oPayment.I_Account)
                            sBankNo = ""
                            FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sBankNo, False, sCountryCode, "")
                        End If
                        ' Every payment gets the cached values, so consecutive payments from the
                        ' same debit account share one lookup result.
                        oPayment.BANK_I_SWIFTCode = sBankNo
                        oPayment.BANK_I_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType
                        oPayment.BANK_AccountCountryCode = sCountryCode

                        'If we don't have the pay-type set from the file, find it
                        If oPayment.PayType = "D" Or oPayment.PayType = "I" Then
                            oPayment.PayTypeSetInImport = False

                            ' Domestic versus international is decided from the payment together
                            ' with the debit bank's SWIFT code found above.
                            If IsPaymentDomestic(oPayment, sBankNo, True, True, True, "") Then
                                oPayment.PayType = "D"
                            Else
                                oPayment.PayType = "I"
                                If vb_Utils.EmptyString(oPayment.E_Account) Then
                                    ' An international payment with a blank receiver account gets
                                    ' the literal text ERROR as its account.
                                    oPayment.E_Account = "ERROR"
                                End If
                            End If
                        End If
                        If oPayment.Priority Then
                            'We are not prepared to use the priority-field in SEB. Dont know if it is supported by SEB.
                        End If
                        ' A country code is derived only when the current one is not exactly two
                        ' characters after trimming. Characters 5 and 6 of a BIC are its country,
                        ' for example "ABCDDKKK" gives "DK". The length check above 6 makes sure
                        ' both characters exist.
                        If Len(Trim(oPayment.BANK_CountryCode)) <> 2 Then
                            If Len(oPayment.BANK_SWIFTCode.Trim) > 6 Then
                                oPayment.BANK_CountryCode = Mid(oPayment.BANK_SWIFTCode, 5, 2)
                            End If
                        End If
                        sOldAccount = Trim$(oPayment.I_Account)
                    Next 'Payment
                Next 'Batch
            Next 'BabelFile

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'This security was added for a payment that got counterinstruction that caused a
                        'crash when importing payments. Paycode 112 from SEB
                        'Also a bug in a client's system caused a paymentcode 101 to be submitted, even if the payment was not KID
                        If oPayment.BANK_CountryCode = "DK" And oPayment.BANK_AccountCountryCode = "DK" Then
                            If oPayment.Structured Or vb_Utils.IsOutgoingKIDPayment(oPayment.PayCode) Then
                                sMsg = "Leter etter FI-kort 71. Navn: "
                                sExtractedFINo = ""
                                bAllAreFI71Payment = True
                                For Each oInvoice In oPayment.Invoices
                                    ' sFI, sFINo, sTmp and sCreditAdviceBank are filled by the
                                    ' validation call but are not used afterwards. Only the
                                    ' true/false result and SplitFI decide what happens.
                                    If ValidateFI(Trim$(oInvoice.Unique_Id), sFI, sFINo, sTmp, valdeNia.BabelFiles.FileType.Telepay, sCreditAdviceBank, False) Then
                                        ' The first valid invoice fixes the creditor number, which
                                        ' is part 1 of SplitFI with dashes removed. A later
                                        ' invoice with another number ends the search, for example
                                        ' "123" then "456" clears the flag, while "123" then "123"
                                        ' keeps it.
                                        If sExtractedFINo = "" Then
                                            sExtractedFINo = Replace(SplitFI((Trim$(oInvoice.Unique_Id)), 1), "-", "")
                                        Else
                                            If sExtractedFINo <> Replace(SplitFI((Trim$(oInvoice.Unique_Id)), 1), "-", "") Then
                                                bAllAreFI71Payment = False
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        '03.06.2016 - commented the check below. The test-file
                                        'around for the first time this code-sigment shipped, does not have correct FI-cards
                                        'But nevertheless we have made sure that we are "abusing" the FI-function to work for SE and DK
                                        '14.02.2017 - uncommented the check below.. Is there a conflict?
                                        bAllAreFI71Payment = False
                                        ' One invoice whose Unique_Id is not a valid FI reference
                                        ' is enough to keep the whole payment unchanged.
                                        Exit For
                                    End If
                                Next oInvoice
                                ' A payment with no invoices leaves the flag True and
                                ' sExtractedFINo empty, so it is still recoded as 317 with an
                                ' empty receiver account.
                                If bAllAreFI71Payment Then
                                    ' The payment becomes a single FI payment with pay code 317.
                                    ' The shared creditor number becomes the receiver account.
                                    oPayment.PayCode = "317"
                                    oPayment.Structured = True
                                    oPayment.E_Account = sExtractedFINo
                                    For Each oInvoice In oPayment.Invoices
                                        If ValidateFI(Trim$(oInvoice.Unique_Id), sFI, sFINo, sTmp, valdeNia.BabelFiles.FileType.Telepay, sCreditAdviceBank, False) Then
                                            ' The invoice reference becomes part 2 of SplitFI
                                            ' without dashes, minus its first two characters. A
                                            ' part shorter than two characters makes Substring
                                            ' throw, which ends in the Catch.
                                            oInvoice.Unique_Id = Replace(SplitFI((Trim$(oInvoice.Unique_Id)), 2), "-", "").Substring(2)
                                        End If
                                    Next oInvoice
                                End If
                            Else
                                'Checking for KID in unique_ID not supported in death-clear (DK)
                                'Added 23.09.2009 because SEB changed their files, from PG to BG
                                sExtractedFINo = ""
                                ' Freetext route. Each invoice needs a first free text before it
                                ' can qualify, and any invoice without one disqualifies the
                                ' payment.
                                bAllAreFI71Payment = True
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.Freetexts.Count > 0 Then
                                        ' The trimmed first free text must start with "*71" and be
                                        ' exactly 26 characters long. Substring(1) drops the
                                        ' asterisk, so ValidateFI receives 25 characters starting
                                        ' with "71".
                                        If Left$(Trim$(oInvoice.Freetexts.Item(1).Text), 3) = "*71" And Len(Trim$(oInvoice.Freetexts.Item(1).Text)) = 26 Then
                                            sMsg = "Leter etter FI-kort 71. Navn: "
                                            If ValidateFI(Trim$(oInvoice.Freetexts.Item(1).Text).Substring(1), sFI, sFINo, sTmp, valdeNia.BabelFiles.FileType.Telepay, sCreditAdviceBank, False) Then
                                                If sExtractedFINo = "" Then
                                                    sExtractedFINo = Replace(SplitFI((Trim$(oInvoice.Freetexts.Item(1).Text).Substring(1)), 1), "-", "")
                                                Else
                                                    If sExtractedFINo <> Replace(SplitFI((Trim$(oInvoice.Freetexts.Item(1).Text).Substring(1)), 1), "-", "") Then
                                                        bAllAreFI71Payment = False
                                                        Exit For
                                                    End If
                                                End If
                                            Else
                                                bAllAreFI71Payment = False
                                                Exit For
                                            End If
                                        Else
                                            bAllAreFI71Payment = False
                                            Exit For
                                        End If
                                    Else
                                        bAllAreFI71Payment = False
                                        Exit For
                                    End If
                                Next oInvoice
                                If bAllAreFI71Payment Then
                                    oPayment.PayCode = "317"
                                    oPayment.Structured = True
                                    oPayment.E_Account = sExtractedFINo
                                    For Each oInvoice In oPayment.Invoices
                                        ' Item(1) is safe here because every invoice passed the
                                        ' free text checks in the loop above. The rewrite mirrors
                                        ' the Unique_Id route, but reads from the free text.
                                        If ValidateFI(Trim$(oInvoice.Freetexts.Item(1).Text).Substring(1), sFI, sFINo, sTmp, valdeNia.BabelFiles.FileType.Telepay, sCreditAdviceBank, False) Then
                                            oInvoice.Unique_Id = Replace(SplitFI((Trim$(oInvoice.Freetexts.Item(1).Text).Substring(1)), 2), "-", "").Substring(2)
                                        End If
                                    Next oInvoice
                                End If
                            End If
                        End If
                        '30.04.2019 - changed to test if oPayment.BANK_CountryCode is filled for transfers to Denmark
                        If Not vb_Utils.EmptyString(oPayment.BANK_CountryCode) And oPayment.BANK_AccountCountryCode <> oPayment.BANK_CountryCode Then
                            'Move payer-reference from Unique_Id into freetext
                            For Each oInvoice In oPayment.Invoices
                                ' Runs for each invoice when the receiver bank country is set and
                                ' differs from the debit account country. A nonblank Unique_Id is
                                ' copied into a new free text unless an exactly equal free text
                                ' exists, and then the Unique_Id is cleared.
                                If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                    bFound = False
                                    For Each oFreeText In oInvoice.Freetexts
                                        ' The comparison is exact, with no trimming, so a free
                                        ' text that differs only by spaces still leads to a new
                                        ' free text line.
                                        If oFreeText.Text = oInvoice.Unique_Id Then
                                            bFound = True
                                            Exit For
                                        End If
                                    Next oFreeText
                                    If Not bFound Then
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        oFreeText.Text = oInvoice.Unique_Id
                                    End If
                                    oInvoice.Unique_Id = ""
                                    ' The pay code changes only when at least one invoice had a
                                    ' nonblank Unique_Id. It is rechecked per invoice, but after
                                    ' the first change the code is 150 and no longer KID.
                                    If vb_Utils.IsOutgoingKIDPayment(oPayment.PayCode) Then
                                        'If a KID-payment is transfered to another country, it must
                                        'be sent as a credit payment.
                                        oPayment.PayCode = "150"
                                    End If
                                End If
                            Next oInvoice
                        End If
                        ' Both sides must be Swedish. The length above 2 guarantees that the
                        ' two-character prefix checks below can call Substring(0, 2) safely.
                        If oPayment.BANK_AccountCountryCode = "SE" And oPayment.BANK_CountryCode = "SE" And oPayment.E_Account.Length > 2 Then
                            If oPayment.MON_InvoiceCurrency = "SEK" Then
                                '12.12.2013 Added the following code for Swedish payments
                                'In this part we are finding actual payee-accounttype to set in the
                                'lookup-table that will be created for subsequent match.
                                'These paymenttypes are the only that user will be able to subsequent
                                'Swedish formats:
                                'BG (Bankgirot) - 4601
                                'PG (Plusgirot) - 4603
                                'Domestic Swedish Clearing - 4602
                                'All other payments are set to 4602
                                sMsg = "Bestemmer kontotype for svenske betalinger. Navn: "
                                ' The branches are tried in order and the first match wins. For PG
                                ' the prefix is cut off, and the remaining account is also
                                ' upper-cased.
                                If oPayment.E_Account.ToUpper.Substring(0, 2) = "PG" Then
                                    oPayment.E_Account = oPayment.E_Account.ToUpper.Substring(2) 'Pluss removing "PG" from E_Acc
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Plusgiro
                                    oPayment.PayType = "D"
                                ElseIf oPayment.E_Account.ToUpper.Substring(0, 2) = "BG" And oPayment.E_Account.Length <> 22 Then
                                    oPayment.E_Account = oPayment.E_Account.ToUpper.Substring(2) 'Pluss removing "BG" from E_Acc
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Bankgiro
                                    oPayment.PayType = "D"
                                ElseIf oPayment.E_Account.ToUpper.Substring(0, 2) = "BK" Then
                                    oPayment.E_Account = oPayment.E_Account.ToUpper.Substring(2) 'Pluss removing "BK" from E_Acc
                                    If oPayment.E_Account.Length > 5 Then
                                        'Strange rule
                                        oPayment.E_AccountPrefix = oPayment.E_Account.Substring(0, 4)
                                        oPayment.E_Account = oPayment.E_Account.Substring(4)
                                    End If
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SwedishClearingAccount
                                    oPayment.PayType = "D"
                                ElseIf oPayment.BANK_SWIFTCode = "BGABSESSMUL" Or oPayment.BANK_SWIFTCode = "BGABSESG" Or oPayment.BANK_SWIFTCode = "BGABSESS" Then
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Bankgiro
                                    oPayment.PayType = "D"
                                ElseIf oPayment.BANK_SWIFTCode = "NDEASESSPGI" Then
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Plusgiro
                                    oPayment.PayType = "D"
                                ElseIf oPayment.E_Account.ToUpper.Substring(0, 2) = "SE" And Mid(oPayment.E_Account, 3, 10) = "9500009960" Then
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Plusgiro
                                    oPayment.PayType = "D"
                                ElseIf vb_Utils.IsIBANNumber(oPayment.E_Account, False, True, "") And oPayment.E_Account.Substring(0, 2) = "SE" Then
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SwedishClearingAccount
                                    oPayment.PayType = "D"
                                ElseIf Mid(oPayment.E_Account, Len(oPayment.E_Account.Trim) - 1, 1) = "-" Then
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Plusgiro
                                    oPayment.PayType = "D"
                                ElseIf Mid(oPayment.E_Account, Len(oPayment.E_Account.Trim) - 4, 1) = "-" Then
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Bankgiro
                                    oPayment.PayType = "D"
                                Else
                                    ' Fallback: with dashes removed, fewer than 9 characters
                                    ' counts as Bankgiro. Otherwise the account is a clearing
                                    ' account whose first four characters become the prefix, so
                                    ' "1234567890" gives prefix "1234" and account "567890".
                                    oPayment.E_Account = oPayment.E_Account.Replace("-", "")
                                    If Len(oPayment.E_Account.Trim()) < 9 Then
                                        oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.Bankgiro
                                    Else
                                        oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SwedishClearingAccount 'Whatever number, as long as it starts with SE
                                        If oPayment.E_Account.Length > 5 Then
                                            oPayment.E_AccountPrefix = oPayment.E_Account.Substring(0, 4)
                                            oPayment.E_Account = oPayment.E_Account.Substring(4)

                                        End If
                                    End If
                                End If
                                ' Every branch ends here, so no SEK receiver account keeps a dash.
                                ' For example "123-4567" becomes "1234567".
                                oPayment.E_Account = Replace(oPayment.E_Account, "-", "")
                            End If
                        End If
                        ' The SEPA test uses the debit bank SWIFT code found in the first pass.
                        ' IsSEPA is only ever set to True here, never cleared.
                        If IsSEPAPayment(oPayment, oPayment.BANK_I_SWIFTCode, True, False) Then 'FIX: 08.01.2019
                            oPayment.IsSEPA = True
                        End If
                    Next 'Payment
                    ' Set for each batch once all its payments have been examined, whether or not
                    ' any of them was SEPA.
                    oBatch.IsSEPAPaymentSet = True
                Next 'Batch
            Next 'BabelFile

            TreatSEBISO20022 = bOK
            Exit Function

        Catch ex As Exception

            bOK = False
            TreatSEBISO20022 = bOK

            ' The new exception carries only text: the function name, the last step from sMsg and
            ' the original message.
            Throw New Exception("Function: TreatSEBISO20022" & vbCrLf & sMsg & vbCrLf & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Handles a returned status file. Each batch or payment is matched back to data stored in the
    ''' database, with the status received from the bank kept over the stored values. The function
    ''' then closes the connection and gives each file and batch a final status code of 01 or 02.
    ''' </summary>
    Public Function TreatSEBISO20022_Return(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short) As Boolean

        ' Stays Nothing until the New below, which is why the Catch checks it before closing.
        Dim oConnection As Data.OleDb.OleDbConnection
        Dim oInvoice As valdeNia.Invoice
        Dim oBatch As valdeNia.Batch
        Dim oBatchInFile As valdeNia.Batch
        Dim oPaymentInFile As valdeNia.Payment
        Dim oPayment As valdeNia.Payment
        Dim sStatusCode As String
        Dim sStatusText As String

        Dim bOK As Boolean

        Dim sMsg As String = ""
        Dim lCounter As Long
        Dim sConnectionString As String = ""
        Dim bSQLServer As Boolean = False

        Try

            ' One connection is opened here and shared by every Retrieve call in the loop. It is
            ' closed once, after all files are handled.
            bSQLServer = BB_UseSQLServer()
            sConnectionString = FindBBConnectionString(True)

            oConnection = New Data.OleDb.OleDbConnection(sConnectionString)
            oConnection.Open()

            'Profile and ImportFormat may have been changed
            sMsg = "Start av funksjonen"

            For Each oBabelFile In oBabelFiles
                'Read chosen profile and chosen file setup. Both Company and FileSetup is preset as we have
                '  used a Default company and/or FileSetup
                'How do we find the Accounting info if we use more than one company ?
                For Each oBatch In oBabelFile.Batches
                    'Done before; when we find the right batch that should be returned.
                    '246862 - 25.10.2019 - Not good enough, eventually we get several batches with
                    'no REF_Own (for instance batch with overpayment-info from Telepay), so deleted
                    If Not vb_Utils.EmptyString(oBatch.REF_Own) Or oBatch.ImportFormat = valdeNia.BabelFiles.FileType.Pain002 Then
                        'Rearranged code. Was maybe difficult to get the returned info. 23.02.2011
                        For Each oPayment In oBatch.Payments
                            ' This point is reached only for batches with a REF_Own or a pain.002
                            ' import format. A payment is processed when its REF_Bank1 starts with
                            ' "STOESI" or the batch is in the notification or ISO20022 format.
                            ' Every other payment is only marked as exported.
                            If Left$(oPayment.REF_Bank1, 6) = "STOESI" Or oBatch.ImportFormat = valdeNia.BabelFiles.FileType.NetsNotification Or oBatch.ImportFormat = valdeNia.BabelFiles.FileType.ISO20022 Then
                                ' Looks up the output file setup of the chosen setup. Only when
                                ' that output is an incoming-payment type are statuses other than
                                ' 01 and 02 translated by ISOtoTelepayErrorCodes.
                                If oBabelFile.VB_Profile.FileSetups(oBabelFile.VB_Profile.FileSetups(iFileSetup_ID).FileSetupOut).Enum_ID = valdeNia.BabelFiles.FileType.IncomingPayment Then
                                    If oPayment.StatusCode <> "01" And oPayment.StatusCode <> "02" Then
                                        'If not Nets Bankterminal - Update the statuscode. 
                                        oPayment.StatusCode = ISOtoTelepayErrorCodes(oPayment.StatusCode, oPayment.StatusText, oBabelFile.ImportFormat)
                                    End If
                                End If
                                ' The status is saved before retrieval because the retrieved
                                ' payment replaces the loop variable. The saved code and text are
                                ' then written back onto the retrieved object.
                                If Not vb_Utils.EmptyString(oPayment.REF_Own) Then
                                    'Can't be sure that sStatusCode is set if the payment has been split in pain.001.001.02
                                    sStatusCode = oPayment.StatusCode
                                    sStatusText = oPayment.StatusText

                                    sMsg = LRS(62097, Nothing, Nothing, Nothing)
                                    oPayment = SEBISO20022_RetrievePaymentInfo(bSQLServer, oPayment, oBatch, 1, oConnection, oPayment.REF_Own, False)
                                    'Rearranged code. Was maybe difficult to get the returned info. 23.02.2011
                                    oPayment.StatusCode = sStatusCode
                                    oPayment.StatusText = sStatusText
                                Else

                                    'Can't be sure that sStatusCode is set if the payment has been split in pain.001.001.02
                                    sStatusCode = oBatch.StatusCode
                                    sMsg = LRS(62098, Nothing, Nothing, Nothing)
                                    If SEBISO20022_RetrieveBatchInfo(bSQLServer, oBatch, 1, oConnection) Then
                                        Exit For
                                    Else
                                        Exit For
                                    End If
                                End If
                            Else
                                ' Payments that match none of the conditions are only flagged as
                                ' exported, with no database lookup.
                                oPayment.Exported = True
                            End If
                        Next
                    Else
                        'Can't be sure that sStatusCode is set if the payment has been split in pain.001.001.02
                        sStatusCode = oBabelFile.StatusCode
                        sMsg = LRS(62099, Nothing, Nothing, Nothing)
                        If SEBISO20022_RetrieveBabelFileInfo(bSQLServer, oBabelFile, 1, oConnection) Then
                            If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.NetsNotification Or oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.ISO20022 Then
                                ' For the notification and ISO20022 formats, every batch and
                                ' payment takes the file's import format. Statuses other than 01
                                ' and 02 are translated and copied to each invoice.
                                For Each oBatchInFile In oBabelFile.Batches
                                    oBatchInFile.ImportFormat = oBabelFile.ImportFormat
                                    For Each oPaymentInFile In oBatchInFile.Payments
                                        '02.04.2019 - added code in order to set paymentformat
                                        oPaymentInFile.ImportFormat = oBabelFile.ImportFormat
                                        If oPaymentInFile.StatusCode <> "01" And oPaymentInFile.StatusCode <> "02" Then
                                            'If not Nets Bankterminal - Update the statuscode. 
                                            oPaymentInFile.StatusCode = ISOtoTelepayErrorCodes(oPaymentInFile.StatusCode, oPaymentInFile.StatusText, oBabelFile.ImportFormat)
                                            For Each oInvoice In oPaymentInFile.Invoices
                                                oInvoice.StatusCode = oPaymentInFile.StatusCode
                                            Next oInvoice
                                        End If
                                    Next oPaymentInFile
                                Next oBatchInFile
                            End If
                            Exit For
                        Else
                            Exit For
                        End If
                    End If
                    ' Cleared only for batches that finish the loop normally. An Exit For above
                    ' skips this line for the batch that caused it.
                    oBatch.REF_Own = String.Empty
                Next oBatch

            Next oBabelFile

            sMsg = "Lukker connections"

            ' The connection is released before the status pass, which works only on the objects
            ' in memory.
            If oConnection.State <> Data.ConnectionState.Closed Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing


            'Mark the file with New Status so that it can be deleted by BB
            For Each oBabelFile In oBabelFiles
                ' A file already at 01 or 02 passes its code to all its batches. Otherwise
                ' notification and ISO20022 files become 01 and all other formats 02, for example
                ' an ISO20022 file with an empty status ends as 01 with all batches 01.
                If oBabelFile.StatusCode = "01" Or oBabelFile.StatusCode = "02" Then
                    For Each oBatch In oBabelFile.Batches
                        oBatch.StatusCode = oBabelFile.StatusCode
                    Next oBatch
                Else
                    If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.NetsNotification Or oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.ISO20022 Then
                        oBabelFile.StatusCode = "01"
                        For Each oBatch In oBabelFile.Batches
                            oBatch.StatusCode = "01"
                        Next oBatch
                    Else
                        oBabelFile.StatusCode = "02"
                        For Each oBatch In oBabelFile.Batches
                            oBatch.StatusCode = "02"
                        Next oBatch
                    End If
                End If
            Next
            ' Reached only when every file has been handled. Every failure goes through the Catch
            ' instead.
            Return True

        Catch ex As Exception

            ' The connection is closed and released on failure as well, even if the failure
            ' happened before it was opened or in the middle of the loop.
            If Not oConnection Is Nothing Then
                If oConnection.State <> Data.ConnectionState.Closed Then
                    oConnection.Close()
                End If
                oConnection.Dispose()
                oConnection = Nothing
            End If

            ' The new exception text combines the last step from sMsg with the original message,
            ' so callers get no separate inner exception.
            Throw New Exception("Function: TreatSEBISO20022" & vbCrLf & sMsg & vbCrLf & ex.Message)

        End Try

    End Function

End Module
