' Reads one payment from an SEB Sisu import file, starting from the record already held in
' sImportLineBuffer and branching on its first character. A sender record "2" opens the payment
' and may be followed by an address record "3". A "4" fills bank data, each "5" adds an invoice
' with a freetext line, and an "R" adds codes to the latest invoice. The loop stops on a "1" or
' "6" record, on a "2" that follows an invoice, or at end of stream, and returns the unhandled
' record so the caller can resume from it.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles

Partial Public Class Payment


    ''' <summary>
    ''' Returns the record line that stopped the loop, which the caller is expected to process next.
    ''' </summary>
    Private Function ReadSEB_Sisu() As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext

        Dim bCreateNewPayment As Boolean
        Dim bCreateNewInvoice As Boolean

        Dim bInvoiceSpecFilled As Boolean
        Dim bLastRecordWasInvoice As Boolean
        Dim bContinue As Boolean
        Dim bReadNextRecord As Boolean

        ' bLastRecordWasInvoice separates the sender record of this payment from the sender record
        ' of the next one.
        bLastRecordWasInvoice = False
        bContinue = True
        bInvoiceSpecFilled = False

        Do While True
            bReadNextRecord = False
            bCreateNewInvoice = False
            bCreateNewPayment = False

            Select Case Left(sImportLineBuffer, 1)

                Case "1"
                    Exit Do

                Case "2" 'Sendertransaction Record

                    ' A "2" after a "5" belongs to the next payment, so the loop exits and leaves
                    ' it in the buffer.
                    If bLastRecordWasInvoice Then
                        Exit Do
                    End If

                    ' The cargo status code selects between two record layouts, here and in the
                    ' "3" and "5" branches.
                    sStatusCode = Me.oCargo.StatusCode

                    bCreateNewPayment = True

                    sI_Account = Me.oCargo.I_Account
                    sI_Name = Me.oCargo.I_Name
                    sE_Name = Trim(Mid(sImportLineBuffer, 9, 29))
                    sE_Adr1 = Trim(Mid(sImportLineBuffer, 39, 35))
                    If sStatusCode = "02" Then
                        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 74, 3)
                    End If
                    sFormatType = "SEBSisu"
                    sPayType = "I"
                    sPayCode = "150"

                    ' The record after a sender record is read here; when it is not a "3", it
                    ' stays in the buffer and is handled by the next pass of the loop.
                    sImportLineBuffer = ReadRecords.ReadSEBSisuRecord(oFile)

                    'Information records
                    Select Case Left(sImportLineBuffer, 1)
                        Case "3"
                            ' With status "02" the address fields start two characters earlier,
                            ' and character 10 holds a flag: "1" marks priority and "2" marks a
                            ' transfer to own account.
                            If sStatusCode = "02" Then

                                If Mid(sImportLineBuffer, 10, 1) = "1" Then
                                    bPriority = True

                                ElseIf Mid(sImportLineBuffer, 10, 1) = "2" Then
                                    bToOwnAccount = True

                                End If
                                sE_Adr1 = Trim(Mid(sImportLineBuffer, 11, 30))
                                sE_Adr2 = Trim(Mid(sImportLineBuffer, 41, 35))
                                sE_CountryCode = Mid(sImportLineBuffer, 76, 2)
                            Else
                                sE_Adr1 = Trim(Mid(sImportLineBuffer, 13, 30))
                                sE_Adr2 = Trim(Mid(sImportLineBuffer, 43, 35))
                                sE_CountryCode = Mid(sImportLineBuffer, 78, 2)

                            End If

                        Case Else
                            ' Nothing needs top be done on the other records right now!

                    End Select
                    bReadNextRecord = (Left(sImportLineBuffer, 1) = "3")
                    bCreateNewInvoice = False


                Case "4" 'Bankinformation Record

                    sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 9, 12))
                    ' A code not starting with "/" is read as a SWIFT/BIC, whose characters 5 and
                    ' 6 give the country. A code starting with "/" is a local code, so the
                    ' receiver's country from the "3" record is used instead.
                    If Left(sBANK_SWIFTCode, 1) <> "/" Then
                        sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                        eBANK_BranchType = BankBranchType.SWIFT
                    Else
                        sBANK_CountryCode = sE_CountryCode
                    End If
                    sBANK_BranchNo = Replace(Trim(Mid(sImportLineBuffer, 51, 30)), "/", "")
                    ' Slashes are removed first, then everything from the third character on is
                    ' tested. For "AB123456" the test sees "123456", which is numeric, so it stays
                    ' as the branch number. Otherwise the text is moved to the bank name and the
                    ' branch number is cleared.
                    If Not IsNumeric(Mid(sBANK_BranchNo, 3)) Then
                        sBANK_Name = sBANK_BranchNo
                        sBANK_BranchNo = ""
                    End If
                    bReadNextRecord = True

                Case "5" 'Accountstatementrecord/ Information record


                    ' Without a cargo payment date, today's date is used, built with DateSerial so
                    ' it carries no time part. The value date always equals the payment date.
                    If Len(Me.oCargo.DATE_Payment) > 0 Then
                        dDate_Payment = StringToDate(Me.oCargo.DATE_Payment)
                    Else
                        dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                    End If
                    dDATE_Value = dDate_Payment

                    sREF_Own = Trim(Mid(sImportLineBuffer, 9, 25))

                    ' In both layouts the 13-character amount field ends at the position tested
                    ' for a digit. A non-digit last character sends the field to
                    ' TranslateSignedAmount. An all-digit field such as "0000000012345" has any
                    ' "-" removed and is converted by Val to 12345.
                    If sStatusCode = "02" Then
                        nMON_ChargesAmount = Val(Mid(sImportLineBuffer, 57, 6))
                        If Not IsNumeric(Mid(sImportLineBuffer, 76, 1)) Then
                            nMON_InvoiceAmount = TranslateSignedAmount(Mid(sImportLineBuffer, 64, 13), BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                        Else
                            nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 64, 13), "-", ""))
                        End If
                    Else
                        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 55, 3)
                        If Not IsNumeric(Mid(sImportLineBuffer, 78, 1)) Then
                            nMON_InvoiceAmount = TranslateSignedAmount(Mid(sImportLineBuffer, 66, 13), BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                        Else
                            nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 66, 13), "-", ""))
                        End If
                    End If
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                    bLastRecordWasInvoice = True
                    If IsThisVismaIntegrator() Then
                        ' Counts semicolons by the change in length. For "A;B;C" the count is 2,
                        ' so a new invoice is created without REF_Own. For "A;B;C;D" the count is
                        ' 3, so the reference goes onto the invoice made by the previous "5"
                        ' record.
                        If Len(sREF_Own) - Len(Replace(sREF_Own, ";", "")) > 2 Then
                            oInvoice.REF_Own = sREF_Own
                        Else
                            oInvoice = oInvoices.Add("")
                            With oInvoice
                                .objFile = oFile
                                .VB_Profile = oProfile
                                .ImportFormat = iImportFormat
                                .MON_InvoiceAmount = nMON_InvoiceAmount
                                .MON_TransferredAmount = nMON_InvoiceAmount
                            End With
                        End If

                    Else
                        oInvoice = oInvoices.Add("")
                        With oInvoice
                            .objFile = oFile
                            .VB_Profile = oProfile
                            .ImportFormat = iImportFormat
                            .MON_InvoiceAmount = nMON_InvoiceAmount
                            .MON_TransferredAmount = nMON_InvoiceAmount
                            .REF_Own = sREF_Own
                        End With

                    End If
                    oInvoice.StatusCode = sStatusCode
                    ' Each "5" record adds one freetext line to the current invoice, holding the
                    ' same 25 characters as the own reference.
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = Trim(Mid(sImportLineBuffer, 9, 25))

                    bReadNextRecord = True
                    bCreateNewInvoice = False


                Case "R" 'Reklamationsinformationsrecord (Statebankcode)

                    ' Writes to the invoice set by the most recent "5" record in this call.
                    oInvoice.STATEBANK_Code = Trim(Mid(sImportLineBuffer, 10, 3))
                    sFRW_ForwardContractNo = Trim(Mid(sImportLineBuffer, 23, 12))

                    bReadNextRecord = True


                Case "6" 'Clearing sum record
                    Exit Do


                Case Else ' ERROR!!
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

            End Select

            ' The check comes after the current record has been handled, so the last line of the
            ' file is processed before the loop ends.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bCreateNewPayment Then

                If bProfileInUse Then
                    ' Runs once for each sender record, using the own reference current at that
                    ' point, to pick the output file ID for the debit account.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If

            End If

            ' When no new record is read, the next pass handles the line still in the buffer, such
            ' as the record after a "2" when it is not a "3".
            If bReadNextRecord Then
                sImportLineBuffer = ReadRecords.ReadSEBSisuRecord(oFile)
            End If
        Loop

        ' The amount is cleared before AddInvoiceAmountOnPayment is called on the invoices
        ' collected in the loop.
        nMON_InvoiceAmount = 0

        AddInvoiceAmountOnPayment()

        ReadSEB_Sisu = sImportLineBuffer

    End Function
End Class
