' Produces two reconciliation exports: a fixed-width InfoEasy general-ledger text file and an
' Excel workbook. WriteInfoEasy_HBFile walks the files, batches and payments and picks payments by
' bank account and client number. It looks up each account's GL and result accounts in the
' profile's file setups and calls WriteInfoEasy_GLBankRecord to build one debit and one credit
' line per batch. That helper numbers lines with the module-level counter, which keeps counting
' across calls. Write_GarnenixXLSFile drives Excel through interop, writing a control row per
' batch and one row per invoice of OCR payments, and Option Compare Text makes every string
' comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.Payment
Imports valdeNia.BabelFiles
Imports valdeNia.BabelFile
Imports valdeNia.Batch
Imports valdeNia.Invoice
Imports valdeNia.ERPDB
Imports valdeNia.StripCharacters

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Running record number for InfoEasy GL lines; it is incremented before each line is built and
    ''' never reset in this module, so numbering continues across batches, files and calls.
    ''' </summary>
    Private nGLNumericTimeSerial As Integer

#Region "InfoEasy"

    Public Function WriteInfoEasy_HBFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sClientNo As String, ByVal sSpecial As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        Dim oBabelfile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bExportinvoice As Boolean
        Dim bFoundClient As Boolean
        Dim bFirstGLwritten As Boolean = False

        Dim sLine As String
        Dim sCurrentClientNo As String
        Dim bFileExists As Boolean
        Dim nAmountTotal As Double
        Dim bLastGLwritten As Boolean = False
        Dim bGLIsOK As Boolean = True
        Dim sGLAccount As String
        Dim sGLResultaccount As String
        Dim sCurrentAccount As String = ""

        bGLIsOK = True

        oFs = New Scripting.FileSystemObject
        ' The file is opened for appending and created if absent, so repeated calls add to the
        ' same output instead of overwriting it.
        oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

        For Each oBabelfile In oBabelFiles

            ' First pass only decides whether the file has any payment whose StatusCode is not
            ' "-1" that passes the filter, stopping at the first hit; files without one are
            ' skipped entirely.
            bExportoPayment = False
            For Each oBatch In oBabelfile.Batches
                For Each oPayment In oBatch.Payments
                    If Not oPayment.StatusCode = "-1" Then
                        If bMultiFiles = False Then
                            bExportoPayment = True
                        Else
                            'ERP.Client and Account is found in REMITTEDINFOLINE
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoPayment = True
                                    End If
                                Else
                                    bExportoPayment = True
                                End If
                            End If
                        End If
                    End If
                    If bExportoPayment Then Exit For
                Next oPayment
                If bExportoPayment Then Exit For
            Next oBatch

            If bExportoPayment = True Then

                For Each oBatch In oBabelfile.Batches
                    ' A batch is exported when any of its payments passes the same filter;
                    ' StatusCode is not checked in this pass.
                    bExportoBatch = False
                    For Each oPayment In oBatch.Payments
                        If bMultiFiles = False Then
                            bExportoBatch = True
                        Else
                            'ERP.Client and Account is found in REMITTEDINFOLINE
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBatch = True
                                    End If
                                Else
                                    bExportoBatch = True
                                End If
                            End If
                        End If

                    Next oPayment
                    If bExportoBatch = True Then
                        ' Reset per batch so each exported batch gets exactly one debit/credit
                        ' pair, written when its first matching payment is reached.
                        bFirstGLwritten = False

                        For Each oPayment In oBatch.Payments

                            bExportoPayment = False

                            If bMultiFiles = False Then
                                bExportoPayment = True
                            Else
                                'ERP.Client and Account is found in REMITTEDINFOLINE
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoPayment = True
                                        End If
                                    Else
                                        bExportoPayment = True
                                    End If
                                End If
                            End If

                            If bExportoPayment Then
                                ' The lookup runs only when the account differs from the last one
                                ' resolved; otherwise sGLAccount, sGLResultaccount and
                                ' bFoundClient keep their values from the earlier payment, even
                                ' across batches and files.
                                If oPayment.I_Account <> sCurrentAccount Then
                                    If oPayment.VB_ProfileInUse Then
                                        bFoundClient = False
                                        ' The three Exit For checks stop the search at the first
                                        ' profile account whose number equals I_Account, which
                                        ' also leaves oClient on the client owning that account.
                                        For Each oFilesetup In oBabelfile.VB_Profile.FileSetups
                                            For Each oClient In oFilesetup.Clients
                                                For Each oaccount In oClient.Accounts
                                                    If oPayment.I_Account = oaccount.Account Then
                                                        sGLAccount = Trim$(oaccount.GLAccount)
                                                        sGLResultaccount = Trim$(oaccount.GLResultsAccount)
                                                        sCurrentAccount = oPayment.I_Account
                                                        bFoundClient = True
                                                        Exit For
                                                    End If
                                                Next oaccount
                                                If bFoundClient Then Exit For
                                            Next oClient
                                            If bFoundClient Then Exit For
                                        Next oFilesetup

                                    End If
                                End If
                                ' The file is closed before raising so the handle is released when
                                ' error 12003 propagates to the caller.
                                If Not bFoundClient Then
                                    oFile.Close()
                                    Err.Raise(12003, "WriteInfoEasy", LRS(12003, oPayment.I_Account))
                                End If

                                ' Both lines carry the batch total rather than this payment's
                                ' amount; later payments in the batch only drive the account
                                ' lookup above and write nothing.
                                If Not bFirstGLwritten Then
                                    ' Write first GL line (balance sheet)
                                    sLine = WriteInfoEasy_GLBankRecord(oBatch, oPayment, oClient, sGLAccount, sSpecial, 1)
                                    oFile.WriteLine((sLine))

                                    ' Write second GL line (Resultatregnskapet)
                                    sLine = WriteInfoEasy_GLBankRecord(oBatch, oPayment, oClient, sGLResultaccount, sSpecial, 2)
                                    oFile.WriteLine((sLine))

                                    bFirstGLwritten = True

                                End If

                            End If
                        Next oPayment

                    End If

                Next oBatch

            End If

        Next oBabelfile
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If

        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        WriteInfoEasy_HBFile = True

    End Function
    ''' <summary>
    ''' iPostNo 1 produces the positive debit line and any other value the negative credit line;
    ''' otherwise the two lines differ only in the account passed in and the record number.
    ''' </summary>
    Private Function WriteInfoEasy_GLBankRecord(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oClient As Client, ByVal sGLAccount As String, ByVal sSpecial As String, ByVal iPostNo As Integer) As String

        nGLNumericTimeSerial = nGLNumericTimeSerial + 1

        Dim sTmp As String = ""
        Dim sGLDate As String
        Dim dTmp As Date

        ' "19900101" marks a missing date: the value date is preferred, then the payment date,
        ' then today's date through DateToString, always as a yyyymmdd string.
        If oPayment.DATE_Value <> "19900101" Then
            sGLDate = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            sGLDate = oPayment.DATE_Payment
        Else
            dTmp = Today
            sGLDate = DateToString(dTmp)
        End If

        ' 1 GL-record, Balance sheet
        ' ****************************
        sTmp = "7"   ' transaction code
        sTmp = sTmp & PadLeft(CStr(nGLNumericTimeSerial), 5, " ")   ' transaction number
        ' The first six characters of the yyyymmdd date give the yyyymm posting period.
        sTmp = sTmp & Left(sGLDate, 4) & Mid(sGLDate, 5, 2)  ' Posting period. format yyyymm
        sTmp = sTmp & Space(9)   ' Documentreference
        sTmp = sTmp & Space(9)   ' Linenumber documentreference
        sTmp = sTmp & PadRight(sGLDate, 8, " ") ' Date
        sTmp = sTmp & Space(8) ' blank
        sTmp = sTmp & Space(2) ' blank
        sTmp = sTmp & Space(1) ' blank
        'Screen/Batch
        sTmp = sTmp & "H"
        ' Accountno
        sTmp = sTmp & PadRight(xDelim(sGLAccount, "-", 1), 6, " ") ' Accountno
        ' With the account number above, the five account fields come from the dash-separated
        ' parts of sGLAccount, each padded to its width; e.g. "3000-10" fills account "3000" and
        ' subaccount "10" and leaves department, project and employee blank.
        sTmp = sTmp & PadRight(xDelim(sGLAccount, "-", 2), 3, " ") ' Subaccountno
        sTmp = sTmp & PadRight(xDelim(sGLAccount, "-", 3), 6, " ") ' Departmentno
        sTmp = sTmp & PadRight(xDelim(sGLAccount, "-", 4), 6, " ") ' ProsjectNo
        sTmp = sTmp & PadRight(xDelim(sGLAccount, "-", 5), 6, " ") ' EmployeeNo

        sTmp = sTmp & Space(14) '  Documentreference
        sTmp = sTmp & Space(2) '  Blank
        sTmp = sTmp & Space(1) '  Clientvariant
        sTmp = sTmp & Space(6) '  Licensekey

        ' MON_ amounts are in hundredths, and Abs before dividing by 100 or -100 makes the debit
        ' always positive and the credit always negative whatever the batch sign; e.g. 123456
        ' gives "1234.56" or "-1234.56", left-padded to 14. Replacing commas keeps a dot decimal
        ' separator in locales that format with a comma.
        If iPostNo = 1 Then ' Debet
            ' Amount in NOK
            sTmp = sTmp & Replace(PadLeft(VB6.Format(Math.Abs(oBatch.MON_InvoiceAmount) / 100, "##0.00"), 14, " "), ",", ".")
        Else ' Credit
            ' Amount in NOK
            sTmp = sTmp & Replace(PadLeft(VB6.Format(Math.Abs(oBatch.MON_InvoiceAmount) / -100, "##0.00"), 14, " "), ",", ".")
        End If

        sTmp = sTmp & "NOK  "
        ' Currency is fixed to NOK at rate 100.000, so the transaction-value amount below repeats
        ' the NOK amount exactly.
        sTmp = sTmp & " 100.000"

        If iPostNo = 1 Then ' Debet
            ' Amounttransvalue
            sTmp = sTmp & Replace(PadLeft(VB6.Format(Math.Abs(oBatch.MON_InvoiceAmount) / 100, "##0.00"), 14, " "), ",", ".")
        Else ' Credit.
            ' Amounttransvalue
            sTmp = sTmp & Replace(PadLeft(VB6.Format(Math.Abs(oBatch.MON_InvoiceAmount) / -100, "##0.00"), 14, " "), ",", ".")
        End If

        sTmp = sTmp & "FraPelnoVik"

        WriteInfoEasy_GLBankRecord = sTmp


    End Function

