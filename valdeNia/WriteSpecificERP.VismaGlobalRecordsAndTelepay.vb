' Builds comma-separated voucher lines for a Visma Global import and writes a Telepay file of
' generated return payments. The three record builders each take a payment, one of its invoices,
' the client and a free text, and return one line in the same column order; they differ only in
' how the account, unit, debit/credit, VAT date and trailer columns depend on sSpecial, MyField
' and MATCH_ID, and they share no state. The Telepay routine turns matched invoices marked BACKPAY
' into new payments in a private BabelFiles set, passes that set to
' WriteTelepay2.WriteTelepay2File, then checks export flags and advances the output file setup's
' sequence counter. Option Compare Text makes every '=' string test here case-insensitive, so
' sSpecial = "IXNEVIA" also matches "ixnevia".
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math
Imports valdeNia.BabelFiles

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns one general-ledger line with no line terminator; the caller joins the lines. Every
    ''' column is built by appending to sLine in a fixed order, so inserting or removing an append
    ''' shifts every later column in the import.
    ''' </summary>
    Private Function WriteVisma_Global_GLRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sChainNo As String, ByRef sSpecial As String) As String
        Dim sLine As String
        ' nStart and nNext hold the 1-based positions of the first and second '#' in MyField, or 0
        ' when absent; for "#77", nStart is 1 and nNext is 0. Only the IXNEVIA account column
        ' reads them.
        Dim nStart, nNext As Short
        nStart = 0
        nNext = 0
        If InStr(1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
            nStart = InStr(1, oInvoice.MyField, "#", CompareMethod.Text)
        End If
        ' Searching from nStart + 1 skips the first '#'. When nStart is 0 there is no '#' at all,
        ' so this search also fails and nNext stays 0.
        If InStr(nStart + 1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
            nNext = InStr(nStart + 1, oInvoice.MyField, "#", CompareMethod.Text)
        End If

        sLine = "" '"RecordNo;FunctionCode;Dimension;Year;Quarter;Period;VoucherType;"
        sLine = "1,"

        ' For GARDAVEX_HAMAR and the three profiles on the next branch, the voucher date is the
        ' run date, not the payment date. The accounting date below always uses the payment date.
        If sSpecial = "GARDAVEX_HAMAR" Then
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        ElseIf sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "RALRAREN_NORGE" Or sSpecial = "SERGELNORGE" Then
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        Else
            'VoucherDate
            sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
        End If

        'VoucherNo
        sLine = sLine & Trim$(oPayment.VoucherNo) & ","

        'AccountingDate
        sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","

        'JournalAccount
        If sSpecial = "IXNEVIA" Then
            ' IXNEVIA writes 109 as the journal account; every other sSpecial value writes 10008.
            sLine = sLine & "109,"
        Else
            sLine = sLine & "10008,"
        End If

        'Text
        If Len(sFreetext) > 50 Then
            ' The free text is cut to its first 50 characters and wrapped in double quotes, so a
            ' 60-character text keeps characters 1 to 50.
            sLine = sLine & """" & Left(sFreetext, 50) & ""","
        Else
            sLine = sLine & """" & sFreetext & ""","
        End If

        'AccountNo and accountname
        If sSpecial = "IXNEVIA" Then
            ' For IXNEVIA the account is the text between the first two '#' in MyField; for
            ' "abc#123#456" that is Mid(field, 5, 3) = "123". With one '#' it is everything after
            ' it.
            If nStart > 0 Then
                If nNext > 0 Then
                    sLine = sLine & Trim$(Mid$(oInvoice.MyField, nStart + 1, (nNext - nStart) - 1)) & ","
                Else
                    sLine = sLine & Trim$(Mid$(oInvoice.MyField, nStart + 1)) & ","
                End If
            Else
                ' With no '#' in MyField, the whole field is written as the account.
                sLine = sLine & oInvoice.MyField & " ,"
            End If
        Else
            ' Outside IXNEVIA, a MATCH_ID containing '-' supplies the account through xDelim with
            ' '-' and index 2. Without a '-', the client number is used.
            If InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text) > 0 Then
                sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 2, "", "", "") & ","

            Else
                sLine = sLine & oClient.ClientNo & ","
            End If
        End If


        'MainUnit;SubUnit;
        If sSpecial = "IXNEVIA" Then
            ' IXNEVIA takes the trimmed CustomerNo without its first character, so " K12345 "
            ' gives "12345".
            sLine = sLine & Mid(oInvoice.CustomerNo.Trim, 2) & ","
        Else
            sLine = sLine & "0,"
        End If

        'Debit
        If oInvoice.MON_InvoiceAmount < 0 Then
            ' The sign of the amount only decides column order. A negative amount puts the account
            ' piece before "0"; zero or a positive amount puts "0" first. The amount itself is
            ' written as an absolute value further on.
            If InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text) > 0 Then
                sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "") & ","
            Else
                sLine = sLine & oInvoice.MATCH_ID & ","
            End If
            'Credit
            sLine = sLine & "0,"
        Else
            'Credit
            sLine = sLine & "0,"
            If InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text) > 0 Then
                sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "") & ","
            Else
                sLine = sLine & oInvoice.MATCH_ID & ","
            End If
        End If

        'DeductionCode (fradragskode)
        If oInvoice.MATCH_ID = "8150" Then
            ' The exact MATCH_ID values 8150 and 3053 are tested before the dash count, so they
            ' win over any split.
            sLine = sLine & "2,"
        ElseIf oInvoice.MATCH_ID = "3053" Then
            sLine = sLine & "1,"
        ElseIf Len(oInvoice.MATCH_ID) - Len(Replace(oInvoice.MATCH_ID, "-", "")) > 1 Then
            ' The dash count is the length lost when '-' is removed. For "4000-1500-3" that is 11
            ' - 9 = 2, which is more than 1, so the xDelim piece at index 3 becomes the deduction
            ' code. A MATCH_ID with a single dash gets "0".
            sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 3, "", "", "") & ","
        Else
            'DeductionCode (fradragskode)
            sLine = sLine & "0,"
        End If

        '1;VatCode;
        sLine = sLine & "0,"

        '0;Quantity1;
        sLine = sLine & "0.000000,"

        'Quantity2;
        sLine = sLine & "0.000000,"

        'Amount
        sLine = sLine & ConvertFromAmountToString(System.Math.Round(System.Math.Abs(oInvoice.MON_InvoiceAmount), 2), "", ".") & "0000,"

        '0;VatAmount;OriginalCurrency;
        sLine = sLine & "0,"

        'VatDate
        sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","

        'Project
        If EmptyString(sChainNo) Then
            ' An empty chain number gives project "0"; otherwise the trimmed chain number is used.
            sLine = sLine & "0,"
        Else
            sLine = sLine & Trim$(sChainNo) & ","
        End If

        '0;DepartmentID;ProjectID;
        sLine = sLine & "0.000000,"

        'WorkHourProductionID;Employee;WorkPlaceID;ReconciliationResultID;
        sLine = sLine & """"","

        'InsertBLOB
        sLine = sLine & "1,"

        'TaxBase;verificationInfo;
        sLine = sLine & "0,"

        '""""";OCRNo;VoucherHeaderText;"
        sLine = sLine & """"","

        'ReconciliationVoucherNo;RepaymentPeriod;RepaymentVoucherNo;SerialName;NoRetreivedSerials;SerieNo;NoRetrievedProjects"
        sLine = sLine & "0,0,0,0,0,0,0"

        ' Only this record rounds the absolute amount to two decimals before formatting, for
        ' example -1234.567 to 1234.57. The customer and not-matched records pass the unrounded
        ' absolute value.
        WriteVisma_Global_GLRecord = sLine

    End Function

    ''' <summary>
    ''' Uses the same column layout as the GL record. The account comes from MyField for IXNEVIA or
    ''' from the client otherwise, CustomerNo fills the debit/credit column, MyField can supply the
    ''' VAT date, MATCH_ID goes in the InsertBLOB column, and IXNEVIA gets a different trailer.
    ''' </summary>
    Private Function WriteVisma_Global_CustomerRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String) As String

        Dim sLine As String
        ' nStart and nNext start at 0 as Short defaults, so the '#' search behaves as in the GL
        ' record.
        Dim nStart, nNext As Short
        If InStr(1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
            nStart = InStr(1, oInvoice.MyField, "#", CompareMethod.Text)
        End If
        If InStr(nStart + 1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
            nNext = InStr(nStart + 1, oInvoice.MyField, "#", CompareMethod.Text)
        End If

        sLine = "" '"RecordNo;FunctionCode;Dimension;Year;Quarter;Period;VoucherType;"
        sLine = "1,"

        If sSpecial = "GARDAVEX_HAMAR" Then
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        ElseIf sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "RALRAREN_NORGE" Or sSpecial = "SERGELNORGE" Then
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        Else
            'VoucherDate
            sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
        End If

        'VoucherNo
        sLine = sLine & Trim$(oPayment.VoucherNo) & ","

        'AccountingDate
        sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","

        'JournalAccount
        If sSpecial = "IXNEVIA" Then
            sLine = sLine & "109,"
        Else
            sLine = sLine & "10008,"
        End If

        'Text
        If Len(sFreetext) > 50 Then
            sLine = sLine & """" & Left(sFreetext, 50) & ""","
        Else
            sLine = sLine & """" & sFreetext & ""","
        End If

        'AccountNo and accountname
        If sSpecial = "IXNEVIA" Then
            If nStart > 0 Then
                If nNext > 0 Then
                    sLine = sLine & Trim$(Mid$(oInvoice.MyField, nStart + 1, (nNext - nStart) - 1)) & ","
                Else
                    sLine = sLine & Trim$(Mid$(oInvoice.MyField, nStart + 1)) & ","
                End If
            Else
                ' For IXNEVIA with no '#' in MyField, the trimmed CustomerNo "109999" is mapped to
                ' account 9999. Any other customer writes MyField as it stands.
                If oInvoice.CustomerNo.Trim = "109999" Then
                    sLine = sLine & "9999,"
                Else
                    sLine = sLine & oInvoice.MyField & ","
                End If

            End If
        Else
            ' Outside IXNEVIA the account is always the client number, whatever MATCH_ID holds.
            sLine = sLine & oClient.ClientNo & ","
        End If


        'MainUnit;SubUnit;
        If sSpecial = "IXNEVIA" Then
            ' For IXNEVIA, a matched invoice drops the first character of the trimmed CustomerNo
            ' ("K500" becomes "500"). An unmatched one keeps it whole.
            If oInvoice.MATCH_Matched Then
                sLine = sLine & Mid(oInvoice.CustomerNo.Trim, 2) & ","
            Else
                sLine = sLine & oInvoice.CustomerNo.Trim & ","
            End If
        Else
            sLine = sLine & "0,"
        End If

        'Debit
        If oInvoice.MON_InvoiceAmount < 0 Then
            ' CustomerNo goes into the debit/credit column untrimmed, unlike the unit column
            ' above. A negative amount puts it before "0"; zero or a positive amount puts it
            ' after.
            sLine = sLine & oInvoice.CustomerNo & ","
            'Credit
            sLine = sLine & "0,"
        Else
            'Credit
            sLine = sLine & "0,"
            sLine = sLine & oInvoice.CustomerNo & ","
        End If

        'DeductionCode (fradragskode)
        sLine = sLine & "0,"

        '1;VatCode;
        sLine = sLine & "0,"

        '0;Quantity1;
        sLine = sLine & "0.000000,"

        'Quantity2;
        sLine = sLine & "0.000000,"

        'Amount
        sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & "0000,"

        '0;VatAmount;OriginalCurrency;
        sLine = sLine & "0,"

        'VatDate
        If sSpecial = "IXNEVIA" Then
            ' IXNEVIA always uses the payment date as the VAT date and never reads MyField here.
            sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
        Else
            ' Outside IXNEVIA, the text after the second '#' in MyField is used as the VAT date
            ' as it stands, without date formatting; for "abc#123#456" that is "456".
            If nNext > 0 Then
                sLine = sLine & Trim$(Mid$(oInvoice.MyField, nNext + 1)) & ","
            Else
                ' Without a second '#' in MyField, the VAT date falls back to the formatted
                ' payment date.
                sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
            End If
        End If

        'Project
        sLine = sLine & "0,"

        '0;DepartmentID;ProjectID;
        sLine = sLine & "0.000000,"

        'WorkHourProductionID;Employee;WorkPlaceID;
        sLine = sLine & """"","

        'ReconciliationResultID
        sLine = sLine & "1,"

        'InsertBLOB
        sLine = sLine & oInvoice.MATCH_ID & ","

        '""""";OCRNo;VoucherHeaderText;"
        sLine = sLine & """"","

        'ReconciliationVoucherNo;RepaymentPeriod;RepaymentVoucherNo;SerialName;NoRetreivedSerials;SerieNo;NoRetrievedProjects"
        If sSpecial = "IXNEVIA" Then
            ' The IXNEVIA trailer differs from the default one, with a 6 in the fifth position.
            sLine = sLine & "0, 0, 0, 0, 6, 0, 0"
        Else
            ' Every profile other than IXNEVIA ends with seven zeros and no spaces.
            sLine = sLine & "0,0,0,0,0,0,0"
        End If


        ' The line carries MATCH_ID unchanged in the InsertBLOB column, where the GL record writes
        ' 1.
        WriteVisma_Global_CustomerRecord = sLine

    End Function
    ''' <summary>
    ''' Builds the line for an invoice that reached no account. The account is always the client
    ''' number, the unit is always 0, MATCH_ID is written whole with no '-' splitting, and the
    ''' deduction, project and InsertBLOB columns are fixed values.
    ''' </summary>
    Private Function WriteVisma_Global_NotMatchedRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String) As String
        Dim sLine As String
        sLine = ""

        'RecordNo;FunctionCode;Dimension;Year;Quarter;Period;VoucherType;"
        sLine = "1,"

        If sSpecial = "GARDAVEX_HAMAR" Then
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        ElseIf sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "RALRAREN_NORGE" Or sSpecial = "SERGELNORGE" Then
            sLine = sLine & Format(Date.Today, "dd.MM.yyyy") & ","
        Else
            'VoucherDate
            sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","
        End If

        'VoucherNo
        sLine = sLine & Trim$(oPayment.VoucherNo) & ","

        'AccountingDate
        sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","

        'JournalAccount
        If sSpecial = "IXNEVIA" Then
            sLine = sLine & "109,"
        Else
            sLine = sLine & "10008,"
        End If

        'Text
        If Len(sFreetext) > 50 Then
            sLine = sLine & """" & Left(sFreetext, 50) & ""","
        Else
            sLine = sLine & """" & sFreetext & ""","
        End If

        'AccountNo and accountname
        sLine = sLine & oClient.ClientNo & ","

        'MainUnit;SubUnit;
        sLine = sLine & "0,"

        'Debit
        If oInvoice.MON_InvoiceAmount < 0 Then
            ' MATCH_ID is not split here, so "4000-1500" is written as it stands. A negative
            ' amount puts it before "0"; zero or a positive amount puts it after.
            sLine = sLine & oInvoice.MATCH_ID & ","
            'Credit
            sLine = sLine & "0,"
        Else
            'Credit
            sLine = sLine & "0,"
            sLine = sLine & oInvoice.MATCH_ID & ","
        End If

        'DeductionCode (fradragskode)
        sLine = sLine & "0,"

        '1;VatCode;
        sLine = sLine & "0,"

        '0;Quantity1;
        sLine = sLine & "0.000000,"

        'Quantity2;
        sLine = sLine & "0.000000,"

        'Amount
        sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & "0000,"

        '0;VatAmount;OriginalCurrency;
        sLine = sLine & "0,"

        'VatDate
        sLine = sLine & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ","

        '0;DepartmentID;ProjectID;
        sLine = sLine & "0,"
        ' The "0," before this holds the Project column, fixed at 0, so the column count matches
        ' the other two records.
        sLine = sLine & "0.000000,"

        'WorkHourProductionID;Employee;WorkPlaceID;
        sLine = sLine & """"","

        'ReconciliationResultID
        sLine = sLine & "1,"

        'InsertBLOB
        sLine = sLine & "0,"

        '""""";OCRNo;VoucherHeaderText;"
        sLine = sLine & """"","

        'ReconciliationVoucherNo;RepaymentPeriod;RepaymentVoucherNo;SerialName;NoRetreivedSerials;SerieNo;NoRetrievedProjects"
        If sSpecial = "IXNEVIA" Then
            ' IXNEVIA uses the same spaced trailer with 6 in the fifth position as the customer
            ' record.
            sLine = sLine & "0, 0, 0, 0, 6, 0, 0"
        Else
            sLine = sLine & "0,0,0,0,0,0,0"
        End If

        ' The amount column here is the absolute amount without rounding.
        WriteVisma_Global_NotMatchedRecord = sLine

    End Function
    ''' <summary>
    ''' Collects return payments into a fresh BabelFiles set, writes them as a Telepay file, then
    ''' checks export flags and updates the output file setup's sequence counter. Returns True when
    ''' nothing needed writing or the write checked out, False after the warning box, and wraps any
    ''' exception in a PaymentException.
    ''' </summary>
    Private Function WriteVisma_Global_PrepareAndWriteTelepayFile(oLocalBabelFiles As BabelFiles, sFileNameTelepay As String, iFormat_ID As Integer, iVB_FilenameInNo As Integer) As Boolean
        Dim oBabelFile As BabelFile
        Dim oBabelBatch As Batch
        Dim oBabelPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFiles As BabelFiles
        Dim oLocalBabelFile As BabelFile
        Dim FoundReturn As Boolean = False
        Dim oLocalBabelBatch As Batch
        Dim bBatchOK As Boolean = False
        Dim oLocalPayment As Payment
        Dim oLocalInvoice As Invoice
        Dim oLocalFreetext As Freetext
        Dim sOld_I_Account As String = String.Empty
        Dim sText As String = String.Empty
        Dim bExportoLocalPayment As Boolean = False
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim sFileExtensionToUse As String
        Dim sFilenameWithoutExtension As String
        Dim bExportoLocalPayments As Boolean
        Dim iSeqNoPayments As Integer
        Dim bContainsReturnPayments As Boolean = False
        Dim sOldCustomerNo As String = String.Empty
        Dim iSeqNoTotal As Integer = 0
        Dim iFilenameOut_ID As Integer = 0


        Try
            ' The generated payments live in their own container with one file and one batch, so
            ' the input BabelFiles are only read here, apart from the file setup updated at the
            ' end.
            oFiles = New BabelFiles
            oLocalBabelFile = oFiles.Add("")
            oLocalBabelFile.DATE_Production = DateToString(Now)
            oLocalBabelFile.CreateBatches()
            oLocalBabelBatch = oLocalBabelFile.Batches.Add("")

            'Pick returnpayments FIRST
            For Each oBabelFile In oLocalBabelFiles
                ' Header fields are copied from the first input file only; FoundReturn turns this
                ' into a run-once block.
                If FoundReturn = False Then
                    FoundReturn = True

                    oLocalBabelFile.FilenameIn = oBabelFile.FilenameIn
                    oLocalBabelFile.Special = oBabelFile.Special
                    oLocalBabelFile.StatusCode = "00"
                    oLocalBabelFile.VB_FilenameInNo = oBabelFile.VB_FilenameInNo
                    oLocalBabelFile.VB_FileSetupID = oBabelFile.VB_FileSetupID
                    oLocalBabelFile.VB_Profile = oBabelFile.VB_Profile
                    oLocalBabelFile.VB_ProfileInUse = oBabelFile.VB_ProfileInUse
                End If

                For Each oBabelBatch In oBabelFile.Batches
                    ' bBatchOK likewise copies format and profile from the first input batch only,
                    ' whichever file it belongs to.
                    If bBatchOK = False Then

                        bBatchOK = True
                        oLocalBabelBatch.ImportFormat = oBabelBatch.ImportFormat
                        oLocalBabelBatch.VB_Profile = oBabelBatch.VB_Profile
                        oLocalBabelBatch.VB_ProfileInUse = oBabelBatch.VB_ProfileInUse
                        oLocalBabelBatch.StatusCode = "00"

                    End If
                    For Each oBabelPayment In oBabelBatch.Payments

                        For Each oInvoice In oBabelPayment.Invoices

                            ' An invoice becomes a return payment only when it is final, matched
                            ' and has MyField equal to "BACKPAY". Each such invoice produces its
                            ' own payment, so two qualifying invoices on one payment give two new
                            ' payments.
                            If oInvoice.MATCH_Final Then
                                If oInvoice.MATCH_Matched Then
                                    If oInvoice.MyField = "BACKPAY" Then

                                        bContainsReturnPayments = True
                                        oLocalPayment = oLocalBabelBatch.Payments.Add("")
                                        oLocalPayment.VB_Profile = oBabelPayment.VB_Profile
                                        oLocalPayment.VB_ProfileInUse = oBabelPayment.VB_ProfileInUse
                                        oLocalPayment.ImportFormat = oBabelPayment.ImportFormat
                                        oLocalPayment.StatusCode = "00"
                                        oLocalPayment.Exported = False

                                        oLocalPayment.E_Name = oBabelPayment.E_Name
                                        oLocalPayment.E_Adr1 = oBabelPayment.E_Adr1
                                        oLocalPayment.E_Adr2 = oBabelPayment.E_Adr2
                                        oLocalPayment.E_Adr3 = oBabelPayment.E_Adr3
                                        oLocalPayment.E_City = oBabelPayment.E_City
                                        oLocalPayment.E_Zip = oBabelPayment.E_Zip
                                        oLocalPayment.DATE_Payment = DateToString(System.DateTime.Now)
                                        ' The original payment's own account becomes the receiver
                                        ' account of the new payment.
                                        oLocalPayment.E_Account = oBabelPayment.I_Account
                                        oLocalPayment.I_Account = "XXXXXXXXXXX"
                                        oLocalPayment.MON_InvoiceCurrency = oBabelPayment.MON_InvoiceCurrency

                                        oLocalInvoice = oLocalPayment.Invoices.Add("")
                                        ' The new invoice amount is the source payment's
                                        ' MON_LocalExchRate multiplied by 100, not the matched
                                        ' invoice's amount.
                                        oLocalInvoice.MON_InvoiceAmount = oBabelPayment.MON_LocalExchRate * 100
                                        oLocalInvoice.ImportFormat = oInvoice.ImportFormat
                                        oLocalInvoice.MON_TransferredAmount = 0
                                        oLocalInvoice.StatusCode = "00"

                                        bExportoLocalPayment = False
                                        sText = ""
                                        ' The first free-text line is fixed text. The second
                                        ' carries "FNR: " plus the matched invoice's MATCH_ID.
                                        sText = "Overføring bankgebyr"
                                        oLocalFreetext = oLocalInvoice.Freetexts.Add("")
                                        oLocalFreetext.Text = sText
                                        'set invoice reference
                                        sText = "FNR: " & oInvoice.MATCH_ID
                                        oLocalFreetext = oLocalInvoice.Freetexts.Add("")
                                        oLocalFreetext.Text = sText


                                        oLocalPayment.PayCode = "602"
                                        ' The payment total equals its single invoice amount, and
                                        ' the output ID is the iFormat_ID passed in.
                                        oLocalPayment.MON_InvoiceAmount = oLocalInvoice.MON_InvoiceAmount
                                        oLocalPayment.VB_FilenameOut_ID = iFormat_ID

                                    End If

                                End If
                            End If
                        Next oInvoice
                    Next oBabelPayment
                Next oBabelBatch

            Next oBabelFile
            ' export file with returnpayments only
            If bContainsReturnPayments Then
                oLocalBabelBatch.AddInvoiceAmountOnBatch()
                sFilenameWithoutExtension = sFileNameTelepay
                If InStr(sFileNameTelepay, ".", CompareMethod.Text) > 0 Then
                    sFileExtensionToUse = Mid(sFileNameTelepay, InStr(sFileNameTelepay, ".", CompareMethod.Text))
                    sFilenameWithoutExtension = Replace(sFilenameWithoutExtension, sFileExtensionToUse, "")
                Else
                    sFileExtensionToUse = ".Dat"
                End If

                ' The input setup is found first; the out setup's SeqNoTotal is read in a second
                ' pass, wherever that setup sits in the collection.
                For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                    ' If no setup has this ID, iFilenameOut_ID stays 0 and the second pass will
                    ' look for setup 0. oBabelFile here is the last file left by the loop above,
                    ' so its profile is the one searched.
                    If oFileSetup.FileSetup_ID = iVB_FilenameInNo Then
                        sOldCustomerNo = oFileSetup.AdditionalNo.Trim
                        sOld_I_Account = oFileSetup.CompanyNo.Trim
                        'The filesetup_ID for the Telepayfile_out
                        iFilenameOut_ID = oFileSetup.FileSetupOut
                    End If
                Next oFileSetup
                For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                    If oFileSetup.FileSetup_ID = iFilenameOut_ID Then
                        ' iSeqNoTotal keeps 0 when no setup matches the out ID.
                        iSeqNoTotal = oFileSetup.SeqNoTotal
                    End If
                Next oFileSetup

                ' All generated payments go out in one call on oFiles, with the old account and
                ' customer number from the input setup and the current sequence total.
                WriteTelepay2.WriteTelepay2File(oFiles, False, sFileNameTelepay, iFormat_ID, String.Empty, String.Empty, _
                iVB_FilenameInNo, sOld_I_Account, sOldCustomerNo, "", False, False, iSeqNoTotal, iSeqNoPayments, String.Empty, "RETURNPAYMENTS", _
                BabelFiles.Bank.No_Bank_Specified, Nothing, Nothing)

                bExportoLocalPayments = True
                ' check that all returnpayments are exported;
                For Each oBabelFile In oLocalBabelFiles
                    For Each oBabelBatch In oBabelFile.Batches
                        For Each oBabelPayment In oBabelBatch.Payments
                            For Each oInvoice In oBabelPayment.Invoices
                                ' Any invoice with MATCH_ID "RET" on a payment whose Exported flag
                                ' is not set fails the check. A single such payment is enough to
                                ' return False.
                                If oInvoice.MATCH_ID = "RET" Then
                                    If Not oBabelPayment.Exported Then
                                        bExportoLocalPayments = False
                                    End If
                                End If
                            Next 'oInvoice
                        Next 'oPayment
                    Next 'oBabelBatch
                Next 'oBabelFile
                If Not bExportoLocalPayments Then
                    ' On failure the function returns False before the sequence counter is
                    ' changed.
                    MsgBox(LRS(12007, Nothing, Nothing, Nothing), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "PelnoVik")
                    WriteVisma_Global_PrepareAndWriteTelepayFile = False
                    Exit Function
                Else
                    ' push down filesetup_out for next file;
                    For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                        If oFileSetup.FileSetup_ID = iFilenameOut_ID Then
                            ' The out setup's SeqNoTotal becomes iSeqNoPayments minus one, as that
                            ' variable stands after the write call. The setup is marked Changed
                            ' and its profile ChangeUnder.
                            oFileSetup.SeqNoTotal = iSeqNoPayments - 1
                            oFileSetup.Status = Profile.CollectionStatus.Changed
                            oBabelFile.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                        End If
                    Next oFileSetup
                End If
            End If

        Catch exExcepton As Exception
            If oLocalBabelBatch Is Nothing Then
                oLocalBabelBatch = Nothing
            End If
            If oLocalBabelFile Is Nothing Then
                oLocalBabelFile = Nothing
            End If
            If oFiles Is Nothing Then
                oFiles = Nothing
            End If

            ' The error names this function and carries oBabelPayment, which is the last payment
            ' reached by a loop or Nothing if the failure came before any.
            Throw New Payment.PaymentException("Function: WriteVisma_Global" & vbCrLf & exExcepton.Message, exExcepton, oBabelPayment, "", sFileNameTelepay)
        End Try

        ' Reached also when no BACKPAY invoice was found, in which case no file is written and
        ' True is still returned.
        WriteVisma_Global_PrepareAndWriteTelepayFile = True

    End Function
    Public Function NEWMSXML_WriteKAR_Kontovask_Nets(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFileSetup_ID As Integer, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeOfFile As BabelFiles.FileType) As Boolean

    End Function

End Module
