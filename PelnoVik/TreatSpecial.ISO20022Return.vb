' Prepares ISO 20022 status and return files for export: each payment, batch or whole file is
' matched against data saved when the original order was sent, and status codes are spread across
' the object tree. TreatISO20022_Return walks files, batches and payments, decides per payment
' whether a return record is built, finds the owning client by account, then restores stored data
' through the ISO20022_Retrieve* helpers over one shared OleDb connection. Payments split into
' units are appended to their batch with SpecialMark set, so the same walk skips them.
' SEBISO20022_RetrieveBabelFileInfo rebuilds a file's batches and payments from stored rows that
' carry the file's File_id.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.IO
Partial Module TreatSpecial

    ''' <summary>
    ''' Returns True on success and otherwise throws a PaymentException. bSavedData is ByRef and is
    ''' rewritten per account, so the caller sees the last value used. The walk has three levels:
    ''' payment-level return when a batch has REF_Own or import format 93 or 109; batch-level
    ''' retrieval when a chosen payment has no own reference; and file-level retrieval for other
    ''' batches. After that, file and batch status codes are normalised, and payments with no
    ''' I_Account get the last account handled.
    ''' </summary>
    Public Function TreatISO20022_Return(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short, Optional ByRef bSavedData As Boolean = False, Optional ByVal bSilent As Boolean = False) As Boolean

        Dim sMySQL As String = ""
        Dim oInvoice As valdeNia.Invoice
        Dim oInvoice2 As valdeNia.Invoice
        Dim oPayment As valdeNia.Payment
        Dim oPayment2 As valdeNia.Payment
        Dim oPayment3 As valdeNia.Payment
        Dim iCount As Long
        Dim iCount2 As Long
        Dim iCount3 As Long
        Dim oBatch As valdeNia.Batch
        Dim oBatch2 As valdeNia.Batch
        Dim sOldAccount As String = ""
        Dim sISOLastAccountUsed As String = ""
        Dim sStatusCode As String
        Dim sTmp As String
        Dim sOld As String
        Dim sOldE_Name As String
        Dim lOldIndex As Long = 0
        Dim sCurrency As String
        Dim bProduceReturnStructure As Boolean = False
        Dim bAccountFound As Boolean = False
        Dim bExportPayment As Boolean
        Dim bExportBatch As Boolean = False
        Dim bShowFromParty As Boolean
        Dim oClient As valdeNia.Client = Nothing
        Dim l As Integer
        Dim aUnits As Double(,)
        Dim sConnectionString As String = ""
        Dim bConvertedFromOCR As Boolean = False
        Dim bUseSQLServer As Boolean = False
        Dim lIndex As Long
        Dim iCounter As Integer
        Dim myBB_AccessConnection As System.Data.OleDb.OleDbConnection
        Dim dOrigAmount As Double = 0
        Dim sOrigCurrency As String = String.Empty
        Dim dExchangeRateLocalCurrency As Double = 0
        Dim dExchangeRateAccount As Double = 0
        Dim iOrigFilenameOutID As Integer = 0
        Dim iOrigFormatID As Integer = 0
        Dim bOrigProfileInUse As Boolean = False
        Dim oOrigProfile As valdeNia.Profile = Nothing
        Dim oOrigCargo As valdeNia.Cargo = Nothing
        Dim sOrigClientNo As String = String.Empty
        Dim sOrigStatusCode As String
        Dim sOrigTransferCurrency As String = String.Empty
        Dim sOrigAccountCurrency As String = String.Empty
        Dim sOrigDatePayment As String = String.Empty
        Dim sOrigDateValue As String = String.Empty
        Dim sBankInPayment As String = String.Empty

        ' sMySQL is updated before each major step and goes into the message of the wrapped
        ' exception, so a failure shows which step was running.
        Try

            sMySQL = "Start av funksjonen"

            ' Only the profile of the first file is checked. The loop turns bSavedData on if any
            ' client asks for payment data to be saved, and that decides whether the database
            ' connection below is opened.
            If oBabelFiles.Count > 0 Then
                'Check if told to save data for any Client in any FileSetup
                For Each oFilesetup In oBabelFiles.Item(1).VB_Profile.FileSetups
                    For Each oClient In oFilesetup.Clients
                        If oClient.SavePaymentData Then
                            bSavedData = True
                        End If
                        ' XNET 01.02.2012
                        bConvertedFromOCR = oClient.EndToEndRefFromPelnoVik
                    Next oClient
                Next oFilesetup
            End If

            ' The connection is opened once here and passed to every retrieval helper. It is
            ' closed both after the loop and in the Catch block.
            If bSavedData Then
                bUseSQLServer = BB_UseSQLServer()
                sConnectionString = FindBBConnectionString(True)
                myBB_AccessConnection = New OleDb.OleDbConnection(sConnectionString)
                myBB_AccessConnection.Open()
            End If

            For Each oBabelFile In oBabelFiles
                bShowFromParty = False
                ' The output setup is found through the FileSetupOut index of the given setup.
                ' When its Enum_ID is a Telepay format, statuses are translated to Telepay codes
                ' and REF_Own is cleared on batches later.
                If valdeNia.bb_utils.IsTelepay(oBabelFile.VB_Profile.FileSetups(oBabelFile.VB_Profile.FileSetups(iFileSetup_ID).FileSetupOut).Enum_ID) Then
                    bShowFromParty = True
                End If
                For Each oBatch In oBabelFile.Batches
                    ' Batches with their own reference, or import format 93 or 109, are handled
                    ' payment by payment. Any other batch goes to the file-level branch in the
                    ' Else below.
                    If Not EmptyString(oBatch.REF_Own) Or oBatch.ImportFormat = 93 Or oBatch.ImportFormat = 109 Then
                        For Each oPayment In oBatch.Payments
                            ' Payments appended by the unit split further down carry this mark.
                            ' They already hold retrieved data, so they are not processed again;
                            ' only the flag is cleared.
                            If oPayment.SpecialMark Then
                                'This is a Payment added manually by the program / no original Batch / Payment
                                'Set SpecialMark to false and go to next Payment.
                                oPayment.SpecialMark = False
                            Else
                                ' The decision is made in layers. The bank-specific rules come
                                ' first, then the format 109 rule, then the Special rules. Each
                                ' later layer overwrites the earlier result, so DRANONEX,
                                ' GARMELIX_SINGAPORE and RENLETIA_RETURN always have the final
                                ' word.
                                bProduceReturnStructure = True
                                If Not valdeNia.bb_utils.IsISO20022ReturnFile(oBatch.ImportFormat) Then
                                    bProduceReturnStructure = False
                                Else
                                    ' 07.08.2008 - this goes only for SEB
                                    If IsSEB(oBabelFile.BankByCode) Then
                                        ' Format 90 is always returned. Other formats are returned
                                        ' only when REF_Bank1 starts with "STOESI".
                                        If oBatch.ImportFormat = 90 Then
                                            bProduceReturnStructure = True
                                        ElseIf Left(oPayment.REF_Bank1, 6) <> "STOESI" Then
                                            bProduceReturnStructure = False
                                        End If
                                        ' 04.10.2013 Every status given with reference STONCM can be returned in the same file
                                        If (oBabelFiles.Item(1).Special = "DRANONEX" Or oBabelFiles.Item(1).Special = "DRANONEX_RETURN") Then
                                            ' Under the DRANONEX specials, a REF_Bank1 starting
                                            ' with "STONCM" turns return back on even after the
                                            ' prefix test above has turned it off.
                                            If Left(oPayment.REF_Bank1, 6) = "STONCM" Then
                                                bProduceReturnStructure = True
                                            End If
                                        End If
                                        'Added 15.02.2008
                                    ElseIf IsDanskeBank(oBabelFile.BankByCode) Then
                                        ' Both E_Name and REF_Own must be non-empty.
                                        If Not EmptyString(oPayment.E_Name) And Not EmptyString(oPayment.REF_Own) Then
                                            ' 24.02.2010 - endret linjen under fra REF_Bank1 til REF_own
                                            ' 10.10.2013 - Nå må begge være fylt ut
                                            bProduceReturnStructure = True
                                            If oBatch.ImportFormat = 93 Then
                                                'Only for XML_INN, if multiple - don't return last hit.
                                                If (Len(oPayment.REF_EndToEnd) - Len(Replace(oPayment.REF_EndToEnd, "-", ""))) <> 2 Then
                                                    bProduceReturnStructure = False
                                                End If
                                            End If
                                        ElseIf (oBatch.ImportFormat = 90 Or oBatch.ImportFormat = 91) Then
                                            ' 22.09.2014
                                            ' Must accept files that are without REF_Own in payment.
                                            bProduceReturnStructure = True
                                            ' For formats 90 and 91 a payment is dropped only when
                                            ' REF_Own and REF_EndToEnd are both empty. One of them
                                            ' alone is enough to keep it.
                                            If EmptyString(oPayment.REF_Own) And EmptyString(oPayment.REF_EndToEnd) Then
                                                ' 17.10.2013 Nå må begge være tomme
                                                bProduceReturnStructure = False
                                            End If
                                        Else
                                            bProduceReturnStructure = False
                                        End If
                                        ' 04.10.2013 All status can be returned for this client
                                        If oBabelFiles.Item(1).Special = "KARONARETURN" Then
                                            bProduceReturnStructure = True
                                        End If
                                    End If
                                End If

                                'EndToEnd reference of the form NNNNNNNN-NNNN-NNNN.  sk 05.12.2016
                                If oBatch.ImportFormat = 109 Then
                                    sOld = oPayment.REF_EndToEnd
                                    ' The reference must have exactly two hyphens, and all three
                                    ' parts must be numeric. "12345678-1234-1234" passes.
                                    ' "12345678-AB12-1234" fails at part 2, and "12345678-1234"
                                    ' fails the hyphen count.
                                    If (Len(sOld) - Len(Replace(sOld, "-", ""))) = 2 Then
                                        If IsNumeric(xDelim(sOld, "-", 1, "", "", "")) And IsNumeric(xDelim(sOld, "-", 2, "", "", "")) And IsNumeric(xDelim(sOld, "-", 3, "", "", "")) Then
                                            bProduceReturnStructure = True
                                        Else
                                            bProduceReturnStructure = False
                                        End If
                                    Else
                                        bProduceReturnStructure = False
                                    End If
                                End If

                                'If special files are used, we need to jump out
                                If oBabelFiles.Item(1).Special = "RENLETIA_RETURN" Then
                                    ' This is an exact match on the whole of REF_Bank1, unlike the
                                    ' six-character prefix test used in the bank branch.
                                    If oPayment.REF_Bank1 = "STOESI" Then
                                        bProduceReturnStructure = True
                                        If oPayment.Exported Then
                                            ' Is this function called two times, and records are already sent to ESTA
                                            bProduceReturnStructure = False
                                        End If
                                    Else
                                        bProduceReturnStructure = False
                                    End If
                                End If
                                ' 03.04.2014 Alt som kommer inn skal returneres
                                If oBabelFiles.Item(1).Special = "DRANONEX" Or oBabelFiles.Item(1).Special = "DRANONEX_RETURN" Then
                                    bProduceReturnStructure = True
                                End If
                                'Special handling of return of camt.054-files (Pos-files with different user references for same jobnumber)  sk 23.06.2016
                                If oBabelFiles.Item(1).Special = "GARMELIX_SINGAPORE" Then
                                    ' Only a purely numeric end-to-end reference of exactly 24
                                    ' characters qualifies. A 23-digit value or one containing
                                    ' letters is not returned.
                                    If IsNumeric(oPayment.REF_EndToEnd) And oPayment.REF_EndToEnd.Length = 24 Then
                                        bProduceReturnStructure = True
                                        ' Copy info to Batch.REF_Own for easier treatment in TreatStatusMessage
                                        oBatch.REF_Own = oPayment.REF_Own
                                        ' Clearing the payment's REF_Own means the own-reference
                                        ' test below fails. Unless the bank/format condition there
                                        ' holds, the payment goes to the batch-level branch, which
                                        ' reads the reference copied to the batch.
                                        oPayment.REF_Own = ""
                                    Else
                                        bProduceReturnStructure = False
                                    End If
                                End If

                                If bProduceReturnStructure Then
                                    ' With no I_Account there is no client lookup. bSavedData
                                    ' keeps its current value, and bExportBatch comes from the
                                    ' flag read while scanning the profile at the top.
                                    If EmptyString(oPayment.I_Account) Then
                                        ' 07.03.2018 ClientID
                                        bExportBatch = bConvertedFromOCR

                                    ElseIf oPayment.I_Account <> sISOLastAccountUsed Then
                                        bAccountFound = False
                                        ' This is reset so that only the matched client's
                                        ' SavePaymentData counts. If VB_ProfileInUse is False, or
                                        ' no account matches, bSavedData stays False for this
                                        ' payment.
                                        bSavedData = False
                                        If oPayment.VB_ProfileInUse Then
                                            For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If oaccount.Account = oPayment.I_Account Then
                                                            sISOLastAccountUsed = oPayment.I_Account
                                                            bAccountFound = True
                                                        ElseIf Not EmptyString(oaccount.ConvertedAccount) And Trim(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                                            bAccountFound = True
                                                        ElseIf oaccount.Account = "00000000000" Then
                                                            ' Special for converting SEB ISO.. all accounts can return, use 00000000000 as converted account
                                                            bAccountFound = True
                                                        End If
                                                        ' The three Exit For checks stop at the first
                                                        ' matching account in setup, client and account
                                                        ' order. That first client's settings are the ones
                                                        ' used.
                                                        If bAccountFound Then
                                                            ' 07.03.2018 ClientID
                                                            bExportBatch = oClient.EndToEndRefFromPelnoVik 'XNET 01.02.2012
                                                            If oClient.SavePaymentData Then
                                                                bSavedData = True
                                                            End If
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bAccountFound Then
                                                    Exit For
                                                End If
                                            Next oFilesetup
                                        End If
                                    End If

                                    'Handling of Danske Bank according to new format. 15.02.2008 TJ
                                    If IsDanskeBank(oBabelFile.BankByCode) And (oBatch.ImportFormat = 90 Or oBatch.ImportFormat = 91) Then
                                        ' For these formats the lookup key is the end-to-end
                                        ' reference. It is copied into REF_Own and saved-data
                                        ' retrieval is forced, whatever the client settings are.
                                        bSavedData = True
                                        oPayment.REF_Own = oPayment.REF_EndToEnd
                                    End If

                                    'Need to convert the exchange rate back to 100 instead of kr. 1,00.
                                    If IsDanskeBank(oBabelFile.BankByCode) And oBatch.ImportFormat = 93 Then
                                        oPayment.MON_AccountExchRate = RecalculateExcRateTo100(oPayment.MON_AccountExchRate, oPayment.MON_InvoiceCurrency)
                                        oPayment.MON_LocalExchRate = RecalculateExcRateTo100(oPayment.MON_LocalExchRate, oPayment.MON_InvoiceCurrency)
                                    End If

                                    If bShowFromParty Then
                                        ' "01" and "02" are kept as they are. Any other ISO status
                                        ' is mapped through ISOtoTelepayErrorCodes using the
                                        ' status text and the file's import format.
                                        If oPayment.StatusCode <> "01" And oPayment.StatusCode <> "02" Then
                                            oPayment.StatusCode = ISOtoTelepayErrorCodes(oPayment.StatusCode, oPayment.StatusText, oBabelFile.ImportFormat)
                                        End If
                                    End If
                                    ' 05.10.2015 added next If
                                    If Not EmptyString(oPayment.REF_Own) Or ((IsDanskeBank(oBabelFile.BankByCode) Or oBabelFile.BankByCode = 47008) And (oBatch.ImportFormat = 90 Or oBatch.ImportFormat = 91)) Then
                                        ' has to retrieve data from own system
                                        If bSavedData Then
                                            ' The status the bank reported is saved here and
                                            ' written back after retrieval, because retrieval
                                            ' replaces oPayment with stored data.
                                            sOld = oPayment.StatusCode
                                            sOldE_Name = oPayment.StatusText
                                            sMySQL = LRS(62097, Nothing, Nothing, Nothing)
                                            If RunTime() And (oBabelFiles.Item(1).Special <> "VALROBEX_OW_FROMBANK") Then
                                                ' This is the single-step path: one call returns the
                                                ' refreshed payment and no units are split off.
                                                oPayment = ISO20022_RetrievePaymentInfo(bUseSQLServer, oPayment, oBatch, 1, myBB_AccessConnection, oPayment.REF_Own, False, bExportBatch)
                                            Else
                                                ' These fields are captured before oPayment is
                                                ' replaced. Every unit below, including the new
                                                ' payments, is then built from the same values of
                                                ' the incoming payment and not from values already
                                                ' overwritten by unit 0.
                                                sBankInPayment = oPayment.REF_Bank1
                                                dOrigAmount = oPayment.MON_InvoiceAmount
                                                sOrigCurrency = oPayment.MON_InvoiceCurrency
                                                dExchangeRateLocalCurrency = oPayment.MON_LocalExchRate
                                                dExchangeRateAccount = oPayment.MON_AccountExchRate

                                                lOldIndex = oPayment.Index
                                                iOrigFilenameOutID = oPayment.VB_FilenameOut_ID
                                                iOrigFormatID = oPayment.ImportFormat
                                                bOrigProfileInUse = oPayment.VB_ProfileInUse
                                                If bOrigProfileInUse Then
                                                    oOrigProfile = oPayment.VB_Profile
                                                End If
                                                oOrigCargo = oPayment.Cargo
                                                sOrigClientNo = oPayment.VB_ClientNo
                                                sOrigStatusCode = oPayment.StatusCode
                                                ' The currencies and dates are captured only for
                                                ' status "02". For other statuses they keep their
                                                ' earlier values, or String.Empty if no earlier
                                                ' payment set them.
                                                If oPayment.StatusCode = "02" Then
                                                    'Values for BSU wich converts from 02 to 13
                                                    sOrigTransferCurrency = oPayment.MON_TransferCurrency
                                                    sOrigAccountCurrency = oPayment.MON_AccountCurrency
                                                    sOrigDatePayment = oPayment.DATE_Payment
                                                    sOrigDateValue = oPayment.DATE_Value
                                                End If

                                                ReDim aUnits(2, 0)
                                                ' The second dimension of aUnits indexes units. Rows
                                                ' 0, 1, 2, 4 and 5 of each column are passed on to
                                                ' build that unit's payment.
                                                aUnits = ISO20022_RetrievePaymentInfoPreProcess(bUseSQLServer, 1, myBB_AccessConnection, oPayment.REF_Own, False, bExportBatch, oPayment, bSilent)
                                                For l = 0 To aUnits.GetUpperBound(1)
                                                    ' With three units (upper bound 2), the incoming
                                                    ' payment is updated for unit 0, and two new
                                                    ' payments are appended to the batch for units 1 and
                                                    ' 2. Each new payment holds one invoice and is
                                                    ' marked so it is not exported or reprocessed.
                                                    If l = 0 Then
                                                        ' Update "first" payment object for unit 0 / the only unit for "single" payments
                                                        oPayment = ISO20022_RetrievePaymentInfoBasedOnIDs(bUseSQLServer, oPayment, oBatch, 1, myBB_AccessConnection, oPayment.REF_Own, False, bExportBatch, lOldIndex, sBankInPayment, dOrigAmount, sOrigCurrency, dExchangeRateLocalCurrency, dExchangeRateAccount, iOrigFilenameOutID, iOrigFormatID, bOrigProfileInUse, oOrigProfile, oOrigCargo, sOrigClientNo, sOrigStatusCode, aUnits(4, l), sOrigTransferCurrency, aUnits(5, l), sOrigAccountCurrency, sOrigDatePayment, sOrigDateValue, aUnits(0, l), aUnits(1, l), aUnits(2, l))
                                                    Else
                                                        ' Add new "fake" Payment object for each unit, only one invoice per payment
                                                        ' Use info from original payment for present, then update with unit-info
                                                        oPayment2 = New valdeNia.Payment
                                                        oPayment2 = ISO20022_RetrievePaymentInfoBasedOnIDs(bUseSQLServer, oPayment2, oBatch, 1, myBB_AccessConnection, oPayment.REF_Own, False, bExportBatch, lOldIndex, sBankInPayment, dOrigAmount, sOrigCurrency, dExchangeRateLocalCurrency, dExchangeRateAccount, iOrigFilenameOutID, iOrigFormatID, bOrigProfileInUse, oOrigProfile, oOrigCargo, sOrigClientNo, sOrigStatusCode, aUnits(4, l), sOrigTransferCurrency, aUnits(5, l), sOrigAccountCurrency, sOrigDatePayment, sOrigDateValue, aUnits(0, l), aUnits(1, l), aUnits(2, l))
                                                        'Add new payment to the batch
                                                        oPayment2 = oBatch.Payments.VB_AddWithObject(oPayment2) ' 24.11.2017: VB_AddWithObject: Will do code difference depending on profile setting
                                                        oPayment2.SpecialMark = True 'Used to mark a payment that is not an original Batch / Payment (do not export this payment)
                                                    End If
                                                Next
                                            End If
                                            ' The reported status and text are written back onto
                                            ' the refreshed payment, which is oPayment for unit 0
                                            ' or the single-step result.
                                            oPayment.StatusCode = sOld
                                            oPayment.StatusText = sOldE_Name
                                            ' The last account is remembered here and used at the
                                            ' end to fill payments that have no I_Account.
                                            sOldAccount = oPayment.I_Account

                                            'New added 02.04.2007, Telepay return files. Set StatusCode = 13 for each invoce when paid
                                        Else
                                            ' Avoid changes in status-code for Invoices, batch-level
                                            If oPayment.StatusCode <> "01" And oPayment.StatusCode <> "02" Then
                                                ' With no saved data, a rejection status is copied
                                                ' to every invoice of the payment, so invoices and
                                                ' payment agree.
                                                For Each oInvoice In oPayment.Invoices
                                                    oInvoice.StatusCode = oPayment.StatusCode
                                                Next oInvoice
                                            End If
                                        End If
                                    Else
                                        ' This is batch-level retrieval, reached when the chosen
                                        ' payment has no own reference. The branch always ends the
                                        ' payment loop, so only the first such payment in a batch
                                        ' is used.
                                        If bSavedData Then
                                            sOld = oBatch.StatusCode
                                            ' sOldE_Name is reused here to hold the first
                                            ' payment's value date. For bank code 65001 with batch
                                            ' status "02", it is written back to every payment.
                                            sOldE_Name = oBatch.Payments.Item(1).DATE_Value
                                            sMySQL = LRS(62098, Nothing, Nothing, Nothing)
                                            ' When retrieval succeeds, Exit For leaves the payment
                                            ' loop at once. When it fails, the Exit For after End
                                            ' If does the same.
                                            If ISO20022_RetrieveBatchInfo(bUseSQLServer, oBatch, 1, myBB_AccessConnection) Then

                                                ' Her må vi forlede datoene fra payment til batch.
                                                ' Danske Bank tar datoene fra rp.001 filen istedenfor st.053 filen som originalt sendes fra kunde.
                                                ' Løsningen her skrives kun til ZenmeTro og vil trolig fungere kun for dem.
                                                If oBabelFile.BankByCode = 65001 And oBatch.StatusCode = "02" Then
                                                    For iCounter = 1 To oBatch.Payments.Count
                                                        oBatch.Payments.Item(iCounter).DATE_Value = sOldE_Name
                                                        oBatch.Payments.Item(iCounter).DATE_Payment = sOldE_Name
                                                    Next iCounter
                                                End If

                                                ' exit loop, we have got it all from ISO20022_RetrieveBatchInfo()
                                                Exit For
                                            End If
                                        Else
                                            ' Avoid changes in status-code for Invoices, batch-level
                                            For Each oPayment3 In oBatch.Payments
                                                ' The batch status is copied down to every payment
                                                ' and invoice, so each level reports the same
                                                ' result.
                                                oPayment3.StatusCode = oBatch.StatusCode
                                                For Each oInvoice In oPayment3.Invoices
                                                    oInvoice.StatusCode = oPayment3.StatusCode
                                                Next oInvoice
                                            Next oPayment3
                                        End If
                                        ' has to exit loop here. If not, and if we have more than one batch, a rejected batch might be overwritten
                                        ' from a new batch, with "accepted" status
                                        Exit For
                                    End If
                                Else
                                    ' Payments not selected for return are flagged Exported. The
                                    ' RENLETIA_RETURN rule above treats that flag as already sent.
                                    oPayment.Exported = True
                                End If
                            End If
                        Next oPayment
                    Else
                        ' This is file-level retrieval. The Exit For after this block leaves the
                        ' batch loop in every case, so the first batch that reaches this Else ends
                        ' batch processing for the file.
                        If bSavedData Then
                            sOld = oBabelFile.StatusCode
                            sMySQL = LRS(62099, Nothing, Nothing, Nothing)
                            ' On success, for formats 90 and 91, the file's import format is
                            ' copied to every batch and payment. Non-accepted payment statuses are
                            ' translated and copied to their invoices, in the same way the
                            ' payment-level branch does for Telepay output.
                            If ISO20022_RetrieveBabelFileInfo(bUseSQLServer, oBabelFile, 1, myBB_AccessConnection) Then
                                ' Set ImportFormat from BabelFile to Batch and Payment.
                                If oBabelFile.ImportFormat = 90 Or oBabelFile.ImportFormat = 91 Then
                                    For Each oBatch2 In oBabelFile.Batches
                                        oBatch2.ImportFormat = oBabelFile.ImportFormat
                                        For Each oPayment3 In oBatch2.Payments
                                            oPayment3.ImportFormat = oBabelFile.ImportFormat
                                            If oPayment3.StatusCode <> "01" And oPayment3.StatusCode <> "02" Then
                                                oPayment3.StatusCode = ISOtoTelepayErrorCodes(oPayment3.StatusCode, oPayment3.StatusText, oBabelFile.ImportFormat)
                                                For Each oInvoice2 In oPayment3.Invoices
                                                    oInvoice2.StatusCode = oPayment3.StatusCode
                                                Next oInvoice2
                                            End If
                                        Next oPayment3
                                    Next oBatch2
                                End If
                                ' Exit because those above are just completions to the collections
                                Exit For
                            End If
                        End If
                        Exit For
                    End If
                    ' 11.02.2014 The loop on batches must be continued, else other batches are wiped out
                    If Not bSavedData Then  'XokNET - 26.11.2010 - Wait with REF_Own on batch
                        If bShowFromParty Then
                            ' Show Own ID for telepay only
                            oBatch.REF_Own = String.Empty
                        End If

                    End If
                    ' This runs after every batch visited here, including batches that received
                    ' extra unit payments above.
                    oBatch.ReIndexPayments()
                Next oBatch
                ' The file status is spread to all batches for Telepay output. "01" and "02" pass
                ' through unchanged. Any other status is replaced: with "01" for import formats 90
                ' and 91, and with "02" for all others. For example, a file with status "05" and
                ' format 91 ends with the file and all its batches at "01".
                If bShowFromParty Then
                    ' Avoid changes in status-code for Invoices, batch-level
                    If oBabelFile.StatusCode = "01" Or oBabelFile.StatusCode = "02" Then
                        For Each oBatch In oBabelFile.Batches
                            oBatch.StatusCode = oBabelFile.StatusCode
                        Next oBatch
                    Else
                        ' 10.01.2019 - these formats will be exported as 01
                        If oBabelFile.ImportFormat = 90 Or oBabelFile.ImportFormat = 91 Then
                            oBabelFile.StatusCode = "01"
                            For Each oBatch In oBabelFile.Batches
                                oBatch.StatusCode = "01"
                            Next
                        Else
                            oBabelFile.StatusCode = "02"
                            For Each oBatch In oBabelFile.Batches
                                oBatch.StatusCode = "02"
                            Next oBatch
                        End If
                    End If
                End If
                ' Every payment still without an account, including split unit payments, gets the
                ' last account stored at the payment level. That value stays empty if no
                ' payment-level retrieval ran.
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If EmptyString(oPayment.I_Account) Then
                            ' 07.03.2018
                            oPayment.I_Account = sOldAccount
                        End If
                    Next
                Next
            Next oBabelFile

            ' Added 30.08.2017
            If Not myBB_AccessConnection Is Nothing Then
                sMySQL = "Lukker connections"
                ' A State of 0 is ConnectionState.Closed, so Close is called only on a connection
                ' that is still open.
                If myBB_AccessConnection.State <> 0 Then myBB_AccessConnection.Close()
                myBB_AccessConnection.Dispose()
                myBB_AccessConnection = Nothing
            End If

            TreatISO20022_Return = True

        Catch ex As Exception

            ' The connection is released here too, so a failure part way through the loops does
            ' not leave it open.
            If Not myBB_AccessConnection Is Nothing Then
                ' Added 30.08.2017
                '--------------------------------
                ' Close PelnoVik connection
                If myBB_AccessConnection.State <> 0 Then myBB_AccessConnection.Close()
                myBB_AccessConnection.Dispose()
                myBB_AccessConnection = Nothing
                '--------------------------------
            End If

            ' The original exception is kept as the inner exception. oPayment is the payment being
            ' processed when the error occurred, or Nothing if the loops never reached a payment.
            Throw New valdeNia.Payment.PaymentException("Function: TreatISO20022_Return" & vbCrLf & sMySQL & vbCrLf & ex.Message, ex, oPayment, "", "")
        End Try

    End Function

    ''' <summary>
    ''' Returns True when at least one stored row matches the file's File_id for the given company,
    ''' and False otherwise. The "1001" exception for no rows is caught inside, so callers see only
    ''' False. The existing batches and payments are discarded and rebuilt from the stored rows.
    ''' </summary>
    Private Function SEBISO20022_RetrieveBabelFileInfo(ByVal bSQLServer As Boolean, ByVal oBabelFile As valdeNia.BabelFile, ByVal iCompanyNo As Integer, ByVal mySEB_AccessConnection As System.Data.OleDb.OleDbConnection) As Boolean

        ' Routine takes db conn as parameter
        ' Return value is a BabelFile; will create and use Batches, not Payments
        ' changes done only for the filestructure outside the payment/Invoce objects !!!

        Dim oBatchLocal As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim oBatches As valdeNia.Batches
        Dim oPayments As valdeNia.Payments
        Dim sText As String = String.Empty
        Dim dMON_InvoiceAmount As Double = 0
        Dim bReturnValue As Boolean = True
        Dim sErrString As String
        Dim iVB_FilenameOut_ID As Integer = -1
        Dim iImportFormat As Integer = -1
        Dim bVB_ProfileInUse As Boolean = False
        Dim oVB_Profile As valdeNia.Profile = Nothing
        Dim oCargo As valdeNia.Cargo = Nothing
        Dim sVB_ClientNo As String = String.Empty
        Dim sStatusCode As String = String.Empty
        Dim sSQL As String
        Dim dr As System.Data.OleDb.OleDbDataReader = Nothing
        Dim mySEB_AccessCommand As System.Data.OleDb.OleDbCommand = Nothing
        Dim lOldBatch_ID As Integer = -1
        Dim lOldBabelFile_ID As Integer = -1

        Try

            ' The ORDER BY puts rows of the same file and batch next to each other. The loop below
            ' depends on that order to start a new batch only when either ID changes.
            sSQL = "SELECT Ref_Own_PelnoVikGenerated, BabelFile_ID, Batch_ID FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND REF_Own_BabelFile_BBGenerated = ? ORDER BY BabelFile_ID, Batch_ID"

            mySEB_AccessCommand = mySEB_AccessConnection.CreateCommand
            mySEB_AccessCommand.CommandType = CommandType.Text
            mySEB_AccessCommand.Connection = mySEB_AccessConnection
            mySEB_AccessCommand.CommandText = sSQL
            ' OleDb binds parameters by position to the ? placeholder, so only the order of added
            ' parameters matters. File_id is concatenated with "" so it is sent as a string.
            mySEB_AccessCommand.Parameters.AddWithValue("@File_id", "" & oBabelFile.File_id)

            dr = mySEB_AccessCommand.ExecuteReader()
            If dr.HasRows Then
                'Return paymentinfo for selected payments
                For Each oBatchLocal In oBabelFile.Batches
                    ' After these loops, the filename, format, cargo, client number and status
                    ' hold the values of the last payment in the file. The profile comes from the
                    ' last payment that had one in use. Every rebuilt payment and batch takes
                    ' these values.
                    For Each oPayment In oBatchLocal.Payments
                        For Each oInvoice In oPayment.Invoices
                            For Each oFreetext In oInvoice.Freetexts
                                sText = sText & oFreetext.Text
                            Next
                        Next
                        iVB_FilenameOut_ID = oPayment.VB_FilenameOut_ID
                        iImportFormat = oPayment.ImportFormat
                        If oPayment.VB_ProfileInUse Then
                            bVB_ProfileInUse = True
                            oVB_Profile = oPayment.VB_Profile
                        End If
                        oCargo = oPayment.Cargo
                        sVB_ClientNo = oPayment.VB_ClientNo
                        sStatusCode = oPayment.StatusCode
                    Next
                Next oBatchLocal
                ' remove all batches and payments, they are rebuilt from the database
                oBabelFile.Batches = Nothing
                oBatches = New valdeNia.Batches
                oBabelFile.Batches = oBatches
                Do While dr.Read
                    ' Rows with IDs (1,1), (1,1), (1,2) give two batches: the first with two
                    ' payments and the second with one.
                    If lOldBabelFile_ID <> dr.GetInt32(1) Or lOldBatch_ID <> dr.GetInt32(2) Then
                        lOldBabelFile_ID = dr.GetInt32(1)
                        lOldBatch_ID = dr.GetInt32(2)
                        'Add a new Batch
                        oBatchLocal = oBabelFile.Batches.Add("")
                        ' Profile, cargo and status are set on the new batch only when some
                        ' original payment had a profile in use. Otherwise the batch keeps its
                        ' defaults.
                        If bVB_ProfileInUse Then
                            oBatchLocal.VB_Profile = oVB_Profile
                            oBatchLocal.Cargo = oCargo
                            oBatchLocal.StatusCode = sStatusCode
                        End If

                        oPayments = New valdeNia.Payments
                        oBatchLocal.Payments = oPayments
                    End If

                    'Retrieve paymentinfo, overwrite special fields on an existing Payment object

                    oPayment = oBatchLocal.Payments.Add("")
                    If bVB_ProfileInUse Then
                        oPayment.VB_Profile = oVB_Profile
                        oPayment.StatusCode = sStatusCode
                    End If

                    ' Column 0 holds the generated own reference, trimmed before use as the key
                    ' for the payment lookup.
                    oPayment = SEBISO20022_RetrievePaymentInfo(bSQLServer, oPayment, oBatchLocal, iCompanyNo, mySEB_AccessConnection, dr.GetString(0).Trim, True)  'Errorhandling - XOKNET 11.02.2012 - add parameter bSilent = True

                    ' Assign correct filenameout_id;
                    oPayment.VB_FilenameOut_ID = iVB_FilenameOut_ID
                    oPayment.ImportFormat = iImportFormat
                    oPayment.VB_ProfileInUse = bVB_ProfileInUse
                    oPayment.Cargo = oCargo
                    oPayment.StatusCode = sStatusCode
                    dMON_InvoiceAmount = dMON_InvoiceAmount + oPayment.MON_InvoiceAmount
                Loop
            Else
                ' The exception is caught by this method's own Catch block, which turns it into a
                ' False return.
                sErrString = "1001"
                Throw New System.Exception("Function: SEBISO20022_RetrieveBabelFileInfo" & vbCrLf & sErrString & " " & LRS(60408, "BabelFile ID " & oBabelFile.File_id, Nothing, Nothing))
            End If

            ' 30.08.2017
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
                dr = Nothing
            End If
            If Not mySEB_AccessCommand Is Nothing Then
                mySEB_AccessCommand.Dispose()
                mySEB_AccessCommand = Nothing
            End If

        Catch ex As Exception

            Select Case sErrString
                Case "1001"
                    ' E-syntax not allowed
                Case "1002"
                    ' Error in SQL
                Case "1003"
                    ' No data for invoce
            End Select
            If Not dr Is Nothing Then
                If Not dr.IsClosed Then
                    dr.Close()
                End If
                dr = Nothing
            End If
            If Not mySEB_AccessCommand Is Nothing Then
                mySEB_AccessCommand.Dispose()
                mySEB_AccessCommand = Nothing
            End If
            ' Any failure, including the no-rows case, makes the method return False. The caller
            ' decides how to react.
            bReturnValue = False
        Finally

        End Try
        Return bReturnValue
    End Function
End Module