#End Region ' End InfoEasy
#Region "GarnenixXLSExport"
    ''' <summary>
    ''' Returns True only when no exception occurred, because any failure is rethrown as a
    ''' PaymentException after Excel is shut down.
    ''' </summary>
    Public Function Write_GarnenixXLSFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim oBabelfile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoPayment As Boolean
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xlSheet As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWS As Microsoft.Office.Interop.Excel.Worksheet
        Dim lXLRowCounter As Long
        Dim bKIDLinkOpen As Boolean

        Try

            bExportoPayment = False
            ' Row 1 holds the headers, so data starts at row 2 and the counter advances after each
            ' written row.
            lXLRowCounter = 2

            xlApp = New Microsoft.Office.Interop.Excel.Application
            xlApp.Visible = False
            xlSheet = xlApp.Workbooks.Add
            xlSheet.Sheets.Item(1).Cells(1, 1).Value = "Kundnr."
            xlSheet.Sheets.Item(1).Cells(1, 2).Value = "Fakturanr."
            xlSheet.Sheets.Item(1).Cells(1, 3).Value = "Beløp"
            xlSheet.Sheets.Item(1).Cells(1, 4).Value = "Betalers navn"
            xlSheet.Sheets.Item(1).Columns("D:D").ColumnWidth = 35
            xlSheet.Sheets.Item(1).Cells(1, 5).Value = "KID"
            ' Text format on column E stops Excel from turning KID references into numbers, which
            ' would drop leading zeros.
            xlSheet.Sheets.Item(1).Columns("E:E").NumberFormat = "@"  ' Text format
            xlSheet.Sheets.Item(1).Columns("E:E").ColumnWidth = 25

            For Each oBabelfile In oBabelFiles
                For Each oBatch In oBabelfile.Batches
                    ' Reset per batch so a batch with OCR payments gets one control row before its
                    ' first invoice row; a batch without OCR payments gets no rows.
                    bKIDLinkOpen = False
                    For Each oPayment In oBatch.Payments
                        If IsOCR(oPayment.PayCode) Then
                            ' The control row holds the batch total converted from hundredths, a
                            ' fixed label and the bank reference, with customer and invoice number
                            ' left empty.
                            If Not bKIDLinkOpen Then
                                'Insert control record
                                xlSheet.Sheets.Item(1).Cells(lXLRowCounter, 3).Value = oBatch.MON_InvoiceAmount / 100
                                xlSheet.Sheets.Item(1).Cells(lXLRowCounter, 4).Value = "Sum kontoutdrag"
                                xlSheet.Sheets.Item(1).Cells(lXLRowCounter, 5).Value = "REF: " & oBatch.REF_Bank
                                bKIDLinkOpen = True
                                lXLRowCounter = lXLRowCounter + 1
                            End If
                            For Each oInvoice In oPayment.Invoices
                                xlSheet.Sheets.Item(1).Cells(lXLRowCounter, 1).Value = oInvoice.CustomerNo
                                xlSheet.Sheets.Item(1).Cells(lXLRowCounter, 2).Value = oInvoice.InvoiceNo
                                xlSheet.Sheets.Item(1).Cells(lXLRowCounter, 3).Value = oInvoice.MON_InvoiceAmount / 100
                                xlSheet.Sheets.Item(1).Cells(lXLRowCounter, 4).Value = oPayment.E_Name
                                xlSheet.Sheets.Item(1).Cells(lXLRowCounter, 5).Value = oInvoice.Unique_Id
                                lXLRowCounter = lXLRowCounter + 1
                            Next oInvoice
                            ' Only OCR payments are flagged as exported; all other payments keep
                            ' their current flag.
                            oPayment.Exported = True
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelfile

            xlSheet.SaveAs(sFilenameOut)

        Catch ex As Exception
            ' oPayment is the payment being processed when the error occurred, or Nothing if Excel
            ' failed before the loop reached a payment.
            Throw New Payment.PaymentException("Function: Write_GarnenixXLSFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' The workbook is closed without saving, since SaveAs has already written it on
            ' success, and Excel is quit in Finally so the hidden instance does not outlive a
            ' failure.
            If Not xlSheet Is Nothing Then
                xlSheet.Close(False, sFilenameOut)
                xlSheet = Nothing
            End If
            If Not xlApp Is Nothing Then
                xlApp.Quit()
                xlApp = Nothing
            End If

        End Try


        Write_GarnenixXLSFile = True

    End Function
#End Region 'GarnenixXLSExport

End Module
