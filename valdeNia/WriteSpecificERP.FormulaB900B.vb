' Appends fixed-width ledger lines for incoming payments to a text file: one bank line per batch,
' then one offset line for each final matched invoice. The main function filters BabelFiles,
' batches and payments by status, account and client. It looks up the bank's general-ledger
' account in the profile and passes each invoice to a record builder chosen by how that invoice
' was matched. The GL account and client found for one payment are kept in locals and reused while
' later payments share the same account, and the post counter restarts whenever the voucher number
' changes. After each batch a sequence value is written back into the profile, and Option Compare
' Text makes every string comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Linq
Imports Microsoft.VisualBasic.Compatibility

Partial Module WriteSpecificERP


    ''' <summary>
    ''' Writes every qualifying payment of oBabelFiles to sFilenameOut and marks those payments
    ''' exported. It returns True only when no exception occurred, because the Catch block always
    ''' rethrows. The profile objects reached through the batches are changed as a side effect.
    ''' </summary>
    Friend Function WriteFormula_B900BPelnoVik_InnbetalingFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef iFormat As BabelFiles.FileType, ByRef sSpecial As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim bExportoBabel As Boolean, bExportoPayment As Boolean
        ' i is reset to zero for each exported BabelFile and becomes the sequence value stored in
        ' the profile after each batch.
        Dim i As Double, l As Double
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        ' Counts free texts across all original invoices of one payment, so that only the first
        ' two texts overall are kept.
        Dim iCustomerCounter As Short
        Dim sFreetext As String, sFreetext2 As String
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccountTemp As Account
        Dim bExportBatch As Boolean
        Dim sOutLine As String
        Dim bFoundClient As Boolean
        Dim bExportThis As Boolean
        ' Ensures that only the first qualifying payment of a batch produces the bank line.
        Dim bFirstGLBankRecord As Boolean
        Dim sVoucherNo As String
        ' Keeps its value across batches and BabelFiles within one call, so a voucher that
        ' continues into the next batch does not reset the counter.
        Dim sLastVoucherNo As String
        Dim sVoucherPrefix As String
        Dim iSeqNoLength As Int16
        Dim sGLAccount As String
        ' Cache key for the GL lookup: the lookup runs again only when a payment's I_Account
        ' differs from this value.
        Dim sBankAccountNo As String
        Dim sAccountNo As String
        Dim bFoundAccount As Boolean
        ' Post number given to each written line; the bank line is always post 1.
        Dim iCount As Int16

        Try
            bExportBatch = False
            bFirstGLBankRecord = False
            bExportThis = True
            sBankAccountNo = ""
            sAccountNo = ""
            iCount = 0
            sLastVoucherNo = ""
            sBankAccountNo = ""
            '-------------------------------------------------------
            '-------------------------------------------------------
            'The rest is code for writing the TXT file.
            '--------------------------------------------
            'Open the file
            oFs = New Scripting.FileSystemObject
            ' ForAppending with create set to True keeps any existing content and creates the file
            ' if it is missing. Repeated calls, for example once per client, therefore accumulate
            ' their lines in one file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' First we have to find the first payment due to client and
            ' account in question:
            For Each oBabel In oBabelFiles
                ' This first pass only decides whether the BabelFile contains at least one
                ' qualifying payment. It stops at the first match, and files without a match are
                ' skipped entirely.
                bExportoBabel = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If Not oPayment.StatusCode = "-1" Then
                            If bMultiFiles Then
                                ' 03.07.2019 - added stuff for Kasse between clients
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBabel = True
                                        End If
                                    Else
                                        bExportoBabel = True
                                    End If
                                End If
                            Else
                                bExportoBabel = True
                            End If
                            If bExportoBabel Then Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch
                If bExportoBabel Then

                    ' The second pass checks each batch on its own, because a file can mix batches
                    ' that qualify and batches that do not.
                    i = 0
                    For Each oBatch In oBabel.Batches
                        bExportoPayment = False
                        For Each oPayment In oBatch.Payments
                            If Not oPayment.StatusCode = "-1" Then
                                If bMultiFiles Then
                                    ' 03.07.2019 - added stuff for Kasse between clients
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If
                                Else
                                    bExportoPayment = True
                                End If
                            End If
                        Next oPayment
                        If bExportoPayment Then
                            bFirstGLBankRecord = False
                            l = 0
                            For Each oPayment In oBatch.Payments
                                ' The voucher check runs before the payment filter, so payments
                                ' that are skipped also reset the counter when their voucher
                                ' number changes.
                                If Not sLastVoucherNo = oPayment.VoucherNo Then
                                    ' new voucher;
                                    iCount = 0
                                    sLastVoucherNo = oPayment.VoucherNo
                                End If

                                bFoundClient = False
                                If Not oPayment.StatusCode = "-1" Then
                                    If bMultiFiles Then
                                        ' 03.07.2019 - added stuff for Kasse between clients
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bFoundClient = True
                                                End If
                                            Else
                                                bFoundClient = True
                                            End If
                                        End If
                                    Else
                                        bFoundClient = True
                                    End If
                                End If
                                If bFoundClient Then
                                    ' 03.07.2019 - added stuff for Kasse betweeen clients
                                    If Not oPayment.I_Account = sBankAccountNo Then
                                        ' Get GLacc from FilesetupOut/Client/Account;
                                        ' account and glaccount may change for each
                                        ' payment.....
                                        ' ----------------------------------------------
                                        If oPayment.VB_ProfileInUse Then
                                            bFoundAccount = False

                                            ' Leaving the three nested loops with Exit For leaves
                                            ' oClient set to the client that owns the matched
                                            ' account. All record builders below use that client's
                                            ' division and voucher type.
                                            For Each oFileSetup In oBabel.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oaccountTemp In oClient.Accounts
                                                        If oPayment.I_Account = oaccountTemp.Account Then
                                                            sGLAccount = Trim$(oaccountTemp.GLAccount)
                                                            sBankAccountNo = oPayment.I_Account
                                                            bFoundAccount = True
                                                            Exit For
                                                        End If
                                                    Next oaccountTemp
                                                    If bFoundAccount Then Exit For
                                                Next oClient
                                                If bFoundAccount Then Exit For
                                            Next oFileSetup
                                        End If
                                    End If
                                    If Not bFoundAccount Then
                                        ' Raised errors are caught by the Catch block below and
                                        ' wrapped together with the current payment.
                                        Err.Raise(12003, "WriteFormula_B900B", LRS(12003, oPayment.I_Account))
                                    End If
                                    If Not bFirstGLBankRecord Then
                                        ' Setting the counter to 1 here makes the first offset
                                        ' line after the bank line post 2.
                                        iCount = 1
                                        sOutLine = WriteFormula_B900BGLBankRecord(oBatch, oPayment, oClient, sGLAccount, sSpecial, 1)
                                        oFile.WriteLine(sOutLine)
                                        bFirstGLBankRecord = True
                                    End If

                                    ' for each payment, create a separate motpost;
                                    iCustomerCounter = 0
                                    sFreetext2 = ""
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                ' The counter spans all original invoices, and Exit
                                                ' For leaves only the inner loop. For example, texts
                                                ' A, B and C on one invoice and D on the next give
                                                ' "A B".
                                                iCustomerCounter = iCustomerCounter + 1
                                                If iCustomerCounter = 1 Then
                                                    sFreetext2 = RTrim(oFreetext.Text)
                                                ElseIf iCustomerCounter = 2 Then
                                                    sFreetext2 = sFreetext2 & " " & RTrim(oFreetext.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreetext
                                        End If
                                    Next oInvoice
                                    ' The payer name goes in front of those texts.
                                    ' Navision_DradeVio lines use the name alone.
                                    sFreetext2 = Trim(oPayment.E_Name) & " " & sFreetext2

                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final Then
                                            ' Example: payment P1 (voucher 100) with two final
                                            ' invoices gives bank post 1 and offset posts 2 and 3.
                                            ' A following payment P2 (voucher 101) resets the
                                            ' counter to 0, so its single invoice gets post 1.
                                            iCount = iCount + 1
                                            ' For the one file type checked here the text starts
                                            ' from the payer name alone; every other type uses the
                                            ' name plus the collected original texts.
                                            If iFormat = BabelFiles.FileType.Navision_DradeVio Then
                                                sFreetext = Trim(oPayment.E_Name)
                                            Else
                                                sFreetext = sFreetext2
                                            End If
                                            For Each oFreetext In oInvoice.Freetexts
                                                ' Each text with qualifier above 2 is placed in
                                                ' front of the current text, so these texts appear
                                                ' in reverse order. Texts X then Y on base "Name A"
                                                ' give "Y X Name A".
                                                If oFreetext.Qualifier > 2 Then
                                                    sFreetext = RTrim(oFreetext.Text) & " " & sFreetext
                                                End If
                                            Next oFreetext
                                            'Replace " with a space, - Navision does not accept " in the text-string
                                            sFreetext = Replace(sFreetext, Chr(34), " ")
                                            ' Matched invoices go to a builder chosen by match
                                            ' type, and match types other than the three tested
                                            ' fall back to the customer record. Unmatched invoices
                                            ' get their own record type.
                                            If oInvoice.MATCH_Matched Then
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    sOutLine = WriteFormula_B900BInvoiceRecord(oPayment, oInvoice, oClient, sFreetext, sSpecial, iCount)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    sOutLine = WriteFormula_B900BCustomerRecord(oPayment, oInvoice, oClient, sFreetext, sSpecial, iCount)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    sOutLine = WriteFormula_B900BGLRecord(oPayment, oInvoice, oClient, sFreetext, sSpecial, iCount)
                                                Else
                                                    sOutLine = WriteFormula_B900BCustomerRecord(oPayment, oInvoice, oClient, sFreetext, sSpecial, iCount)
                                                End If
                                            Else
                                                sOutLine = WriteFormula_B900BNotMatchedRecord(oPayment, oInvoice, oClient, sFreetext, sSpecial, iCount)
                                            End If
                                            oFile.WriteLine(sOutLine)
                                        End If
                                    Next oInvoice

                                    ' Set only after all of the payment's lines are written, so a
                                    ' payment that fails midway stays unexported.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                        ' Make changes in SeqNo
                        ' -------------------------------------------
                        If oBatch.VB_ProfileInUse Then
                            ' Runs for every batch of an exported BabelFile, including batches
                            ' that wrote nothing. The setup is picked by iFormat_ID.
                            Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                Case BabelFiles.SeqnoType.PerFilesetup
                                    ' Stores i, which this function resets to zero for each
                                    ' exported BabelFile, as the setup's running total, and flags
                                    ' the profile and the setup as changed.
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = CDbl(i)
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange

                                Case BabelFiles.SeqnoType.PerClient
                                    ' Builds the client's voucher number from the prefix and i
                                    ' padded with zeros to iSeqNoLength. For example, i = 7 with
                                    ' length 4 gives the prefix followed by "0007".
                                    sVoucherNo = sVoucherPrefix & PadLeft(Trim(Str(i)), iSeqNoLength, "0")
                                    oClient.VoucherNo = sVoucherNo
                                    oClient.Status = Profile.CollectionStatus.Changed
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder

                                Case Else
                                    ' Any other sequence type aborts the export with error 12002,
                                    ' naming the output file.
                                    Err.Raise(12002, "WriteFormula_B900B", LRS(12002, "Navision", sFilenameOut))

                            End Select
                        End If

                    Next oBatch

                End If
            Next oBabel

        Catch ex As Exception

            ' The current payment is attached to the wrapped error; it may still be Nothing if the
            ' failure happens before the payment loops start.
            Throw New Payment.PaymentException("Function: WriteFormula_B900BPelnoVik_InnbetalingFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Close
            If oFile IsNot Nothing Then
                ' Runs on success and on error alike, so lines appended before an error stay in
                ' the file.
                oFile.Close()
                oFile = Nothing
            End If
            If oFs IsNot Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception escaped, because the Catch block always rethrows.
        WriteFormula_B900BPelnoVik_InnbetalingFile = True

    End Function
    ''' <summary>
    ''' Builds the bank-side line for a batch. The amount is the batch total, not the payment's own
    ''' amount, and the GL account segments come from sGLAccount.
    ''' </summary>
    Private Function WriteFormula_B900BGLBankRecord(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oClient As Client, ByRef sGLAccount As String, ByRef sSpecial As String, ByRef iPostNo As Short) As String
        Dim sOutLine As String
        Dim sDate As String

        sOutLine = ""
        ' "19900101" works as the "no date" value: the value date is used first, then the payment
        ' date, then today's date.
        If Not oPayment.DATE_Value = "19900101" Then
            sDate = oPayment.DATE_Value
        ElseIf Not oPayment.DATE_Payment = "19900101" Then
            sDate = oPayment.DATE_Payment
        Else
            sDate = DateToString(Today)
        End If
        ' Drops the first two characters of the eight-digit date. The first two remaining
        ' characters fill the short period field and all six fill the date field.
        sDate = Mid$(sDate, 3)

        ' Fixed-width layout: client number in 4 characters, the first part of the division in 2,
        ' the period in 2, the voucher type in 2, then the voucher number right-aligned in 6.
        sOutLine = PadRight(oPayment.VB_ClientNo, 4, " ")
        sOutLine = sOutLine & PadRight(xDelim(oClient.Division, "-", 1), 2, " ")
        sOutLine = sOutLine & Left$(sDate, 2)
        sOutLine = sOutLine & PadRight(oClient.VoucherType, 2, " ")
        sOutLine = sOutLine & PadLeft(oPayment.VoucherNo, 6, " ")

        'sdate
        sOutLine = sOutLine & PadRight(sDate, 6, " ")
        ' The GL account is split on "-" into up to eight 8-character segments; missing segments
        ' become blanks, so the line width stays fixed.
        sOutLine = sOutLine & PadRight(xDelim(sGLAccount, "-", 1), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(sGLAccount, "-", 2), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(sGLAccount, "-", 3), 8, " ")
        ' When the account has no fourth segment, the second part of the client's division fills
        ' that slot.
        If Not EmptyString(xDelim(sGLAccount, "-", 4)) Then
            sOutLine = sOutLine & PadRight(xDelim(sGLAccount, "-", 4), 8, " ")
        Else
            sOutLine = sOutLine & PadRight(xDelim(oClient.Division, "-", 2), 8, " ")
        End If
        sOutLine = sOutLine & PadRight(xDelim(sGLAccount, "-", 5), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(sGLAccount, "-", 6), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(sGLAccount, "-", 7), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(sGLAccount, "-", 8), 8, " ")
        sOutLine = sOutLine & PadRight("PelnoVik", 12, " ") 'Source code
        sOutLine = sOutLine & Space(2) 'Revision
        sOutLine = sOutLine & PadRight(oPayment.MON_InvoiceCurrency, 4, " ") ' MonCode
        ' Example: a total of -123456 becomes 1234.56, is zero-padded to "0000000001234.56" and
        ' followed by "-". Positive totals get a trailing space instead. Replacing the comma makes
        ' the output use a dot whatever the locale's decimal separator is.
        sOutLine = sOutLine & Replace(PadLeft(VB6.Format(System.Math.Abs(oBatch.MON_InvoiceAmount) / 100, "##0.00"), 16, "0"), ",", ".") & IIf(oBatch.MON_InvoiceAmount < 0, "-", " ")
        ' Three further amount fields are always written as zeros in the same 17-character format
        ' as the main amount.
        sOutLine = sOutLine & New String("0", 13) & ".00 "
        sOutLine = sOutLine & New String("0", 13) & ".00 "
        sOutLine = sOutLine & New String("0", 13) & ".00 "
        sOutLine = sOutLine & "VI"
        sOutLine = sOutLine & PadRight("PelnoVik Innbetaling", 28, " ")
        ' The post number is right-aligned in 6 characters; the bank line is always called with 1.
        sOutLine = sOutLine & PadLeft(LTrim$(Str(iPostNo)), 6, " ")
        sOutLine = sOutLine & Space(2)
        sOutLine = sOutLine & Space(8)
        sOutLine = sOutLine & Space(12)
        sOutLine = sOutLine & Space(6)
        sOutLine = sOutLine & Space(16)
        ' A fixed "99" between blank fields; the trailing blanks pad the record to its full fixed
        ' length.
        sOutLine = sOutLine & "99"
        sOutLine = sOutLine & Space(30)
        sOutLine = sOutLine & Space(30)
        sOutLine = sOutLine & Space(2)
        sOutLine = sOutLine & Space(6)
        sOutLine = sOutLine & Space(60)
        sOutLine = sOutLine & Space(16)
        sOutLine = sOutLine & Space(4)
        sOutLine = sOutLine & Space(4)

        WriteFormula_B900BGLBankRecord = sOutLine

    End Function

    ''' <summary>
    ''' Builds the offset line for an invoice matched on a GL account. The layout matches the bank
    ''' line, but the account segments come from the invoice's MATCH_ID and the amount is the
    ''' invoice's own amount.
    ''' </summary>
    Private Function WriteFormula_B900BGLRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByRef iPostNo As Short) As String
        Dim sOutLine As String
        Dim sDate As String

        sOutLine = ""
        If Not oPayment.DATE_Value = "19900101" Then
            sDate = oPayment.DATE_Value
        ElseIf Not oPayment.DATE_Payment = "19900101" Then
            sDate = oPayment.DATE_Payment
        Else
            sDate = DateToString(Today)
        End If
        sDate = Mid$(sDate, 3)

        sOutLine = PadRight(oPayment.VB_ClientNo, 4, " ")
        sOutLine = sOutLine & PadRight(xDelim(oClient.Division, "-", 1), 2, " ")

        sOutLine = sOutLine & Left$(sDate, 2)
        sOutLine = sOutLine & PadRight(oClient.VoucherType, 2, " ")
        sOutLine = sOutLine & PadLeft(oPayment.VoucherNo, 6, " ")

        sOutLine = sOutLine & PadRight(sDate, 6, " ")
        ' MATCH_ID is split on "-" into up to eight 8-character segments, with the same division
        ' fallback for the fourth segment as the bank line.
        sOutLine = sOutLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 1), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 2), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 3), 8, " ")
        If Not EmptyString(xDelim(oInvoice.MATCH_ID, "-", 4)) Then
            sOutLine = sOutLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 4), 8, " ")
        Else
            sOutLine = sOutLine & PadRight(xDelim(oClient.Division, "-", 2), 8, " ")
        End If
        sOutLine = sOutLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 5), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 6), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 7), 8, " ")
        sOutLine = sOutLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 8), 8, " ")
        sOutLine = sOutLine & PadRight("PelnoVik", 12, " ") 'Source code
        ' The revision field becomes "00" only for the one special value tested, and only when the
        ' first segment is numeric and above 29999; every other case writes two blanks.
        If sSpecial = "ZENRITIX_MOSJOEN" Then
            If IsNumeric(xDelim(oInvoice.MATCH_ID, "-", 1)) Then
                ' Val reads the leading digits and stops at the first "-", so "30010-200" gives
                ' 30010, which is above 29999 and writes "00".
                If Val(oInvoice.MATCH_ID) > 29999 Then
                    sOutLine = sOutLine & "00" 'Revision
                Else
                    sOutLine = sOutLine & Space(2) 'Revision
                End If
            Else
                sOutLine = sOutLine & Space(2) 'Revision
            End If
        Else
            sOutLine = sOutLine & Space(2) 'Revision
        End If
        sOutLine = sOutLine & PadRight(oPayment.MON_InvoiceCurrency, 4, " ") ' MonCode
        ' The sign is the reverse of the bank line's: a negative invoice amount gets a trailing
        ' space and a positive one gets "-", so the offset line carries the opposite sign of the
        ' bank line.
        sOutLine = sOutLine & Replace(PadLeft(VB6.Format(System.Math.Abs(oInvoice.MON_InvoiceAmount) / 100, "##0.00"), 16, "0"), ",", ".") & IIf(oInvoice.MON_InvoiceAmount < 0, " ", "-")
        sOutLine = sOutLine & New String("0", 13) & ".00 "
        sOutLine = sOutLine & New String("0", 13) & ".00 "
        sOutLine = sOutLine & New String("0", 13) & ".00 "
        sOutLine = sOutLine & "VI"
        sOutLine = sOutLine & PadRight("PelnoVik Innbetaling", 28, " ")
        sOutLine = sOutLine & PadLeft(LTrim$(Str(iPostNo)), 6, " ")
        sOutLine = sOutLine & Space(2)
        sOutLine = sOutLine & Space(8)
        sOutLine = sOutLine & Space(12)
        sOutLine = sOutLine & Space(6)
        sOutLine = sOutLine & Space(16)
        sOutLine = sOutLine & "99"
        sOutLine = sOutLine & Space(30)
        sOutLine = sOutLine & Space(30)
        sOutLine = sOutLine & Space(2)
        sOutLine = sOutLine & Space(6)
        sOutLine = sOutLine & Space(60)
        sOutLine = sOutLine & Space(16)
        sOutLine = sOutLine & Space(4)
        sOutLine = sOutLine & Space(4)

        WriteFormula_B900BGLRecord = sOutLine

    End Function

End Module
