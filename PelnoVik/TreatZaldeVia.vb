' Prepares UK payments for export, reworks returned UK salary payments, and matches incoming
' payments to invoice numbers, all by changing the BabelFiles tree (files, batches, payments,
' invoices) in place. On export, GBP payments to GB accounts become domestic payments, with the
' sort code and account number split out of the IBAN. Other payments are set up as international,
' with a SWIFT-based branch type. On return, value dates and bank references are carried forward,
' and consecutive payments sharing a reference prefix are folded into one payment. Every routine
' walks the tree through the shared module-level loop variables, which its catch block reads to
' wrap any error in a PaymentException naming the payment and input file being processed.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.OleDb

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Module-level loop variables shared by every routine here. Because they outlive a loop, the
    ''' catch blocks can still see which file and payment were current when an exception was thrown.
    ''' </summary>
    Private oBabelFile As BabelFile
    Private oBatches As Batches
    Private oBatch As Batch
    Private oPayment As Payment
    Private oInvoice As Invoice
    Private oFreeText As Freetext
    Private oProfile As Profile
    Private oFilesetup As FileSetup
    Private oClient As Client
    Private oaccount As Account
    Private Const FILENAME As String = "C:\largexml.xml"

    ''' <summary>
    ''' Prepares salary payments for export. Only payments with status "0" are changed. GBP payments
    ''' to a valid GB IBAN become salary payments, GB accounts that fail IBAN validation are
    ''' rejected, and all the rest are set up as international payments.
    ''' </summary>
    Function TreatDorrorel_UK_Salary(ByRef oBabelFiles As BabelFiles) As Boolean
        Dim iCounter As Integer
        Dim fLastAmount As Double
        Dim lHighAmount As Double
        Dim bKnockOffs As Boolean
        Dim lNoofKnockoffs As Long
        Dim i, nTrailingZeroes As Integer
        Dim bGotOutPayment As Boolean
        Dim sStatusCodeCopy As String
        Dim sMessageToBankCopy As String
        Dim sTextCopy As String
        Dim sI_Account As String
        Dim bOkIBANAccount As Boolean
        Dim bOkToOverWrite As Boolean
        Dim sIBANName As String
        Dim sOldSerialNumber As String
        Dim iLastIndex As Integer
        Dim sOldREF_Bank1 As String


        sOldSerialNumber = ""  'Employee number
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.StatusCode = "0" Then

                            'Remove leading / in account number
                            If Left(oPayment.E_Account, 1) = "/" Then
                                ' Strips one leading slash, so "/GB82..." becomes "GB82...". The
                                ' "GB" test and the fixed IBAN positions used below then line up.
                                oPayment.E_Account = Mid(oPayment.E_Account, 2)
                            End If

                            'Get unique ref_own (date + counter)
                            iCounter = iCounter + 1
                            ' iCounter grows for every status-0 payment in every file of this
                            ' call, so generated references differ within one run. Only the
                            ' all-zero placeholder is replaced: with counter 7, Trim(Str(7)) gives
                            ' "7", which is padded to "00007" and appended to the date string.
                            If Trim(oPayment.REF_Own) = "0000000000" Then
                                oPayment.REF_Own = DateToString(System.DateTime.Today) & PadLeft(Trim(Str(iCounter)), 5, "0")
                            End If
                            bOkIBANAccount = False
                            ' Only GBP payments to GB-prefixed accounts go through the IBAN check.
                            ' Every other payment falls through to the international branch.
                            If Left(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP" Then
                                If IsIBANNumber((oPayment.E_Account), True, False, "") Then
                                    bOkIBANAccount = True
                                    oPayment.PayType = "S" 'Salary
                                Else
                                    'Invalid account number structure
                                    oPayment.Exported = True
                                    ' A failed IBAN becomes status 19 and is flagged Exported,
                                    ' which keeps it out of further export. The file is also
                                    ' flagged as having rejects. The payment still passes through
                                    ' the international branch below.
                                    oPayment.StatusCode = "19"
                                    oBabelFile.RejectsExists = True
                                End If
                            End If
                            If bOkIBANAccount Then
                                oPayment.DnBNORTBIPayType = "SAL"

                                ' The sort code and account number are cut from fixed IBAN
                                ' positions. For "GB82WEST12345698765432", characters 9-14 give
                                ' sort code "123456" and the last 8 give account "98765432".
                                oPayment.BANK_BranchNo = Mid$(oPayment.E_Account, 9, 6)
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                oPayment.E_Account = Right$(oPayment.E_Account, 8)
                                oPayment.BANK_AccountCountryCode = "GB"

                                'Keep up to 18 first characters of the name
                                oPayment.E_Name = Left(oPayment.E_Name, 18)
                                ' The name is cut to 18 characters, and the address lines are
                                ' cleared for domestic salary payments.
                                oPayment.E_Adr1 = ""
                                oPayment.E_Adr2 = ""
                                oPayment.E_Adr3 = ""

                                ' Every invoice takes the payment's trimmed own reference. The
                                ' default text "WAGES" is added only when the invoice has no free
                                ' text, so existing text is kept.
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.REF_Own = Trim(oPayment.REF_Own)

                                    If oInvoice.Freetexts.Count = 0 Then
                                        ' 04.04.2016 - added If ..then
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        oFreeText.Text = "WAGES"
                                    End If
                                Next oInvoice

                            Else
                                ' International payments get SWIFT as branch type and lose any
                                ' branch number, so the sort-code fields from the domestic branch
                                ' are never left behind.
                                oPayment.PayType = "I"
                                oPayment.DnBNORTBIPayType = "GEN"

                                'Prepare for errors, reset branchtype to Swift/Bicfi
                                oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT
                                ' Characters 5-6 of a BIC are its country code, so "ABCDGB2L"
                                ' gives "GB".
                                oPayment.BANK_AccountCountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2)
                                oPayment.BANK_BranchNo = ""
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            ' oBabelFile is Nothing only if the failure came before the first file was reached. In
            ' that case the exception carries no payment or file context.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Reworks returned salary payments in two passes. The first fills in value dates, amounts and
    ''' bank references. The second merges consecutive payments whose own references share their
    ''' first 15 characters.
    ''' </summary>
    Function TreatDorrorel_UK_SalaryReturn(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim sREF_Bank1 As String
        Dim sDATE_Value As String
        Dim lNewAmount As Long
        Dim sRef_Own As String
        Dim i, iCounter As Integer
        Dim j As Integer
        Dim bFoundFirstLine As Boolean
        Dim oNewInvoice As valdeNia.Invoice
        Dim sFur As String

        Try

            ' The last real value date is carried across all files and batches in this call, not
            ' reset for each batch.
            sDATE_Value = ""
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.PayType = "I"

                        ' The payment's own reference is taken from its first invoice. The merge
                        ' pass below compares these references, so this pass must run first.
                        oPayment.REF_Own = oPayment.Invoices.Item(1).REF_Own
                        ' "19900101" is treated as "no value date". Such a payment takes the last
                        ' real value date seen, or its own payment date if none has been seen yet.
                        If oPayment.DATE_Value <> "19900101" Then
                            ' Set datovalue from first date being found
                            sDATE_Value = oPayment.DATE_Value
                        Else
                            If EmptyString(sDATE_Value) Then
                                ' Set datovalue from Paymentdate
                                oPayment.DATE_Value = oPayment.DATE_Payment
                            Else
                                oPayment.DATE_Value = sDATE_Value
                            End If
                        End If

                        ' Restore MON_AccountAmount and MON_InvoiceAmount
                        If (oPayment.MON_InvoiceCurrency = "GBP") Then
                            ' For GBP payments, the payment account amount is reset to the
                            ' transferred amount. An invoice account amount is filled in only when
                            ' it is zero.
                            oPayment.MON_AccountAmount = oPayment.MON_TransferredAmount
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MON_AccountAmount = 0 Then
                                    oInvoice.MON_AccountAmount = oInvoice.MON_TransferredAmount
                                End If
                            Next
                        End If

                        ' An empty bank reference is filled from the last non-empty one seen
                        ' earlier in the walk. A non-empty reference becomes the new carried
                        ' value.
                        If EmptyString(oPayment.REF_Bank1) Then
                            oPayment.REF_Bank1 = sREF_Bank1
                        Else
                            sREF_Bank1 = oPayment.REF_Bank1
                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' Concatenate invoices
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' The count is read once. Merged payments stay in the collection and are only
                    ' flagged Exported, so the indices stay valid while looping.
                    iCounter = oBatch.Payments.Count
                    For i = 1 To iCounter
                        ' Payments already folded into an earlier one are skipped. Each surviving
                        ' payment starts a new group.
                        If Not oBatch.Payments.Item(i).Exported Then
                            ' First line, new payment, store
                            sRef_Own = oBatch.Payments.Item(i).REF_Own
                            j = 0
                            Do
                                j = j + 1
                                ' Reaching past the last payment ends the group. For example, with
                                ' three payments whose references start A, A, B: payment 1 absorbs
                                ' payment 2, stops at payment 3, and payment 3 then forms a group
                                ' of its own and ends here.
                                If (i + j) > oBatch.Payments.Count Then
                                    'Final line, exit do-loop
                                    'Adjust amounts, based upon the totals in the invoiceamount
                                    oBatch.Payments.Item(i).MON_InvoiceAmount = 0
                                    ' Payment totals are rebuilt from the sum of its invoices,
                                    ' which now include any invoices folded in.
                                    oBatch.Payments.Item(i).MON_TransferredAmount = 0
                                    oBatch.Payments.Item(i).MON_AccountAmount = 0
                                    For Each oInvoice In oBatch.Payments.Item(i).Invoices
                                        oBatch.Payments.Item(i).MON_InvoiceAmount = oBatch.Payments.Item(i).MON_InvoiceAmount + oInvoice.MON_InvoiceAmount
                                        oBatch.Payments.Item(i).MON_TransferredAmount = oBatch.Payments.Item(i).MON_TransferredAmount + oInvoice.MON_TransferredAmount
                                        oBatch.Payments.Item(i).MON_AccountAmount = oBatch.Payments.Item(i).MON_AccountAmount + oInvoice.MON_AccountAmount
                                    Next oInvoice
                                    Exit Do
                                Else
                                    ' Only the first 15 characters are compared, and only with the
                                    ' payments directly after it. A group ends at the first
                                    ' payment that differs, so matching payments that are not
                                    ' adjacent are not merged.
                                    If Left$(oBatch.Payments.Item(i + j).REF_Own, 15) = Left$(sRef_Own, 15) Then
                                        ' Make CopyFrom line to a tempinvoice
                                        oNewInvoice = New valdeNia.Invoice
                                        ' The first invoice of the following payment is given
                                        ' index j+1, so folded invoices number 2, 3, and so on
                                        ' after the group's first invoice.
                                        oNewInvoice = oBatch.Payments.Item(i + j).Invoices.Item(1)
                                        oNewInvoice.Index = j + 1
                                        ' Add it to orig payment.invoices
                                        oNewInvoice = oBatch.Payments(i).Invoices.VB_AddWithObject(oNewInvoice)
                                        ' set Payment to Exported;
                                        oBatch.Payments.Item(i + j).Exported = True
                                    Else
                                        'Final line, exit do-loop
                                        'Adjust amounts, based upon the totals in the invoiceamount
                                        oBatch.Payments.Item(i).MON_InvoiceAmount = 0
                                        ' Same total rebuild as at the end of the batch, done when
                                        ' the next payment starts a different reference.
                                        oBatch.Payments.Item(i).MON_TransferredAmount = 0
                                        oBatch.Payments.Item(i).MON_AccountAmount = 0
                                        For Each oInvoice In oBatch.Payments.Item(i).Invoices
                                            oBatch.Payments.Item(i).MON_InvoiceAmount = oBatch.Payments.Item(i).MON_InvoiceAmount + oInvoice.MON_InvoiceAmount
                                            oBatch.Payments.Item(i).MON_TransferredAmount = oBatch.Payments.Item(i).MON_TransferredAmount + oInvoice.MON_TransferredAmount
                                            oBatch.Payments.Item(i).MON_AccountAmount = oBatch.Payments.Item(i).MON_AccountAmount + oInvoice.MON_AccountAmount
                                        Next oInvoice

                                        Exit Do
                                    End If
                                End If
                            Loop
                        End If
                    Next i
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Prepares ordinary UK payments for export. Status-0 GBP payments to GB accounts become
    ''' domestic ACH payments, and all other status-0 payments are set up as international.
    ''' </summary>
    Function TreatDorrorel_UK(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Try

            For Each oBabelFile In oBabelFiles
                ' Version "99" marks a file as already treated. The version is set before its
                ' payments are processed, and a file already carrying "99" is skipped whole, so a
                ' second call changes nothing.
                If oBabelFile.Version <> "99" Then
                    oBabelFile.Version = "99"
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.StatusCode = 0 Then
                                'Remove leading / in account number
                                If Left(oPayment.E_Account, 1) = "/" Then
                                    oPayment.E_Account = Mid(oPayment.E_Account, 2)
                                End If

                                ' Domestic payments use the same fixed IBAN positions as the
                                ' salary routine. The sort code comes from characters 9-14 and the
                                ' account from the last 8 characters. No IBAN validation is done
                                ' here.
                                If Left(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP" Then
                                    oPayment.PayType = "M" 'ACH - Intra UK
                                    oPayment.DnBNORTBIPayType = "ACH"

                                    'Move sortcode from E_Account to BANK_BranchNo
                                    oPayment.BANK_BranchNo = Mid$(oPayment.E_Account, 9, 6)
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                    oPayment.E_Account = Right$(oPayment.E_Account, 8)
                                    oPayment.BANK_AccountCountryCode = "GB"

                                Else
                                    oPayment.PayType = "I"
                                    oPayment.DnBNORTBIPayType = "GEN"

                                    'Prepare for errors, reset branchtype to Swift/Bicfi
                                    oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT
                                    ' The country code comes from characters 5-6 of the BIC.
                                    oPayment.BANK_AccountCountryCode = Mid$(oPayment.BANK_SWIFTCode, 5, 2)
                                End If

                            End If
                        Next 'payment
                    Next 'batch
                End If
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Matches payments to invoices. For each payment, the routine finds the client that owns the
    ''' receiving account, loads that client's invoice-number description patterns, and extracts
    ''' candidate invoice numbers. The payment is marked matched only when the number of candidates
    ''' fits its invoice count.
    ''' </summary>
    Function TreatEvdarel_TNT(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim aTekstArray(,) As String
        Dim sLastI_Account As String
        Dim i As Integer
        Dim bOK As Boolean
        Dim sAccountNo As String
        Dim aReturnArray(,) As String
        Dim oProfile As valdeNia.Profile
        Dim bFoundOwnAccount As Boolean

        Try

            bOK = True

            sLastI_Account = ""

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' The account lookup runs only when the receiving account changes.
                        ' sLastI_Account is updated only on a successful lookup, so payments to
                        ' the same known account reuse the loaded patterns.
                        If oPayment.I_Account <> sLastI_Account Then
                            ' New account;
                            ' sjekk at Iaccount finnes i vår profile
                            If oPayment.VB_ProfileInUse Then
                                sAccountNo = oPayment.I_Account
                                bFoundOwnAccount = False
                                ' Exit For is taken at each nesting level once the account is
                                ' found, which leaves oClient pointing at the owning client.
                                ' FindDescription relies on that.
                                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                    For Each oClient In oFilesetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If sAccountNo = oaccount.Account Then
                                                sLastI_Account = oPayment.I_Account
                                                bFoundOwnAccount = True
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bFoundOwnAccount Then
                                            Exit For
                                        End If
                                    Next oClient
                                    If bFoundOwnAccount Then
                                        Exit For
                                    End If
                                Next oFilesetup
                            End If
                            If bFoundOwnAccount Then
                                oProfile = oBabelFile.VB_Profile
                                aReturnArray = FindDescription(oProfile.Company_ID, oClient.Client_ID, oClient.DBProfile_ID)
                                aTekstArray = aReturnArray
                            Else
                                ' An account not found in the profile raises error 34234 naming
                                ' the account number. The catch below wraps it, which aborts the
                                ' whole run.
                                Err.Raise(34234, "TreatEvdarel_TNT", "Kontonummer " & sAccountNo & " er ukjent for PelnoVik." & vbCrLf & "Legg inn kontonummeret under 'Avstemming' - 'Klient'" & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                            End If
                        End If

                        i = 0
                        ' Column 0 is skipped. Rows 0 and 1 of each later column each hold an
                        ' optional pattern, and the leading-zero count is reset before each
                        ' extraction.
                        For i = 1 To UBound(aTekstArray, 2)
                            If Len(aTekstArray(0, i)) > 0 Then
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aTekstArray(0, i)
                                oPayment.MATCH_ExtractInvoiceNo("")
                            End If
                            If Len(aTekstArray(1, i)) > 0 Then
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aTekstArray(1, i)
                                oPayment.MATCH_ExtractInvoiceNo("")
                            End If
                        Next i

                        ' Exactly one candidate and one invoice: the extracted number is written
                        ' straight onto that invoice.
                        If oPayment.MATCH_PossibleNumberOfInvoices = 1 And oPayment.Invoices.Count = 1 Then
                            ' bare koble opp Payment med InvoiceInfo
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            For Each oInvoice In oPayment.Invoices
                                ' Six-digit numbers get two leading zeros, so "123456" becomes
                                ' "00123456". A 15-character number is also stored as the
                                ' invoice's unique id.
                                If Len(oPayment.MATCH_InvoiceNumber) = 6 Then
                                    ' These numbers come truncated
                                    ' Must be padded with 2 leading zeroes to match invoiceno in the DB
                                    oPayment.MATCH_InvoiceNumber = "00" & oPayment.MATCH_InvoiceNumber
                                ElseIf Len(oPayment.MATCH_InvoiceNumber) = 15 Then
                                    oInvoice.Unique_Id = oPayment.MATCH_InvoiceNumber
                                End If

                                oInvoice.InvoiceNo = oPayment.MATCH_InvoiceNumber
                                oInvoice.MATCH_Matched = True
                            Next oInvoice
                        Else
                            ' When the candidate count equals the invoice count, each invoice is
                            ' marked matched from its own structured data: an invoice number for
                            ' SCORId, or a unique id for code references.
                            If oPayment.MATCH_PossibleNumberOfInvoices = oPayment.Invoices.Count Then
                                ' The number of possible numbers extracted
                                ' equals the number of invoices i the payment
                                ' very likely that it matches. Overwrite match
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.TypeOfStructuredInfo = valdeNia.BabelFiles.TypeOfStructuredInfo.SCORId Then
                                        ' i_InvoiceNo has a structured value from SCORId
                                        If Len(oInvoice.InvoiceNo) > 0 Then
                                            ' The same padding applies here, but to the invoice's
                                            ' own structured number, not to the extracted one.
                                            If Len(oInvoice.InvoiceNo) = 6 Then
                                                ' These numbers come truncated
                                                ' Must be padded with 2 leading zeroes to match invoiceno in the DB
                                                oInvoice.InvoiceNo = "00" & oInvoice.InvoiceNo
                                            End If
                                            oInvoice.MATCH_Matched = True
                                        End If
                                    End If
                                    If oInvoice.TypeOfStructuredInfo = valdeNia.BabelFiles.TypeOfStructuredInfo.CodeReferenceToLists Then
                                        ' i_InvoiceNo has a structured value from CodeReferenceToLists
                                        If Len(oInvoice.Unique_Id) > 0 Then
                                            oInvoice.MATCH_Matched = True
                                        End If
                                    End If
                                Next oInvoice
                                ' The payment is marked matched even if no invoice qualified in
                                ' the loop above.
                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            Else
                                ' Counts that disagree clear all match data on the payment.
                                oPayment.MATCH_Reset()
                            End If
                        End If
                    Next oPayment 'payment
                Next oBatch 'batch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        ' bOK is never set to False, so a normal return is True. Failures come back as exceptions
        ' instead.
        Return bOK

    End Function

End Module
