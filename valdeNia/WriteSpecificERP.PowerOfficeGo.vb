' Builds an Excel voucher import workbook from the payments in a BabelFiles collection, driving
' Excel through Office interop. A single function writes a section tag and a fixed heading row. It
' then walks every BabelFile, batch, payment and invoice in collection order. For each batch it
' writes one batch-level row, and another whenever the payer account changes, followed by one row
' for each finally matched invoice. The GL account for the batch row is found in the profile's
' FileSetups, Clients and Accounts and is cached between payments by the previous account number.
' The workbook is saved only after all rows are written, and the Finally block closes it without
' saving and quits Excel; Option Compare Text makes every string comparison here, including the
' account lookups, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Linq
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

Partial Module WriteSpecificERP
    ''' <summary>
    ''' Returns True when every row was written and the workbook saved; any failure comes out as a
    ''' Payment.PaymentException instead, so the function never returns False. Amounts in the source
    ''' objects are in hundredths and are divided by 100 on output.
    ''' </summary>
    Public Function Write_PowerOfficeGo(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext

        '.xls
        Dim oExcel As Excel.Application
        Dim oBook As Excel.Workbook
        Dim oSheet As Excel.Worksheet

        ' Next worksheet row to write: row 1 holds the section tag, row 2 the headings, and data
        ' starts at row 3.
        Dim iCellCounter As Long
        Dim sCellDateValue As String = ""

        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        ' Keeps its value between payments: a payment whose account matches the previous one skips
        ' the lookup and relies on the value left by the last search.
        Dim bAccountFound As Boolean
        Dim bVATIncluded As Boolean
        Dim bAmountVatIncluded As Boolean
        Dim bCurrencyVatIncluded As Boolean
        Dim bTransLineAdded As Boolean
        Dim sGLAccount As String
        Dim sGLResultsAccount As String = ""
        Dim sOldI_Account As String
        Dim sTmp As String
        Dim sMnemonic As String = ""
        ' False means the current batch, or the current account within it, still needs its
        ' batch-level row; it is reset for each batch and after each new account lookup.
        Dim bExportoBatch As Boolean
        Dim bExportoInvoice As Boolean = False
        Dim sFreetextualReference As String
        Dim iNoOfDecimals As Short

        Try

            bExportoBatch = False
            '-------------------------------
            'START BOTTOM PART OF WORKFILES
            '-------------------------------

            'Open the Excel file
            oExcel = New Microsoft.Office.Interop.Excel.Application()
            ' Excel runs hidden and is asked to quit in the Finally block even when an error
            ' occurs.
            oExcel.Visible = False

            oBook = oExcel.Workbooks.Add

            ' Cell A1 carries the section tag and row 2 the headings; the data rows below write to
            ' fixed column numbers, so changing a heading's position means changing the matching
            ' column index in the loop as well.
            oBook.Sheets(1).Cells(1, 1).Value = "[Vouchers]"
            oSheet = oBook.Sheets(1)

            iCellCounter = 2
            oBook.Sheets(1).Cells(iCellCounter, 1).Value = "VoucherNo"
            oBook.Sheets(1).Cells(iCellCounter, 2).Value = "SaftBatchId"
            oBook.Sheets(1).Cells(iCellCounter, 3).Value = "SaftSourceId"
            oBook.Sheets(1).Cells(iCellCounter, 4).Value = "DocumentDate"
            oBook.Sheets(1).Cells(iCellCounter, 5).Value = "PostingDate"
            oBook.Sheets(1).Cells(iCellCounter, 6).Value = "VoucherType"
            oBook.Sheets(1).Cells(iCellCounter, 7).Value = "Account"
            oBook.Sheets(1).Cells(iCellCounter, 8).Value = "AccountName"
            oBook.Sheets(1).Cells(iCellCounter, 9).Value = "VAT"
            oBook.Sheets(1).Cells(iCellCounter, 10).Value = "Amount"
            ' Only rows 2 to 9999 of the Amount column get the two-decimal format; rows past 9999
            ' keep Excel's default format.
            oBook.Sheets(1).Range("J2:J9999").NumberFormat = "0.00"

            oBook.Sheets(1).Cells(iCellCounter, 11).Value = "Currency"
            oBook.Sheets(1).Cells(iCellCounter, 12).Value = "CurrencyAmount"
            ' CurrencyAmount gets the same two-decimal format over the same row range.
            oBook.Sheets(1).Range("L2:L9999").NumberFormat = "0.00"

            oBook.Sheets(1).Cells(iCellCounter, 13).Value = "Discount"
            oBook.Sheets(1).Cells(iCellCounter, 14).Value = "Quantity"
            oBook.Sheets(1).Cells(iCellCounter, 15).Value = "InvoiceNo"

            oBook.Sheets(1).Cells(iCellCounter, 16).Value = "CID"
            oBook.Sheets(1).Cells(iCellCounter, 17).Value = "DueDate"
            oBook.Sheets(1).Cells(iCellCounter, 18).Value = "Description"
            oBook.Sheets(1).Cells(iCellCounter, 19).Value = "Reference"
            oBook.Sheets(1).Cells(iCellCounter, 20).Value = "SalesPersonEmployeeNo"
            oBook.Sheets(1).Cells(iCellCounter, 21).Value = "SalesPersonName"
            oBook.Sheets(1).Cells(iCellCounter, 22).Value = "Accrual"

            oBook.Sheets(1).Cells(iCellCounter, 23).Value = "CustomerNo"
            oBook.Sheets(1).Cells(iCellCounter, 24).Value = "SupplierNo"
            oBook.Sheets(1).Cells(iCellCounter, 25).Value = "EmployeeNo"
            oBook.Sheets(1).Cells(iCellCounter, 26).Value = "ContactName"
            oBook.Sheets(1).Cells(iCellCounter, 27).Value = "ContactGroup"
            oBook.Sheets(1).Cells(iCellCounter, 28).Value = "CustomerSince"
            oBook.Sheets(1).Cells(iCellCounter, 29).Value = "SupplierSince"
            oBook.Sheets(1).Cells(iCellCounter, 30).Value = "EmployeeSince"

            oBook.Sheets(1).Cells(iCellCounter, 31).Value = "IsVatFree"
            oBook.Sheets(1).Cells(iCellCounter, 32).Value = "Phone"
            oBook.Sheets(1).Cells(iCellCounter, 33).Value = "Email"
            oBook.Sheets(1).Cells(iCellCounter, 34).Value = "Web"
            oBook.Sheets(1).Cells(iCellCounter, 35).Value = "OrganizationNo"

            oBook.Sheets(1).Cells(iCellCounter, 36).Value = "MailAddress1"
            oBook.Sheets(1).Cells(iCellCounter, 37).Value = "MailAddress2"
            oBook.Sheets(1).Cells(iCellCounter, 38).Value = "MailPostcode"
            oBook.Sheets(1).Cells(iCellCounter, 39).Value = "MailCity"
            oBook.Sheets(1).Cells(iCellCounter, 40).Value = "MailCountry"

            oBook.Sheets(1).Cells(iCellCounter, 41).Value = "DeliveryAddress1"
            oBook.Sheets(1).Cells(iCellCounter, 42).Value = "DeliveryAddress2"
            oBook.Sheets(1).Cells(iCellCounter, 43).Value = "DeliveryPostcode"
            oBook.Sheets(1).Cells(iCellCounter, 44).Value = "DeliveryCity"
            oBook.Sheets(1).Cells(iCellCounter, 45).Value = "DeliveryCountry"

            oBook.Sheets(1).Cells(iCellCounter, 46).Value = "BankAccount"
            oBook.Sheets(1).Cells(iCellCounter, 47).Value = "IBAN"
            oBook.Sheets(1).Cells(iCellCounter, 48).Value = "SWIFT"

            oBook.Sheets(1).Cells(iCellCounter, 49).Value = "ContactPersonFirstName"
            oBook.Sheets(1).Cells(iCellCounter, 50).Value = "ContactPersonLastName"
            oBook.Sheets(1).Cells(iCellCounter, 51).Value = "ContactPersonPhone"
            oBook.Sheets(1).Cells(iCellCounter, 52).Value = "ContactPersonEmail"

            oBook.Sheets(1).Cells(iCellCounter, 53).Value = "ProductCode"
            oBook.Sheets(1).Cells(iCellCounter, 54).Value = "ProductName"
            oBook.Sheets(1).Cells(iCellCounter, 55).Value = "ProductGroup"
            oBook.Sheets(1).Cells(iCellCounter, 56).Value = "ProductDescription"
            oBook.Sheets(1).Cells(iCellCounter, 57).Value = "ProductType"

            oBook.Sheets(1).Cells(iCellCounter, 58).Value = "ProductUnit"
            oBook.Sheets(1).Cells(iCellCounter, 59).Value = "ProductSalesPrice"
            oBook.Sheets(1).Cells(iCellCounter, 60).Value = "ProductCostPrice"

            oBook.Sheets(1).Cells(iCellCounter, 61).Value = "ProductSalesAccount"
            oBook.Sheets(1).Cells(iCellCounter, 62).Value = "ProductSalesAccountName"

            oBook.Sheets(1).Cells(iCellCounter, 63).Value = "ProductAltSalesAccount"
            oBook.Sheets(1).Cells(iCellCounter, 64).Value = "ProductAltSalesAccountName"

            oBook.Sheets(1).Cells(iCellCounter, 65).Value = "ProductGTIN"

            oBook.Sheets(1).Cells(iCellCounter, 66).Value = "ProjectCode"
            oBook.Sheets(1).Cells(iCellCounter, 67).Value = "SubprojectCode"
            oBook.Sheets(1).Cells(iCellCounter, 68).Value = "ProjectName"
            oBook.Sheets(1).Cells(iCellCounter, 69).Value = "ProjectManagerCode"
            oBook.Sheets(1).Cells(iCellCounter, 70).Value = "ProjectManagerName"
            oBook.Sheets(1).Cells(iCellCounter, 71).Value = "ProjectBillable"
            oBook.Sheets(1).Cells(iCellCounter, 72).Value = "ProjectStartDate"

            oBook.Sheets(1).Cells(iCellCounter, 73).Value = "ProjectEndDate"
            oBook.Sheets(1).Cells(iCellCounter, 74).Value = "ProjectStatus"

            oBook.Sheets(1).Cells(iCellCounter, 75).Value = "DepartmentCode"
            oBook.Sheets(1).Cells(iCellCounter, 76).Value = "DepartmentName"

            oBook.Sheets(1).Cells(iCellCounter, 77).Value = "DepartmentManagerCode"
            oBook.Sheets(1).Cells(iCellCounter, 78).Value = "DepartmentManagerName"

            oBook.Sheets(1).Cells(iCellCounter, 79).Value = "InvoiceDelivery"
            oBook.Sheets(1).Cells(iCellCounter, 80).Value = "CustomerDiscount"
            oBook.Sheets(1).Cells(iCellCounter, 81).Value = "CustomMatchingReference"

            'Fill in values

            '----Starting to dump the details from here----
            ' -----------------------------------------------
            iCellCounter = 3
            ' Rows are written strictly in collection order (files, then batches, then payments,
            ' then invoices), with no sorting or grouping.
            For Each oBabel In oBabelFiles

                For Each oBatch In oBabel.Batches
                    ' Each batch starts out owing a batch-level row.
                    bExportoBatch = False

                    For Each oPayment In oBatch.Payments

                        ' The GL lookup runs only when the payer account differs from the last one
                        ' seen; sOldI_Account starts as Nothing, which compares equal to an empty
                        ' string, so a first payment with an empty account skips the lookup.
                        If oPayment.I_Account <> sOldI_Account Then

                            ' When the profile is not in use, the search is skipped and the GL
                            ' accounts and found flag from an earlier payment stay in effect.
                            If oPayment.VB_ProfileInUse Then

                                sI_Account = oPayment.I_Account

                                bAccountFound = False
                                ' A new lookup forces another batch-level row, so a batch that
                                ' switches account part way through gets a second batch row
                                ' carrying the new GL account.
                                bExportoBatch = False
                                ' Searches every FileSetup, Client and Account of the profile and
                                ' stops at the first account whose number matches; the three Exit
                                ' For checks carry the match out through each nesting level.
                                For Each oFileSetup In oBabel.VB_Profile.FileSetups
                                    For Each oClient In oFileSetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If sI_Account = oaccount.Account Then
                                                sGLAccount = Trim$(oaccount.GLAccount)
                                                sGLResultsAccount = Trim$(oaccount.GLResultsAccount)
                                                sOldI_Account = oPayment.I_Account
                                                bAccountFound = True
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
                                Next oFileSetup
                            End If
                        End If
                        ' Raises error 12003, with the LRS text for that number, when no profile
                        ' account matched; the Catch below wraps it into a PaymentException naming
                        ' the current payment.
                        If bAccountFound = False Then
                            Err.Raise(12003, "WriteMaconomy", LRS(12003))
                        End If
                        ' Recorded even when the lookup was skipped, so the next payment compares
                        ' against this one.
                        sOldI_Account = oPayment.I_Account

                        ' Batch-level row: the batch total in hundredths becomes a decimal amount,
                        ' so a MON_InvoiceAmount of 12345 writes 123.45 to both Amount and
                        ' CurrencyAmount, posted to the looked-up GL account.
                        If bExportoBatch = False Then

                            ' Voucher number and date always come from the first payment of the
                            ' batch, even when this row was triggered by a later payment with a
                            ' new account.
                            oBook.Sheets(1).Cells(iCellCounter, 1).Value = oBatch.Payments.Item(1).VoucherNo
                            sCellDateValue = oBatch.Payments.Item(1).DATE_Payment
                            ' DATE_Payment is taken as an eight-character YYYYMMDD string and
                            ' rearranged to DDMMYYYY: the last two characters, then characters 5
                            ' and 6, then the first four.
                            oBook.Sheets(1).Cells(iCellCounter, 4).Value = Right(sCellDateValue, 2) & Mid(sCellDateValue, 5, 2) & Left(sCellDateValue, 4)
                            ' Every row, batch or invoice, gets this same VoucherType value,
                            ' written as text.
                            oBook.Sheets(1).Cells(iCellCounter, 6).Value = "6"
                            oBook.Sheets(1).Cells(iCellCounter, 7).Value = sGLAccount
                            oBook.Sheets(1).Cells(iCellCounter, 10).Value = oBatch.MON_InvoiceAmount / 100

                            ' Currency comes from the payment's MON_InvoiceCurrency here, while
                            ' invoice rows use MON_TransferCurrency.
                            oBook.Sheets(1).Cells(iCellCounter, 11).Value = oPayment.MON_InvoiceCurrency
                            oBook.Sheets(1).Cells(iCellCounter, 12).Value = oBatch.MON_InvoiceAmount / 100

                            oBook.Sheets(1).Cells(iCellCounter, 18).Value = oBatch.REF_Bank
                            ' The payment's MATCH_Dim1 goes to the DepartmentCode column on both
                            ' batch and invoice rows.
                            oBook.Sheets(1).Cells(iCellCounter, 75).Value = oPayment.MATCH_Dim1  ' parameter - later for all countries?

                            bExportoBatch = True

                            iCellCounter = iCellCounter + 1

                        End If

                        ' Only invoices with MATCH_Final set produce rows; the others are skipped,
                        ' but the payment is still marked exported.
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then

                                oBook.Sheets(1).Cells(iCellCounter, 1).Value = oBatch.Payments.Item(1).VoucherNo
                                sCellDateValue = oBatch.Payments.Item(1).DATE_Payment
                                oBook.Sheets(1).Cells(iCellCounter, 4).Value = Right(sCellDateValue, 2) & Mid(sCellDateValue, 5, 2) & Left(sCellDateValue, 4)
                                oBook.Sheets(1).Cells(iCellCounter, 6).Value = "6"
                                ' Invoices matched on GL post against the GL account in MATCH_ID;
                                ' for any other match type the Account cell is left empty and the
                                ' VAT cell is written blank.
                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                    oBook.Sheets(1).Cells(iCellCounter, 7).Value = oInvoice.MATCH_ID
                                Else
                                    oBook.Sheets(1).Cells(iCellCounter, 9).Value = ""
                                End If

                                ' Invoice amounts carry the opposite sign to the batch row: a
                                ' MON_InvoiceAmount of 12345 becomes -123.45, rounded to two
                                ' decimals.
                                oBook.Sheets(1).Cells(iCellCounter, 10).Value = System.Math.Round(oInvoice.MON_InvoiceAmount / -100, 2)

                                oBook.Sheets(1).Cells(iCellCounter, 11).Value = oPayment.MON_TransferCurrency
                                ' The transferred amount is negated and divided the same way but
                                ' not rounded, so 5000 becomes -50.
                                oBook.Sheets(1).Cells(iCellCounter, 12).Value = oInvoice.MON_TransferredAmount / -100

                                oBook.Sheets(1).Cells(iCellCounter, 15).Value = oInvoice.InvoiceNo
                                sFreetextualReference = ""
                                ' Free texts are joined in order with no separator between them.
                                For Each oFreeText In oInvoice.Freetexts
                                    sFreetextualReference = sFreetextualReference & oFreeText.Text
                                Next oFreeText
                                oBook.Sheets(1).Cells(iCellCounter, 18).Value = sFreetextualReference
                                ' For open-invoice matches, the CustomerNo column takes the
                                ' MATCH_ID; otherwise it takes the invoice's own CustomerNo.
                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                    oBook.Sheets(1).Cells(iCellCounter, 23).Value = oInvoice.MATCH_ID
                                Else
                                    oBook.Sheets(1).Cells(iCellCounter, 23).Value = oInvoice.CustomerNo
                                End If

                                oBook.Sheets(1).Cells(iCellCounter, 75).Value = oPayment.MATCH_Dim1 ' parameter - later for all countries?

                                ' CustomMatchingReference is filled only for invoices that are
                                ' both flagged as matched and matched on invoice; And evaluates
                                ' both sides.
                                If oInvoice.MATCH_Matched And oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                    oBook.Sheets(1).Cells(iCellCounter, 81).Value = oInvoice.MATCH_ID
                                End If

                                iCellCounter = iCellCounter + 1
                            End If
                        Next oInvoice
                        ' The payment is marked as soon as its rows are placed in the sheet,
                        ' before the workbook is saved at the end.
                        oPayment.Exported = True
                    Next oPayment

                Next oBatch

            Next oBabel

            ' This is the only write to sFilenameOut, so it happens only when every row was
            ' produced without error.
            oBook.SaveAs(sFilenameOut)

        Catch Ex As Exception
            ' oPayment is the payment being processed when the failure occurred, or Nothing if it
            ' happened before the first payment; the original exception is kept as the inner
            ' exception.
            Throw New Payment.PaymentException("Function: " & "Write_PowerOfficeGo" & vbCrLf & Ex.Message, Ex, oPayment, "", sFilenameOut)
        Finally
            ' The nested Try makes Quit run even if closing the workbook throws.
            Try
                If Not oBook Is Nothing Then
                    ' The workbook is saved to sFilenameOut only at the end of Try, so a partly
                    ' filled sheet is not saved when an error is thrown part way through.
                    oBook.Close(False)
                    oBook = Nothing
                End If
            Finally
                If Not oExcel Is Nothing Then
                    oExcel.Quit()
                    oExcel = Nothing
                End If
            End Try
        End Try

        ' Reached only when no exception escaped, since the Catch always rethrows.
        Write_PowerOfficeGo = True

    End Function

End Module
