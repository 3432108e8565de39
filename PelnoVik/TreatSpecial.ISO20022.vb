' Prepares imported ISO 20022 payment files for export. It first gives each file a message
' reference, optionally splits and merges OCR payments, prunes old history and saves the payment
' data. It then walks every payment to fill in the debit bank's SWIFT code and country, decide
' between domestic and international pay type, and rewrite receiver accounts for UK sort codes,
' Danish FI cards, foreign structured references and Swedish giro or bank accounts. Client
' settings come from one client found while scanning the profile's file setups. Any failure is
' rethrown with the Norwegian step text last stored in sMsg, so each stage updates sMsg before it
' runs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Module TreatSpecial

    ''' <summary>
    ''' Returns True on success; on any exception it rethrows instead of returning, so callers see
    ''' failures as exceptions. iFileSetup_ID is not read here, and bCreateUniqueOwnRef is only
    ''' passed on to ISO20022_SaveData.
    ''' </summary>
    Public Function TreatISO20022(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short, Optional ByRef bCreateUniqueOwnRef As Boolean = True) As Boolean

        Dim oBabel As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext

        Dim lCounter As Integer
        Dim sLastIAccount As String
        Dim lDays As Long
        Dim sSWIFTAddr As String, sCountryCode As String
        Dim sAccountCountryCode As String
        Dim sMsg As String

        'FI-kort variables
        Dim sFI_No As String
        Dim sFI_KID As String
        Dim sFI_Konto As String
        Dim sFI_Kunnr As String
        ' sKunnr holds the FI customer number shared by all invoices of one payment, and bSaveData
        ' records whether every invoice passed FI validation with that same number.
        Dim sKunnr As String, bSaveData As Boolean

        Dim oClient As valdeNia.Client
        ' Becomes True if any client in any file setup has SavePaymentData set; it controls both
        ' the history cleanup and the save call.
        Dim bSavePaymentData As Boolean
        ' Reused per invoice during the foreign-payment step to note whether the invoice reference
        ' already appears as one of its freetexts.
        Dim bAllIDFreeText As Boolean

        TreatISO20022 = True

        ' sMsg always holds the description of the current step, and the Catch block adds it to
        ' the rethrown message.
        sMsg = ""

        Try

            sLastIAccount = ""
            sAccountCountryCode = ""
            sFI_No = ""
            sFI_KID = ""
            sFI_Konto = ""
            sFI_Kunnr = ""
            sKunnr = ""
            bSaveData = True
            bAllIDFreeText = False
            bSavePaymentData = False
            oClient = Nothing

            For Each oBabel In oBabelFiles

                ' Files with no EDI message number get a generated reference before anything is
                ' saved, so each saved file carries one.
                If vb_Utils.EmptyString(oBabel.EDI_MessageNo) Then
                    oBabel.EDI_MessageNo = CreateMessageReference(oBabel, 0)
                End If

            Next

            'Check which client we are working with
            For Each oFilesetup In oBabel.VB_Profile.FileSetups
                ' oClient and oBabel keep the last values their loops visited, so the split,
                ' cleanup, redo-freetext and history-days settings below come from the last client
                ' in the last file setup of the last BabelFile.
                For Each oClient In oFilesetup.Clients
                    If oClient.SavePaymentData Then
                        bSavePaymentData = True
                    End If
                Next
            Next

            ' Payments are visited from last to first because SplitAndMergePaymentsWithOCR may add
            ' or remove payments in the batch, and the batch is reindexed after each call so the
            ' next Item(lCounter) lookup matches the current collection.
            If oClient.ISOSplitOCR Or oClient.ISOSplitOCRWithCredits Then

                For Each oBabel In oBabelFiles
                    For Each oBatch In oBabel.Batches
                        For lCounter = oBatch.Payments.Count To 1 Step -1
                            oPayment = oBatch.Payments.Item(lCounter)
                            SplitAndMergePaymentsWithOCR(oBatch, oPayment, oClient.ISOSplitOCR, oClient.ISOSplitOCRWithCredits)
                            oBatch.ReIndexPayments() 'Reindex BabelPayments
                        Next 'Payment
                    Next 'Batch
                Next 'Babelfile

            End If

            'DELETE OLD PAYMENTS
            If bSavePaymentData Then

                'Delete old records from qualified_match
                sMsg = "Sletter gamle betalingsdata fra database"

                ' HistoryDelDays of zero or less turns off the deletion of old matching records.
                lDays = oClient.HistoryDelDays

                If lDays > 0 Then oBabelFiles.MATCH_RemoveOldPayments(lDays)

            End If

            sMsg = "Lagrer betalingsdata til database"
            ' The save runs before the per-payment changes below, so the stored data reflects the
            ' payments after the OCR split but before SWIFT codes, pay types and accounts are
            ' rewritten.
            oBabelFiles.ISO20022_SaveData(False, False, True, False, bCreateUniqueOwnRef, bSavePaymentData)

            'Fill Field BANK_I_SWIFTCode of class Payment
            sMsg = "Sjekker klient/kontooppsett"
            For Each oBabel In oBabelFiles

                For Each oBatch In oBabel.Batches

                    For Each oPayment In oBatch.Payments

                        'Do not look up the BANK_I_SWIFTCode the whole time. Assume that accounts from the same client
                        '  are all located with the same bank
                        If sLastIAccount <> Trim$(oPayment.I_Account) Then

                            sLastIAccount = Trim$(oPayment.I_Account)
                            sSWIFTAddr = ""
                            sAccountCountryCode = ""

                            ' These Special values skip the profile lookup and force the debit
                            ' bank to DNBANOKK in Norway.
                            If (oBabel.Special = "DNBMULTIKONTO") Or (oBabel.Special = "DNBNOR VERDIPAPIR") Or (oBabel.Special = "TORDARIX") Or (oBabel.Special = "TALVOVIK_INCREASE") Then
                                sSWIFTAddr = "DNBANOKK"
                                sCountryCode = "NO"
                            Else
                                'Find the SWIFTAddr and Countrycode for this account
                                FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFTAddr, False, sCountryCode, sAccountCountryCode)
                            End If

                        End If


                        ' Every payment is stamped with the cached debit-bank values, and
                        ' PayTypeSetInImport is cleared because the pay type may be decided again
                        ' in this pass.
                        oPayment.BANK_I_SWIFTCode = sSWIFTAddr
                        oPayment.BANK_I_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT
                        oPayment.BANK_AccountCountryCode = sCountryCode
                        oPayment.PayTypeSetInImport = False

                        If oPayment.PayType = "D" Or oPayment.PayType = "I" Then
                            'Always check if IBAN account is domestic or foreign
                            If IsPaymentDomestic(oPayment, sSWIFTAddr, False, True, True, sAccountCountryCode) Then
                                If Not vb_Utils.IsIBANNumber(oPayment.E_Account, False, False, "") And oPayment.PayType = "I" Then
                                    oPayment.PayType = "D"
                                End If
                            Else
                                oPayment.PayType = "I"
                                If vb_Utils.EmptyString(oPayment.E_Account) Then
                                    oPayment.E_Account = "ERROR"
                                End If
                            End If
                        Else
                            'Check if countrycode has been stated
                            If vb_Utils.EmptyString(oPayment.I_CountryCode) Then
                                ' For other pay types a missing I_CountryCode is filled from the
                                ' debit country, or else from characters 5-6 of the debit BIC; for
                                ' example DNBANOKK gives NO.
                                If vb_Utils.EmptyString(sCountryCode) Then
                                    If sSWIFTAddr.Length > 6 Then
                                        sCountryCode = sSWIFTAddr.Substring(4, 2)
                                    End If
                                End If
                                oPayment.I_CountryCode = sCountryCode
                            End If

                        End If

                        ' A receiver bank country that is not two characters long is taken from
                        ' characters 5-6 of the receiver BIC when that BIC has more than six
                        ' characters.
                        If Len(Trim$(oPayment.BANK_CountryCode)) <> 2 Then
                            'Bestem landskode
                            If Len(oPayment.BANK_SWIFTCode.Trim) > 6 Then  'Hva er beste måte å finne landskode på?
                                oPayment.BANK_CountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2)
                            End If
                        End If

                        sLastIAccount = Trim$(oPayment.I_Account)

                        ' A debit BIC starting with DNBAUS marks a US account at that bank;
                        ' non-international USD payments from it are sent as ACH, but only under
                        ' the two integrator setups checked here.
                        If Left$(oPayment.BANK_I_SWIFTCode, 6) = "DNBAUS" And oPayment.PayType <> "I" And oPayment.MON_InvoiceCurrency = "USD" Then
                            If IsThisZENMETROIntegrator() Or IsThisDNBXMLIntegrator() Then
                                oPayment.DnBNORTBIPayType = "ACH"
                            End If

                        End If

                        'enable payment to UK by using the UK rail (mis)code
                        '----------------------------------------------------------
                        If oPayment.PayType = "D" And Left$(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP" Then

                            ' A GB IBAN is split into its 6-digit sort code (characters 9-14) and
                            ' 8-digit account (the last 8). For example GB29NWBK60161331926819
                            ' gives branch 601613 and account 31926819. Payments to own account
                            ' keep the full IBAN, and only the account country is set.
                            If vb_Utils.IsIBANNumber(oPayment.E_Account, True, False, "") <> Scripting.Tristate.TristateFalse Then
                                If Not oPayment.ToOwnAccount Then
                                    oPayment.BANK_BranchNo = Mid$(oPayment.E_Account, 9, 6)
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                    oPayment.E_Account = Right$(oPayment.E_Account, 8)
                                End If
                                oPayment.BANK_AccountCountryCode = "GB"
                            End If

                        End If

                        ' FI-card conversion runs only when both the receiver bank and the debit
                        ' account are Danish.
                        If oPayment.BANK_CountryCode = "DK" And sCountryCode = "DK" Then
                            ' ZenmeTro has logic to validate FI cards
                            'First check if this could be a payment using FI-kort

                            If oPayment.Structured Or vb_Utils.IsOutgoingKIDPayment(oPayment.PayCode) Then  'Structured if typecode =71, only checking on text if freetext in first line begins with *71.

                                'FI Kort 71
                                'String contained a BBS-compliant FI-number
                                'Transform the 22 figures into the account number in the first 11 figures
                                'Remove possible dashes (-)
                                sMsg = "Leter etter FI-kort 71." & " Navn: "
                                ' First pass: every invoice reference must be a valid FI string,
                                ' and all of them must share the same customer number (part 1 of
                                ' SplitFI without dashes). One failure or mismatch cancels the
                                ' conversion for the whole payment.
                                sKunnr = ""
                                bSaveData = True
                                For Each oInvoice In oPayment.Invoices
                                    If ValidateFI(Trim(oInvoice.Unique_Id), sFI_No, sFI_KID, sFI_Konto, valdeNia.BabelFiles.FileType.Unknown, sFI_Kunnr, False) Then
                                        If sKunnr = "" Then
                                            sKunnr = Replace(SplitFI(Trim(oInvoice.Unique_Id), 1), "-", "")
                                        ElseIf sKunnr = Replace(SplitFI(Trim(oInvoice.Unique_Id), 1), "-", "") Then
                                            'Kunnr ok
                                        Else
                                            bSaveData = False
                                            Exit For
                                        End If
                                    Else
                                        bSaveData = False
                                        Exit For
                                    End If
                                Next
                                ' Second pass, run only when all invoices passed: the payment
                                ' becomes pay code 317 with the shared customer number as receiver
                                ' account. Each reference is replaced by SplitFI part 2 with
                                ' dashes removed and its first two characters dropped.
                                If bSaveData Then
                                    oPayment.PayCode = "317"
                                    oPayment.Structured = True
                                    oPayment.E_Account = sKunnr
                                    For Each oInvoice In oPayment.Invoices
                                        If ValidateFI(Trim(oInvoice.Unique_Id), sFI_No, sFI_KID, sFI_Konto, valdeNia.BabelFiles.FileType.Unknown, sFI_Kunnr, False) Then
                                            oInvoice.Unique_Id = Replace(SplitFI(Trim(oInvoice.Unique_Id), 2), "-", "").Substring(2)
                                        End If
                                    Next
                                End If
                            Else

                                'Could this be FI Kort 71 ?
                                sKunnr = ""
                                ' Unstructured payments qualify only when every invoice's first
                                ' freetext, after trimming, starts with *71 and is 26 characters
                                ' long. The leading * is removed before validation. A payment with
                                ' no invoices still passes, leaving E_Account set to an empty
                                ' customer number.
                                bSaveData = True
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.Freetexts.Count > 0 Then ' XNET 20.01.2014 - vblank can be *71 - rows
                                        If Left(Trim(oInvoice.Freetexts.Item(1).Text), 3) = "*71" And Len(Trim(oInvoice.Freetexts.Item(1).Text)) = 26 Then
                                            'XokNet 13.12.2012 - Added the last "-" to be deleted

                                            sMsg = "Leter etter FI-kort 71." & " Navn: "

                                            If ValidateFI(Trim(oInvoice.Freetexts.Item(1).Text).Substring(1), sFI_No, sFI_KID, sFI_Konto, valdeNia.BabelFiles.FileType.Unknown, sFI_Kunnr, False) Then
                                                If sKunnr = "" Then
                                                    sKunnr = Replace(SplitFI(Trim(oInvoice.Freetexts.Item(1).Text).Substring(1), 1), "-", "")
                                                ElseIf sKunnr = Replace(SplitFI(Trim(oInvoice.Freetexts.Item(1).Text).Substring(1), 1), "-", "") Then
                                                    'Kunnr ok
                                                Else
                                                    bSaveData = False
                                                    Exit For
                                                End If
                                            Else
                                                bSaveData = False
                                                Exit For
                                            End If
                                        Else
                                            bSaveData = False
                                            Exit For
                                        End If
                                    Else
                                        bSaveData = False
                                        Exit For
                                    End If
                                Next
                                If bSaveData Then
                                    oPayment.PayCode = "317"
                                    oPayment.Structured = True
                                    oPayment.E_Account = sKunnr
                                    ' Only the Unique_Id is replaced here; the *71 freetext line
                                    ' stays on the invoice.
                                    For Each oInvoice In oPayment.Invoices
                                        If ValidateFI(Trim(oInvoice.Freetexts.Item(1).Text).Substring(1), sFI_No, sFI_KID, sFI_Konto, valdeNia.BabelFiles.FileType.Unknown, sFI_Kunnr, False) Then
                                            oInvoice.Unique_Id = Replace(SplitFI(Trim(oInvoice.Freetexts.Item(1).Text).Substring(1), 2), "-", "").Substring(2)
                                        End If
                                    Next
                                End If
                            End If

                        End If

                        ' When the receiver bank's country differs from the debit account's
                        ' country, structured references cannot be sent as-is. Each non-empty
                        ' Unique_Id is copied into a freetext unless an identical freetext already
                        ' exists, then cleared, and a KID pay code is changed to 150.
                        If sCountryCode <> oPayment.BANK_CountryCode And oPayment.BANK_CountryCode <> "" Then
                            ' foreign payments, must add freetext in accordance with DnBNOR instructions
                            For Each oInvoice In oPayment.Invoices
                                If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then

                                    bAllIDFreeText = False
                                    For Each oFreetext In oInvoice.Freetexts
                                        If oFreetext.Text = oInvoice.Unique_Id Then
                                            bAllIDFreeText = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bAllIDFreeText Then
                                        oFreetext = oInvoice.Freetexts.Add("")
                                        oFreetext.Text = oInvoice.Unique_Id
                                    End If
                                    oInvoice.Unique_Id = ""

                                    If vb_Utils.IsOutgoingKIDPayment(oPayment.PayCode) Then
                                        oPayment.PayCode = "150"
                                    End If
                                End If
                            Next

                        End If

                        'XOKNET 28.06.2012
                        'Convert financial numbers to 11 signs.
                        If sCountryCode = "SE" And oPayment.BANK_CountryCode = "SE" And Len(oPayment.E_Account) > 2 Then
                            'if no other account is stated, and paymentype is KI, convert the account 952-0000000 to Finanskonto
                            If oPayment.MON_InvoiceCurrency = "SEK" Then


                                sMsg = "Bestemmer kontotype for svenske betalinger." & " Navn: "
                                If oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.NotSpecified Then
                                    ' An explicit prefix wins: PG means Postgiro, BG means
                                    ' Bankgiro unless the account is 22 characters long, and BK
                                    ' means bank account. The prefix is removed from the account.
                                    If oPayment.E_Account.ToUpper.Substring(0, 2) = "PG" Then
                                        oPayment.E_Account = oPayment.E_Account.ToUpper.Substring(2)
                                        oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Postgiro
                                        oPayment.PayType = "D"
                                    ElseIf oPayment.E_Account.ToUpper.Substring(0, 2) = "BG" And oPayment.E_Account.Length <> 22 Then
                                        oPayment.E_Account = oPayment.E_Account.ToUpper.Substring(2)
                                        oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankgiro
                                        oPayment.PayType = "D"
                                    ElseIf oPayment.E_Account.ToUpper.Substring(0, 2) = "BK" Then
                                        oPayment.E_Account = oPayment.E_Account.ToUpper.Substring(2)
                                        ' For BK accounts longer than five characters, the first
                                        ' four characters become the account prefix; for example
                                        ' BK1234567890 gives prefix 1234 and account 567890.
                                        If oPayment.E_Account.Length > 5 Then
                                            'XokNET 14.01.2013
                                            'Added next line to deal with account number so long that it looks like there
                                            ' is a bank prefix in the account number
                                            oPayment.E_AccountPrefix = oPayment.E_Account.Substring(0, 4)
                                            oPayment.E_Account = oPayment.E_Account.Substring(4)
                                        End If
                                        oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankaccount
                                        oPayment.PayType = "D"
                                    ElseIf oPayment.BANK_SWIFTCode = "BGABSESSMUL" Or oPayment.BANK_SWIFTCode = "BGABSESG" Or oPayment.BANK_SWIFTCode = "BGABSESS" Then
                                        oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankgiro
                                        oPayment.PayType = "D"
                                    ElseIf oPayment.BANK_SWIFTCode = "NDEASESSPGI" Then
                                        'XokNET 09.12.2015 - added next line
                                        oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Postgiro
                                        oPayment.PayType = "D"
                                    ElseIf oPayment.E_Account.ToUpper.Substring(0, 2) = "SE" And Mid(oPayment.E_Account, 3, 10) = "9500009960" Then
                                        oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Postgiro
                                        oPayment.PayType = "D"
                                    Else

                                        'XNET 11.06.2013 - added next If .... End If to qualify on SEK IBAN-account (Only to Swedish accounts)
                                        If vb_Utils.IsIBANNumber(oPayment.E_Account, False, True, "") And oPayment.E_Account.Substring(0, 2) = "SE" Then
                                            oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankaccount
                                            oPayment.PayType = "D"
                                        ElseIf Mid(oPayment.E_Account, Len(oPayment.E_Account.Trim) - 1, 1) = "-" Then
                                            oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Postgiro
                                            oPayment.PayType = "D"
                                            'xokNET 22.12.2010 - added next elseif
                                        ElseIf Mid(oPayment.E_Account, Len(oPayment.E_Account.Trim) - 4, 1) = "-" Then
                                            oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankgiro
                                            oPayment.PayType = "D"
                                            'end addition
                                        Else
                                            ' With no telling dash, the length without dashes
                                            ' decides: fewer than 9 characters is Bankgiro,
                                            ' otherwise it is a bank account whose first four
                                            ' digits become the prefix.
                                            oPayment.E_Account = oPayment.E_Account.Replace("-", "")
                                            If Len(oPayment.E_Account.Trim) < 9 Then
                                                oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankgiro
                                            Else
                                                oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankaccount
                                                'XokNET 27.09.2013
                                                'Need to take care of what internat client sends as accounttype
                                                If oPayment.E_Account.Length > 5 Then
                                                    oPayment.E_AccountPrefix = oPayment.E_Account.Substring(0, 4)
                                                    'XokNET 07.01.2014
                                                    If Not IsZenmeTro(oBabel.BankByCode) And oBabel.Special <> "RALNOFEN" Then
                                                        oPayment.E_Account = oPayment.E_Account.Substring(4)
                                                    End If
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                                'Replace all dashes ("-") with empty string
                                oPayment.E_Account = Replace(oPayment.E_Account, "-", "")
                            End If
                        End If

                        ' The SEPA flag is only ever set to True here, never cleared, so a flag
                        ' set earlier stays set.
                        If IsSEPAPayment(oPayment, oPayment.BANK_I_SWIFTCode, True, False) Then
                            oPayment.IsSEPA = True
                        End If

                        If oClient.ISOSRedoFreetextToStruct Then
                            oPayment.ISOSRedoFreetextToStruct()
                        End If

                    Next oPayment

                    ' Set after all payments in the batch were checked, which tells later steps
                    ' that IsSEPA on this batch's payments has been decided.
                    oBatch.IsSEPAPaymentSet = True

                Next oBatch

            Next oBabel

        Catch ex As Exception

            TreatISO20022 = False

            ' The rethrown message combines the function name, the last step text and the original
            ' error message; the original exception is not attached as the inner exception.
            Throw New Exception("Function: TreatISO20022" & vbCrLf & sMsg & vbCrLf & ex.Message)

        End Try

    End Function

End Module
