' Turns a set of payment files into two output files per run for each of two customer setups.
' WriteAlvoTia and WriteAlnetro share one pattern: mark every file, batch, payment and invoice
' with status "02", and set transferred amounts to the invoice totals rolled up invoice to payment
' to batch to file. Each then writes a first file and re-arms the payments by clearing Exported,
' so a second writer emits the same payments again. That second file is a date-stamped file in the
' folder of sFilenameOut. WriteAgresso_NORLALIXAgressoAR_AP builds one fixed-width ledger line
' from an invoice and its payment.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module WriteSpecificERP
    ' XNET 17.11.2011
    Public Function WriteAlvoTia(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef sSupplier As String) As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim sMySQL As String
        Dim nTmpVB_Amount As Double
        Dim nBatchVB_Amount As Double
        Dim nTotalVB_Amount As Double
        Dim fsO As Scripting.FileSystemObject


        Try


            fsO = New Scripting.FileSystemObject

            ' Rolls amounts upward so that every level carries the sum of its invoices, e.g.
            ' invoices of 100 and 250.50 give the payment 350.50, and two such payments give the
            ' batch 701.00, which is then added into the file total.
            For Each oBabelFile In oBabelFiles
                oBabelFile.StatusCode = "02"
                nTotalVB_Amount = 0
                For Each oBatch In oBabelFile.Batches
                    oBatch.StatusCode = "02"

                    ' The branch on each batch is cleared before anything is written, so neither
                    ' output file carries a batch branch.
                    oBatch.I_Branch = ""
                    nBatchVB_Amount = 0
                    For Each oPayment In oBatch.Payments
                        oPayment.StatusCode = "02"
                        ' The value date is forced to the payment date for every payment.
                        oPayment.DATE_Value = oPayment.DATE_Payment
                        nTmpVB_Amount = 0
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.StatusCode = "02"
                            oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                            nTmpVB_Amount = nTmpVB_Amount + oInvoice.MON_InvoiceAmount
                        Next oInvoice
                        oPayment.MON_TransferredAmount = nTmpVB_Amount
                        nBatchVB_Amount = nBatchVB_Amount + nTmpVB_Amount
                    Next oPayment
                    oBatch.MON_TransferredAmount = nBatchVB_Amount
                    nTotalVB_Amount = nTotalVB_Amount + nBatchVB_Amount
                Next oBatch
                oBabelFile.MON_TransferredAmount = nTotalVB_Amount
            Next oBabelFile

            ' The first output is a camt.054 file written with no specific bank; it must run
            ' before the loop below, which changes PayCode on the same objects.
            bX = WriteISO20022.WriteISO_20022(oBabelFiles, bMultiFiles, sFilenameOut, iFormat_ID, sI_Account, "", 1, "", "", "", BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Camt054)

            ' Start from the camt.054 result; it is combined with the OCR result so that the
            ' function returns True only if both writers succeed.
            WriteAlvoTia = bX

            'OCR-file
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.Exported = False
                        oPayment.PayCode = "510"
                    Next oPayment
                Next oBatch
            Next oBabelFile


            ' Keeps the folder of sFilenameOut including its trailing backslash, e.g.
            ' "C:\Out\camt.xml" gives "C:\Out\OCR%DMy%.Dat". With no backslash InStrRev returns 0
            ' and only the bare name remains.
            sMySQL = Left$(sFilenameOut, InStrRev(sFilenameOut, "\")) & "OCR%DMy%.Dat"
            sMySQL = ReplaceDateTimeStamp(sMySQL, False)


            ' Any file already at the stamped name is deleted first, so the OCR file always
            ' replaces it.
            If fsO.FileExists(sMySQL) Then fsO.DeleteFile(sMySQL, False)

            bX = WriteOCR.WriteOCRFile(oBabelFiles, bMultiFiles, sMySQL, iFormat_ID, sI_Account, "", "", True, True, "", True)

            WriteAlvoTia = WriteAlvoTia And bX


        Catch ex As Exception

            ' The payment passed is the one a loop last reached, which is Nothing if the failure
            ' came before any payment was visited.
            Throw New Payment.PaymentException("Function: WriteAlvoTia" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Releases the FileSystemObject on every exit path, including after the rethrow.
            If Not fsO Is Nothing Then fsO = Nothing

        End Try

    End Function
    ''' <summary>
    ''' Writes either a pain.001 file or an SEB screen file, then writes a Telepay2 settlement file
    ''' from the same payments. Before that second file is written, account numbers are remapped
    ''' from profile data and each payment is given a pay type. Both steps happen after the first
    ''' writer has run, so only the Telepay2 file sees them. The function returns True only if both
    ''' files are written.
    ''' </summary>
    Public Function WriteAlnetro(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short, ByRef sCompanyNo As String, ByRef sBranch As String, ByRef sVersion As String, ByRef nSequenceNumberStart As Double, ByRef nSequenceNumberEnd As Double, ByRef sVB_ClientNo As String, ByRef bFILE_OverWrite As Boolean, ByRef bFILE_WarningIfExists As Boolean, ByRef sVB_AdditionalID As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank, ByRef iExportFormat As BabelFiles.FileType, ByVal bWritePain001 As Boolean) As Boolean
        ' XNET 14.02.2013 - Added parameter bWritePain001
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bx, bX2 As Boolean
        Dim sMySQL As String
        Dim nTmpVB_Amount As Double
        Dim nBatchVB_Amount As Double
        Dim nTotalVB_Amount As Double
        Dim fsO As Scripting.FileSystemObject

        Dim oProfile As vbbabel.Profile
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim aAccountArray(,) As String
        Dim bContinue As Boolean
        Dim iCounter As Short
        Dim bIBANSartAlreadyExists As Boolean

        Try


            fsO = New Scripting.FileSystemObject

            ' The first file's type is chosen by bWritePain001; both branches store their result
            ' in bX, which is later combined with bX2.
            If bWritePain001 = True Then

                bX = WriteISO20022.WriteISO_20022(oBabelFiles, bMultiFiles, sFilenameOut, iFormat_ID, sI_Account, sVB_AdditionalID, sCompanyNo, sBranch, sVB_ClientNo, sSpecial, eBank, BabelFiles.FileType.Pain001)

                WriteAlnetro = bX
            Else
                bX = WriteSEBScreen.WriteSEBScreenFile(oBabelFiles, bMultiFiles, sFilenameOut, iFormat_ID, sI_Account, sOwnRef, iFilenameInNo, sCompanyNo, sBranch, sVersion, nSequenceNumberStart, nSequenceNumberEnd, bFILE_OverWrite, bFILE_WarningIfExists)

                WriteAlnetro = bX

            End If

            'XNET - 02.04.2012 - Add receverIBAN from ACCOUNTS-data
            ReDim aAccountArray(1, 0)
            If Not oBabelFiles Is Nothing Then
                If oBabelFiles.Count > 0 Then


                    ' Only the profile of the first BabelFile is read, and only the file setup
                    ' whose ID equals iFormat_ID.
                    If oBabelFiles.Item(1).VB_ProfileInUse Then
                        oProfile = oBabelFiles.Item(1).VB_Profile
                        'We now OVERRIDE the DB_Profile
                        For Each oFileSetup In oProfile.FileSetups
                            If oFileSetup.FileSetup_ID = iFormat_ID Then
                                'Find all defined accounts (to map between iAccount and CompanyNo, Branch, eventually others)
                                For Each oClient In oFileSetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        ' Accounts without a ConvertedAccount are skipped, since
                                        ' there would be nothing to map from.
                                        If Trim$(oaccount.ConvertedAccount) <> "" Then
                                            'Check if iAccount is already listed in the array
                                            bIBANSartAlreadyExists = False
                                            ' Duplicates are detected on the trimmed Account
                                            ' alone, so the first ConvertedAccount seen for an
                                            ' account is kept.
                                            For iCounter = 0 To UBound(aAccountArray, 2)
                                                If Trim$(oaccount.Account) = aAccountArray(0, iCounter) Then
                                                    bIBANSartAlreadyExists = True
                                                    Exit For
                                                End If
                                            Next iCounter
                                            If bIBANSartAlreadyExists = False Then
                                                ' The array grows only once column 0 is used, so the
                                                ' first account fills the slot created by the
                                                ' initial ReDim rather than leaving it blank.
                                                If aAccountArray(0, 0) <> "" Then
                                                    ReDim Preserve aAccountArray(1, UBound(aAccountArray, 2) + 1)
                                                End If
                                                aAccountArray(0, UBound(aAccountArray, 2)) = Trim$(oaccount.Account)
                                                aAccountArray(1, UBound(aAccountArray, 2)) = Trim$(oaccount.ConvertedAccount) 'New account-field, ConvertedAccount
                                            End If
                                        End If
                                    Next oaccount
                                Next oClient
                            End If 'If oFileSetup.FileSetup_ID = iFormat_ID Then
                        Next oFileSetup
                    End If
                End If
            End If
            ' With no mapping rows the per-payment lookup below is skipped entirely.
            If aAccountArray(0, 0) <> vbNullString Then
                bContinue = True
            Else
                bContinue = False
            End If

            For Each oBabelFile In oBabelFiles
                oBabelFile.StatusCode = "02"
                nTotalVB_Amount = 0
                For Each oBatch In oBabelFile.Batches
                    oBatch.StatusCode = "02"

                    oBatch.I_Branch = ""
                    nBatchVB_Amount = 0
                    For Each oPayment In oBatch.Payments
                        If bContinue Then
                            'XNET - 02.04.2012 - Add receverIBAN from ACCOUNTS-data
                            For iCounter = 0 To UBound(aAccountArray, 2)
                                ' A payment whose trimmed I_Account equals a stored
                                ' ConvertedAccount gets the matching Account instead; the first
                                ' match wins, and unmatched payments keep their account.
                                If Trim$(oPayment.I_Account) = aAccountArray(1, iCounter) Then
                                    oPayment.I_Account = Trim$(aAccountArray(0, iCounter))
                                    Exit For
                                End If
                            Next iCounter
                        End If

                        'XNET - 02.04.2012 - Added line
                        oPayment.StatusCode = "02"

                        'XNET - START 14.02.2013 - Added next If-IF-block
                        If bWritePain001 Then
                            ' When pain.001 was chosen, payments judged domestic by
                            ' bb_utils.IsPaymentDomestic get PayType "D" and all others "I";
                            ' otherwise PayType is left as it was.
                            If bb_utils.IsPaymentDomestic(oPayment, "XXXXNOXX", True, True, False, "") Then
                                oPayment.PayType = "D"
                            Else
                                oPayment.PayType = "I"
                            End If
                        End If
                        'XNET - END 14.02.2013


                        oPayment.DATE_Value = oPayment.DATE_Payment
                        nTmpVB_Amount = 0
                        ' Exported is cleared so the Telepay2 writer includes payments the first
                        ' writer already marked.
                        oPayment.Exported = False
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.StatusCode = "02"
                            oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                            nTmpVB_Amount = nTmpVB_Amount + oInvoice.MON_InvoiceAmount
                        Next oInvoice
                        oPayment.MON_TransferredAmount = nTmpVB_Amount
                        ' The account amount is set equal to the transferred amount, i.e. the
                        ' invoice total.
                        oPayment.MON_AccountAmount = nTmpVB_Amount
                        nBatchVB_Amount = nBatchVB_Amount + nTmpVB_Amount
                    Next oPayment
                    oBatch.MON_TransferredAmount = nBatchVB_Amount
                    nTotalVB_Amount = nTotalVB_Amount + nBatchVB_Amount
                Next oBatch
                oBabelFile.MON_TransferredAmount = nTotalVB_Amount
            Next oBabelFile

            ' The settlement file goes to the folder of sFilenameOut under a date-stamped name,
            ' replacing any existing file of that name.
            sMySQL = Left$(sFilenameOut, InStrRev(sFilenameOut, "\")) & "Avregn%DMy%.Dat"
            sMySQL = ReplaceDateTimeStamp(sMySQL, False)

            If fsO.FileExists(sMySQL) Then fsO.DeleteFile(sMySQL, False)

            ' Most options are passed empty or zero, and no bank is specified.
            bX2 = WriteTelepay2.WriteTelepay2File(oBabelFiles, bMultiFiles, sMySQL, iFormat_ID, sI_Account, "", 1, "", "", "", False, False, 0, 0, "", "", BabelFiles.Bank.No_Bank_Specified, Nothing, Nothing)


            WriteAlnetro = bX And bX2


        Catch ex As Exception

            Throw New Payment.PaymentException("Function: WriteAlnetro" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not fsO Is Nothing Then fsO = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Builds one ledger line with three 25-character header fields followed by the body in sLine.
    ''' Body fields are padded to fixed widths, with fixed blocks of spaces between them. The first
    ''' character of the invoice's MyField chooses between an "AP" and an "AR" line.
    ''' </summary>
    Private Function WriteAgresso_NORLALIXAgressoAR_AP(ByVal sBuntNummer As String, ByVal sPreSystem As String, ByVal sVoucherType As String, ByVal sCompanyCode As String, ByVal sFreeTextVariable As String, ByVal sNoMatchAccount As String, ByVal lNoMatchAccountType As Long, ByVal sPeriod As String, ByVal oInvoice As Invoice, ByVal oPayment As Payment) As String
        Dim sLine, sField, sKID As String
        WriteAgresso_NORLALIXAgressoAR_AP = PadRight(sBuntNummer, 25, " ")
        WriteAgresso_NORLALIXAgressoAR_AP = WriteAgresso_NORLALIXAgressoAR_AP & PadRight(sPreSystem, 25, " ")
        WriteAgresso_NORLALIXAgressoAR_AP = WriteAgresso_NORLALIXAgressoAR_AP & PadRight(sVoucherType, 25, " ")
        If Not EmptyString(oInvoice.MyField) Then
            ' "AP" is used only when the first "-" part of MyField is exactly "P", e.g. "P-10"
            ' gives AP, while "PX-10", "C-10" or an empty MyField give AR.
            If Len(xDelim(oInvoice.MyField, "-", 1, "", "", "")) = 1 Then
                If xDelim(oInvoice.MyField, "-", 1, "", "", "") = "P" Then
                    sLine = "AP"
                Else
                    sLine = "AR"
                End If
            Else
                sLine = "AR"
            End If
        Else
            sLine = "AR"
        End If

        If oInvoice.MATCH_Matched And oPayment.MATCH_Matched Then
            sKID = oInvoice.MATCH_ID
            sKID = ""
        Else
            'No matching, use values set up
            sKID = sNoMatchAccount
            sKID = ""
        End If

        sLine = sLine & PadRight(sCompanyCode, 25, " ")
        ' Seven 25-character fields are filled from the first seven "-" separated parts of sKID;
        ' missing parts come back empty and are padded to blanks.
        sLine = sLine & PadRight(xDelim(sKID, "-", 1, "", "", ""), 25, " ")
        sLine = sLine & PadRight(xDelim(sKID, "-", 2, "", "", ""), 25, " ")
        sLine = sLine & PadRight(xDelim(sKID, "-", 3, "", "", ""), 25, " ")
        sLine = sLine & PadRight(xDelim(sKID, "-", 4, "", "", ""), 25, " ")
        sLine = sLine & PadRight(xDelim(sKID, "-", 5, "", "", ""), 25, " ")
        sLine = sLine & PadRight(xDelim(sKID, "-", 6, "", "", ""), 25, " ")
        sLine = sLine & PadRight(xDelim(sKID, "-", 7, "", "", ""), 25, " ")
        'UnitPrice
        sLine = sLine & Space(25)
        'Volume
        sField = xDelim(sKID, ",", 8, "", "", "")
        If EmptyString(sField) Then
            sLine = sLine & PadRight("0", 25, " ")
        Else
            sLine = sLine & PadRight(xDelim(sKID, "-", 8, "", "", ""), 25, " ")
        End If

        'CurrencyCode
        sLine = sLine & Space(25)
        ' A three-character trimmed invoice currency is written as given, anything else falls back
        ' to "NOK".
        If Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
            sLine = sLine & PadRight(Trim$(oPayment.MON_InvoiceCurrency), 25, " ")
        Else
            sLine = sLine & PadRight("NOK", 25, " ")
        End If

        ' Zero and positive amounts (the small tolerance absorbs rounding just below zero) are
        ' written as sign "-1" followed by the amount negated. For example, 150.5 gives "-1" and
        ' then "-150.5" right-aligned in 20 characters, twice. Negative amounts get " 1" and a "+"
        ' value.
        If oInvoice.MON_InvoiceAmount > -0.0000001 Then
            sLine = sLine & "-1"
            sLine = sLine & PadLeft("-" & Trim$(Str(Math.Abs(oInvoice.MON_InvoiceAmount))), 20, " ")
            sLine = sLine & PadLeft("-" & Trim$(Str(Math.Abs(oInvoice.MON_InvoiceAmount))), 20, " ")
        Else
            sLine = sLine & " 1"
            sLine = sLine & PadLeft("+" & Trim$(Str(Math.Abs(oInvoice.MON_InvoiceAmount))), 20, " ")
            sLine = sLine & PadLeft("+" & Trim$(Str(Math.Abs(oInvoice.MON_InvoiceAmount))), 20, " ")
        End If
        sLine = sLine & Space(71)

        sLine = sLine & PadRight(sBuntNummer & " - " & RTrim$(sFreeTextVariable), 255, " ")
        ' The last eight characters of the value date are written, and the same value is repeated
        ' in the next field.
        sLine = sLine & Right$(oPayment.DATE_Value, 8)
        'THe following line is not in the specs, but seem to be needed
        sLine = sLine & Right$(oPayment.DATE_Value, 8)
        sLine = sLine & Space(15)
        sLine = sLine & sPeriod
        sLine = sLine & " "
        ' The trimmed invoice number fills a 100-character field, followed by a 361-space block.
        sLine = sLine & PadRight(Trim$(oInvoice.InvoiceNo), 100, " ")
        sLine = sLine & Space(361)
        ' Repeats the one-character code from MyField, or a blank when that code is not a single
        ' character.
        If Not EmptyString(oInvoice.MyField) Then
            If Len(xDelim(oInvoice.MyField, "-", 1, "", "", "")) = 1 Then
                sLine = sLine & xDelim(oInvoice.MyField, "-", 1, "", "", "")
            Else
                sLine = sLine & " "
            End If
        Else
            sLine = sLine & " "
        End If
        sLine = sLine & PadRight(oInvoice.CustomerNo, 25, " ")   'Extra_d
        sLine = sLine & " "
        ' The first "-" part of MATCH_ID is right-aligned in 15 characters and the second part in
        ' 9. Either field is blank when MATCH_ID is empty or that part is missing.
        If Not EmptyString(oInvoice.MATCH_ID) Then
            If Len(xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "")) > 0 Then
                sLine = sLine & PadLeft(xDelim(oInvoice.MATCH_ID, "-", 1, "", "", ""), 15, " ")
            Else
                'Nothing
                sLine = sLine & Space(15)
            End If
        Else
            'Nothing
            sLine = sLine & Space(15)
        End If
        If Not EmptyString(oInvoice.MATCH_ID) Then
            If Len(xDelim(oInvoice.MATCH_ID, "-", 2, "", "", "")) > 0 Then
                sLine = sLine & PadLeft(xDelim(oInvoice.MATCH_ID, "-", 2, "", "", ""), 9, " ")
            Else
                'Nothing
                sLine = sLine & Space(9)
            End If
        Else
            'Nothing
            sLine = sLine & Space(9)
        End If

        ' A final 765-space block pads the line to its fixed record length.
        sLine = sLine & Space(765)

        WriteAgresso_NORLALIXAgressoAR_AP = WriteAgresso_NORLALIXAgressoAR_AP & sLine

    End Function


End Module
