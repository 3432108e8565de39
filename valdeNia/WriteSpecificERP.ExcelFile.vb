' Exports the payments in a BabelFiles collection to a new Excel workbook through Office interop,
' using one sheet layout chosen by the Special value of the first file. Each layout writes a
' header row and then walks files, batches, payments and invoices in nesting order. A single row
' counter moves down the sheet as it goes, and each visited payment is marked Exported. Several
' layouts put a batch summary row before a batch's detail rows, guarded by a flag that is reset
' for each batch. The workbook is saved inside the layout branch, because the Finally block closes
' it without saving and quits Excel on success and failure alike.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System


Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True once the chosen layout has been written and saved, and never returns False,
    ''' because any failure is rethrown as a PaymentException. If Special matches no layout, nothing
    ''' is written or saved and the result is still True. Only oBabelFiles and sFilenameOut affect
    ''' the output.
    ''' </summary>
    Public Function Write_ExcelFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext

        Dim bExported As Boolean
        Dim sString As String

        ' The Excel instance and workbook are owned by this function. They are created at the
        ' start of the Try block and always closed and released in Finally, so no Excel process is
        ' left running.
        Dim oApp As Microsoft.Office.Interop.Excel.Application
        Dim oWb As Microsoft.Office.Interop.Excel.Workbook
        ' This is the next sheet row to write. Row 1 holds the headers in every layout, so data
        ' starts at row 2, either set directly or reached by incrementing before the first write.
        Dim lExcelRow As Long = 0

        Try

            bExported = False

            '-------------------------------------------
            ' Dim all variables from the functioncall
            '-------------------------------------------
            ' sFilename - Complete filename for the exportfile
            ' oPayments - collection of payment objects
            ' iFormat_ID - FormatID to use when creating the export

            oApp = New Microsoft.Office.Interop.Excel.Application
            oApp.Visible = False
            ' Workbooks.Add creates an empty workbook, and its first sheet is the only one
            ' written. Sheets(1) returns Object, so the Cells and Columns calls are late-bound,
            ' which relies on Option Strict Off.
            oWb = oApp.Workbooks.Add

            ' Only the first file's Special picks the layout, and the loops below then write every
            ' file in that same layout. With Option Compare Text, the match is not case-sensitive,
            ' so "sebocr" selects the SEBOCR branch.
            Select Case oBabelFiles.Item(1).Special
                Case "ELTATEC"

                    oWb.Sheets(1).Cells(1, 1).Value = "Kundnr."
                    oWb.Sheets(1).Cells(1, 2).Value = "Fakturanr."
                    oWb.Sheets(1).Cells(1, 3).Value = "Beløp"

                    ' Formats are set on whole columns before any values are written, so each data
                    ' row inherits them. Column C shows two decimals with thousands grouping.
                    oWb.Sheets(1).Columns("C:C").NumberFormat = "#,##0.00"

                    oWb.Sheets(1).Cells(1, 4).Value = "Betalers navn"
                    oWb.Sheets(1).Columns("D:D").ColumnWidth = 35

                    oWb.Sheets(1).Cells(1, 5).Value = "KID"
                    ' The text format "@" keeps KID values such as leading-zero references as
                    ' typed, instead of letting Excel turn them into numbers.
                    oWb.Sheets(1).Columns("E:E").NumberFormat = "@"
                    oWb.Sheets(1).Columns("E:E").ColumnWidth = 25

                    lExcelRow = 2
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            ' The flag is reset for each batch, so the summary row appears once
                            ' per batch, just before its first payment. A batch with no payments
                            ' gets no summary row.
                            bExported = False
                            For Each oPayment In oBatch.Payments
                                If Not bExported Then
                                    ' Amounts are divided by 100 before writing, so a stored 12345
                                    ' appears as 123.45. The summary row uses the batch total,
                                    ' while the rows below use each invoice's own amount.
                                    oWb.Sheets(1).Cells(lExcelRow, 3).Value = oBatch.MON_InvoiceAmount / 100
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Value = "Sum kontoutdrag"
                                    oWb.Sheets(1).Cells(lExcelRow, 5).Value = "REF: " & oBatch.REF_Bank
                                    bExported = True
                                    lExcelRow = lExcelRow + 1
                                End If

                                ' Each invoice gets its own row, repeating the payer name of its
                                ' payment. A payment without invoices adds no row but is still
                                ' marked Exported.
                                For Each oInvoice In oPayment.Invoices
                                    oWb.Sheets(1).Cells(lExcelRow, 1).Value = oInvoice.CustomerNo
                                    oWb.Sheets(1).Cells(lExcelRow, 2).Value = oInvoice.InvoiceNo
                                    oWb.Sheets(1).Cells(lExcelRow, 3).Value = oInvoice.MON_InvoiceAmount / 100
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Value = oPayment.E_Name
                                    oWb.Sheets(1).Cells(lExcelRow, 5).Value = oInvoice.Unique_Id
                                    lExcelRow = lExcelRow + 1
                                Next 'oInvoice
                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch
                    Next oBabelFile
                    ' Close in Finally passes False for saving changes, so this SaveAs is the only
                    ' point where the sheet reaches disk.
                    oWb.SaveAs(sFilenameOut)

                Case "ALRETIX_EXCEL"

                    oWb.Sheets(1).Cells(1, 1).Value = "Posttype"
                    oWb.Sheets(1).Cells(1, 2).Value = "Kundnr."
                    oWb.Sheets(1).Cells(1, 3).Value = "Fakturanr."
                    oWb.Sheets(1).Cells(1, 4).Value = "Beløp"
                    oWb.Sheets(1).Cells(1, 5).Value = "Betalers navn"
                    oWb.Sheets(1).Columns("E:E").ColumnWidth = 35
                    oWb.Sheets(1).Cells(1, 6).Value = "KID"
                    oWb.Sheets(1).Columns("F:F").NumberFormat = "@"
                    oWb.Sheets(1).Columns("F:F").ColumnWidth = 25

                    lExcelRow = 2
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            ' This layout tags each row in column A as a statement sum, a payment
                            ' or an invoice, so the three levels can be told apart on one sheet.
                            bExported = False
                            For Each oPayment In oBatch.Payments

                                If Not bExported Then
                                    oWb.Sheets(1).Cells(lExcelRow, 1).Value = "Kto.utdrag"
                                    ' Credit amounts are written positive and all others negative.
                                    ' For example, a debit batch total of 5000 becomes -50. The
                                    ' summary row's sign follows the Credit flag of the batch's
                                    ' first payment.
                                    If oPayment.Credit Then
                                        oWb.Sheets(1).Cells(lExcelRow, 4).Value = oBatch.MON_InvoiceAmount / 100
                                    Else
                                        oWb.Sheets(1).Cells(lExcelRow, 4).Value = oBatch.MON_InvoiceAmount / 100 * -1
                                    End If
                                    oWb.Sheets(1).Cells(lExcelRow, 5).Value = "Sum kontoutdrag"
                                    oWb.Sheets(1).Cells(lExcelRow, 6).Value = "REF: " & oBatch.REF_Bank
                                    bExported = True
                                    lExcelRow = lExcelRow + 1
                                End If

                                ' Unlike the ELTATEC layout, each payment gets its own row with
                                ' its total before its invoice rows, so the invoice rows of a
                                ' payment sit directly beneath it.
                                oWb.Sheets(1).Cells(lExcelRow, 1).Value = "Betaling"
                                If oPayment.Credit Then
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Value = oPayment.MON_InvoiceAmount / 100
                                Else
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Value = oPayment.MON_InvoiceAmount / 100 * -1
                                End If
                                oWb.Sheets(1).Cells(lExcelRow, 5).Value = oPayment.E_Name
                                lExcelRow = lExcelRow + 1

                                For Each oInvoice In oPayment.Invoices
                                    oWb.Sheets(1).Cells(lExcelRow, 1).Value = "Faktura"
                                    oWb.Sheets(1).Cells(lExcelRow, 2).Value = oInvoice.CustomerNo
                                    oWb.Sheets(1).Cells(lExcelRow, 3).Value = oInvoice.InvoiceNo
                                    ' Invoice rows follow their payment's Credit flag, so a
                                    ' payment and its invoices always share the same sign.
                                    If oPayment.Credit Then
                                        oWb.Sheets(1).Cells(lExcelRow, 4).Value = oInvoice.MON_InvoiceAmount / 100
                                    Else
                                        oWb.Sheets(1).Cells(lExcelRow, 4).Value = oInvoice.MON_InvoiceAmount / 100 * -1
                                    End If
                                    oWb.Sheets(1).Cells(lExcelRow, 5).Value = oPayment.E_Name
                                    oWb.Sheets(1).Cells(lExcelRow, 6).Value = oInvoice.Unique_Id
                                    lExcelRow = lExcelRow + 1
                                Next 'oInvoice
                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch
                    Next oBabelFile
                    ' Like the other layouts, this one saves the
                    ' workbook. It must stay after the loops because Close in Finally discards
                    ' anything written later.
                    oWb.SaveAs(sFilenameOut)
                    lExcelRow = lExcelRow

                Case "VALVORO_ANTIHVITVASK"

                    oWb.Sheets(1).Cells(1, 1).Value = "Bokf.dato."
                    ' The sheet is unprotected before formats are changed, so the number format
                    ' below can be applied.
                    oWb.Sheets(1).Unprotect()
                    ' The number format is built from the running Excel application's own
                    ' separators. With "," for thousands and "." for decimals, it becomes
                    ' "#,##0.00". The format covers rows 2 to 9999 of column B only.
                    oWb.Sheets(1).Range("B2:B9999").NumberFormat = "#" & oWb.Application.ThousandsSeparator & "##0" & oWb.Application.DecimalSeparator & "00"
                    oWb.Sheets(1).Cells(1, 2).Value = "Beløp"
                    oWb.Sheets(1).Columns("B:B").ColumnWidth = 15

                    oWb.Sheets(1).Cells(1, 3).Value = "Valuta"
                    oWb.Sheets(1).Columns("C:C").ColumnWidth = 6
                    oWb.Sheets(1).Columns("C:C").NumberFormat = "@"
                    oWb.Sheets(1).Cells(1, 4).Value = "Navn"
                    oWb.Sheets(1).Columns("D:D").ColumnWidth = 35
                    oWb.Sheets(1).Columns("D:D").NumberFormat = "@"
                    oWb.Sheets(1).Cells(1, 5).Value = "Kontonummer"
                    oWb.Sheets(1).Columns("E:E").ColumnWidth = 25
                    oWb.Sheets(1).Columns("E:E").NumberFormat = "@"
                    oWb.Sheets(1).Cells(1, 6).Value = "Arkivref"
                    oWb.Sheets(1).Columns("F:F").NumberFormat = "@"
                    oWb.Sheets(1).Cells(1, 7).Value = "KID/Fakturanr./Melding"
                    oWb.Sheets(1).Columns("G:G").ColumnWidth = 50
                    oWb.Sheets(1).Columns("G:G").NumberFormat = "@"

                    lExcelRow = 2
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            bExported = False
                            For Each oPayment In oBatch.Payments

                                If Not bExported Then
                                    ' Incrementing before the summary write leaves a blank row
                                    ' above each batch summary. The first summary therefore lands
                                    ' in row 3 with row 2 empty, and every later batch is also
                                    ' preceded by an empty row.
                                    lExcelRow = lExcelRow + 1
                                    oWb.Sheets(1).Cells(lExcelRow, 2).Value = oBatch.MON_InvoiceAmount / 100
                                    oWb.Sheets(1).Cells(lExcelRow, 2).Font.Bold = True
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Value = "Sum kontoutdrag"
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Font.Bold = True
                                    ' Column F of the summary row is set bold but gets no value,
                                    ' so any text later typed there shows in bold.
                                    oWb.Sheets(1).Cells(lExcelRow, 6).Font.Bold = True
                                    ' For the summary row, the last column holds the text that
                                    ' GetEnumFileType returns for the file's ImportFormat, rather
                                    ' than a reference.
                                    oWb.Sheets(1).Cells(lExcelRow, 7).Value = GetEnumFileType(oBabelFile.ImportFormat)
                                    oWb.Sheets(1).Cells(lExcelRow, 7).Font.Bold = True
                                    bExported = True
                                    lExcelRow = lExcelRow + 1
                                End If

                                For Each oInvoice In oPayment.Invoices
                                    ' Each invoice row repeats its payment's date, currency, name
                                    ' and account, so every row can be read without the payment
                                    ' context.
                                    oWb.Sheets(1).Cells(lExcelRow, 1).Value = StringToDate(oPayment.DATE_Payment)
                                    oWb.Sheets(1).Cells(lExcelRow, 2).Value = oInvoice.MON_InvoiceAmount / 100
                                    oWb.Sheets(1).Cells(lExcelRow, 3).Value = oPayment.MON_InvoiceCurrency
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Value = oPayment.E_Name
                                    oWb.Sheets(1).Cells(lExcelRow, 5).Value = oPayment.E_Account
                                    ' The archive reference falls back to REF_Bank2 when REF_Bank1
                                    ' is empty.
                                    If Not EmptyString(oPayment.REF_Bank1) Then
                                        oWb.Sheets(1).Cells(lExcelRow, 6).Value = oPayment.REF_Bank1
                                    Else
                                        oWb.Sheets(1).Cells(lExcelRow, 6).Value = oPayment.REF_Bank2
                                    End If
                                    ' The last column uses the first non-empty value of Unique_Id,
                                    ' then InvoiceNo, then the invoice's free texts.
                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                        oWb.Sheets(1).Cells(lExcelRow, 7).Value = Trim(oInvoice.Unique_Id)
                                    ElseIf Not EmptyString(oInvoice.InvoiceNo) Then
                                        oWb.Sheets(1).Cells(lExcelRow, 7).Value = Trim(oInvoice.InvoiceNo)
                                    Else
                                        ' The free texts are each trimmed and prefixed with a
                                        ' space, so texts "A" and "B" give " A B" with a leading
                                        ' space. An invoice with no free texts gives an empty
                                        ' cell.
                                        sString = ""
                                        For Each oFreetext In oInvoice.Freetexts
                                            sString = sString & " " & Trim(oFreetext.Text)
                                        Next
                                        oWb.Sheets(1).Cells(lExcelRow, 7).Value = sString
                                    End If
                                    lExcelRow = lExcelRow + 1
                                Next 'oInvoice
                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch
                    Next oBabelFile
                    oWb.SaveAs(sFilenameOut)

                Case "ELRORIA_RETURN"
                    oWb.Sheets(1).Cells(1, 1).Value = "Teller"
                    oWb.Sheets(1).Columns("A:A").ColumnWidth = 5
                    oWb.Sheets(1).Cells(1, 2).Value = "Egenref.1"
                    oWb.Sheets(1).Columns("B:B").ColumnWidth = 20
                    oWb.Sheets(1).Cells(1, 3).Value = "Egenref.2"
                    oWb.Sheets(1).Columns("C:C").ColumnWidth = 20
                    oWb.Sheets(1).Cells(1, 4).Value = "Leverandørnavn"
                    oWb.Sheets(1).Columns("D:D").ColumnWidth = 50
                    oWb.Sheets(1).Cells(1, 5).Value = "Belastet beløp"
                    oWb.Sheets(1).Columns("E:E").ColumnWidth = 15
                    oWb.Sheets(1).Cells(1, 6).Value = "Valuta"
                    oWb.Sheets(1).Columns("F:F").ColumnWidth = 6
                    oWb.Sheets(1).Cells(1, 7).Value = "Belastet dato"
                    oWb.Sheets(1).Columns("G:G").ColumnWidth = 12
                    oWb.Sheets(1).Cells(1, 8).Value = "Bankreferanse"
                    oWb.Sheets(1).Cells(1, 9).Value = "Status"
                    oWb.Sheets(1).Cells(1, 10).Value = "Feilkode"
                    oWb.Sheets(1).Cells(1, 11).Value = "Feilmelding"
                    oWb.Sheets(1).Columns("K:K").ColumnWidth = 50

                    ' This layout has no summary rows and writes only invoices that carry a status
                    ' other than "00" or "01", leaving the rest out of the sheet.
                    lExcelRow = 2
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                For Each oInvoice In oPayment.Invoices
                                    ' String comparison follows Option Compare Text. An invoice
                                    ' with status "02" or any other code gets a row.
                                    If oInvoice.StatusCode <> "00" And oInvoice.StatusCode <> "01" Then
                                        ' The counter is derived from the row, not kept
                                        ' separately, so only written rows are numbered. For
                                        ' example, the third written invoice sits in row 4 and
                                        ' shows "3".
                                        oWb.Sheets(1).Cells(lExcelRow, 1).Value = (lExcelRow - 1).ToString
                                        ' REF_Own must hold at least one character, because
                                        ' Substring(0, 1) throws on an empty string and the Catch
                                        ' block then wraps that exception. With Option Compare
                                        ' Text, a leading "p" also selects the "APPPV-" prefix.
                                        If oPayment.REF_Own.Substring(0, 1) = "P" Then
                                            oWb.Sheets(1).Cells(lExcelRow, 2).Value = "APPPV-" & xDelim(oPayment.REF_Own, ";", 1, "", "", "")
                                        Else
                                            oWb.Sheets(1).Cells(lExcelRow, 2).Value = "APPV-" & xDelim(oPayment.REF_Own, ";", 1, "", "", "")
                                        End If

                                        ' Columns B and C take the results of xDelim on REF_Own
                                        ' with ";" and positions 1 and 2.
                                        oWb.Sheets(1).Cells(lExcelRow, 3).Value = xDelim(oPayment.REF_Own, ";", 2, "", "", "")
                                        oWb.Sheets(1).Cells(lExcelRow, 4).Value = oPayment.E_Name
                                        oWb.Sheets(1).Cells(lExcelRow, 5).Value = oInvoice.MON_InvoiceAmount / 100
                                        oWb.Sheets(1).Cells(lExcelRow, 6).Value = oPayment.MON_InvoiceCurrency
                                        oWb.Sheets(1).Cells(lExcelRow, 7).Value = oPayment.DATE_Payment
                                        oWb.Sheets(1).Cells(lExcelRow, 8).Value = oPayment.REF_Bank1

                                        ' Status "02" is reported as Paid with empty code and
                                        ' message cells. Any other non-skipped code is Rejected
                                        ' and shows the code itself and its text from
                                        ' TelepayStatusTxts.
                                        If oInvoice.StatusCode = "02" Then
                                            oWb.Sheets(1).Cells(lExcelRow, 9).Value = "Paid"
                                        Else
                                            oWb.Sheets(1).Cells(lExcelRow, 9).Value = "Rejected"
                                        End If
                                        If oInvoice.StatusCode <> "02" Then
                                            oWb.Sheets(1).Cells(lExcelRow, 10).Value = oInvoice.StatusCode
                                        Else
                                            oWb.Sheets(1).Cells(lExcelRow, 10).Value = ""
                                        End If
                                        If oInvoice.StatusCode <> "02" Then
                                            oWb.Sheets(1).Cells(lExcelRow, 11).Value = TelepayStatusTxts(oInvoice.StatusCode)
                                        Else
                                            oWb.Sheets(1).Cells(lExcelRow, 11).Value = ""
                                        End If
                                        lExcelRow = lExcelRow + 1
                                    End If
                                Next 'oInvoice
                                ' Payments are marked Exported even when all their invoices were
                                ' skipped by the status filter and no row was written.
                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch
                    Next oBabelFile
                    oWb.SaveAs(sFilenameOut)

                Case "SEBOCR"
                    ' The counter starts at 1 here and is incremented before each write, so the
                    ' first batch row lands in row 2.
                    lExcelRow = 1

                    oWb.Sheets(1).Cells(1, 1).Value = "Nr."
                    oWb.Sheets(1).Cells(1, 2).Value = "Ant"
                    oWb.Sheets(1).Cells(1, 3).Value = "Tk. Kd"
                    oWb.Sheets(1).Cells(1, 4).Value = "Re. Kd"
                    oWb.Sheets(1).Cells(1, 5).Value = "Dist. Kd"
                    oWb.Sheets(1).Cells(1, 6).Value = "Nets-dato"
                    oWb.Sheets(1).Cells(1, 7).Value = "Id-nr"
                    oWb.Sheets(1).Cells(1, 8).Value = "Debet kto"
                    oWb.Sheets(1).Cells(1, 9).Value = "Kredit kto"
                    oWb.Sheets(1).Cells(1, 10).Value = "Beløp"
                    oWb.Sheets(1).Cells(1, 11).Value = "KID REF"

                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            bExported = True
                            lExcelRow = lExcelRow + 1
                            oWb.Sheets(1).Cells(lExcelRow, 1).Value = oBatch.Index.ToString
                            ' Payment counts up to 10 are shown exactly, such as "[10]". Any count
                            ' above 10 shows "[+10]", so 11 and 50 look the same.
                            If oBatch.Payments.Count > 10 Then
                                oWb.Sheets(1).Cells(lExcelRow, 2).Value = "[+10]"
                            Else
                                oWb.Sheets(1).Cells(lExcelRow, 2).Value = "[" & oBatch.Payments.Count.ToString & "]"
                            End If
                            ' Batch rows carry the fixed code "182" and payment rows carry "371".
                            ' Column A holds the batch Index on both row types, linking each
                            ' payment row to its batch.
                            oWb.Sheets(1).Cells(lExcelRow, 3).Value = "182"
                            oWb.Sheets(1).Cells(lExcelRow, 4).Value = "0"
                            oWb.Sheets(1).Cells(lExcelRow, 5).Value = ""
                            oWb.Sheets(1).Cells(lExcelRow, 6).Value = Format(oBatch.DATE_Production, "dd.MM.yyyy")
                            ' The batch row copies REF_Own and I_Account from the batch's first
                            ' payment, so every batch must contain at least one payment when this
                            ' layout runs.
                            oWb.Sheets(1).Cells(lExcelRow, 7).Value = oBatch.Payments.Item(1).REF_Own
                            oWb.Sheets(1).Cells(lExcelRow, 8).Value = ""
                            oWb.Sheets(1).Cells(lExcelRow, 9).Value = oBatch.Payments.Item(1).I_Account
                            ' The batch row shows the batch total divided by 100. The payment rows
                            ' below show each payment's own amount in the same way.
                            oWb.Sheets(1).Cells(lExcelRow, 10).Value = oBatch.MON_InvoiceAmount / 100
                            oWb.Sheets(1).Cells(lExcelRow, 11).Value = ""

                            For Each oPayment In oBatch.Payments
                                lExcelRow = lExcelRow + 1
                                oWb.Sheets(1).Cells(lExcelRow, 1).Value = oBatch.Index.ToString
                                oWb.Sheets(1).Cells(lExcelRow, 2).Value = ">>"
                                oWb.Sheets(1).Cells(lExcelRow, 3).Value = "371"
                                oWb.Sheets(1).Cells(lExcelRow, 4).Value = "0"
                                oWb.Sheets(1).Cells(lExcelRow, 5).Value = ""
                                oWb.Sheets(1).Cells(lExcelRow, 6).Value = oPayment.DATE_Payment
                                oWb.Sheets(1).Cells(lExcelRow, 7).Value = oPayment.REF_Bank2
                                oWb.Sheets(1).Cells(lExcelRow, 8).Value = oPayment.E_Account
                                oWb.Sheets(1).Cells(lExcelRow, 9).Value = oPayment.I_Account
                                oWb.Sheets(1).Cells(lExcelRow, 10).Value = oPayment.MON_InvoiceAmount / 100
                                ' The KID REF column takes Unique_Id from the payment's first
                                ' invoice only, so each payment needs at least one invoice. Any
                                ' further invoices of the payment do not appear on the sheet.
                                oWb.Sheets(1).Cells(lExcelRow, 11).Value = oPayment.Invoices.Item(1).Unique_Id

                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch
                    Next oBabelFile
                    oWb.SaveAs(sFilenameOut)

                Case "ELTATEC" 'Not in use, see code earlier

                    oWb.Sheets(1).Cells(1, 1).Value = "Kundnr."
                    oWb.Sheets(1).Cells(1, 2).Value = "Fakturanr."
                    oWb.Sheets(1).Cells(1, 3).Value = "Beløp"

                    oWb.Sheets(1).Columns("C:C").NumberFormat = "#,##0.00"

                    oWb.Sheets(1).Cells(1, 4).Value = "Betalers navn"
                    oWb.Sheets(1).Columns("D:D").ColumnWidth = 35

                    oWb.Sheets(1).Cells(1, 5).Value = "KID"
                    oWb.Sheets(1).Columns("E:E").NumberFormat = "@"
                    oWb.Sheets(1).Columns("E:E").ColumnWidth = 25

                    lExcelRow = 2
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            bExported = False
                            For Each oPayment In oBatch.Payments
                                If Not bExported Then
                                    oWb.Sheets(1).Cells(lExcelRow, 3).Value = oBatch.MON_InvoiceAmount / 100
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Value = "Sum kontoutdrag"
                                    oWb.Sheets(1).Cells(lExcelRow, 5).Value = "REF: " & oBatch.REF_Bank
                                    bExported = True
                                    lExcelRow = lExcelRow + 1
                                End If

                                For Each oInvoice In oPayment.Invoices
                                    oWb.Sheets(1).Cells(lExcelRow, 1).Value = oInvoice.CustomerNo
                                    oWb.Sheets(1).Cells(lExcelRow, 2).Value = oInvoice.InvoiceNo
                                    oWb.Sheets(1).Cells(lExcelRow, 3).Value = oInvoice.MON_InvoiceAmount / 100
                                    oWb.Sheets(1).Cells(lExcelRow, 4).Value = oPayment.E_Name
                                    oWb.Sheets(1).Cells(lExcelRow, 5).Value = oInvoice.Unique_Id
                                    lExcelRow = lExcelRow + 1
                                Next 'oInvoice
                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch
                    Next oBabelFile

                ' This layout writes headers only for columns C, G and L. Column S receives a date
                ' on every row with no heading. Each payment row is followed by rows for its
                ' invoices.
                Case "VALLETEC_RETURN"

                    oWb.Sheets(1).Cells(1, 3).Value = "konto"
                    oWb.Sheets(1).Cells(1, 7).Value = "beløp"
                    oWb.Sheets(1).Columns("G:G").NumberFormat = "#,##0.00"
                    oWb.Sheets(1).Cells(1, 12).Value = "tekst"
                    oWb.Sheets(1).Columns("L:L").NumberFormat = "@"

                    lExcelRow = 2
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            bExported = False
                            For Each oPayment In oBatch.Payments

                                ' The payment row is booked to "2485" with the amount negated, and
                                ' each invoice row below is booked to "24112" with a positive
                                ' amount. For a payment of 12345, the payment row is negative and
                                ' the invoice rows add up to the matching positive total.
                                oWb.Sheets(1).Cells(lExcelRow, 3).Value = "2485"
                                ' Str always uses "." as the decimal point and puts a leading
                                ' space before non-negative numbers, which Trim$ removes. So 12345
                                ' negated and divided gives the text "-123.45" whatever the
                                ' regional settings.
                                oWb.Sheets(1).Cells(lExcelRow, 7).Value = Trim$(Str(oPayment.MON_InvoiceAmount * -1 / 100))
                                oWb.Sheets(1).Cells(lExcelRow, 12).Value = Trim$(oPayment.REF_Bank1)
                                ' DATE_Payment is split by position: its first four characters,
                                ' the two from position 5 and the last two are joined with
                                ' hyphens. This assumes an eight-character value with the year
                                ' first.
                                oWb.Sheets(1).Cells(lExcelRow, 19).Value = Left$(oPayment.DATE_Payment, 4) & "-" & Mid$(oPayment.DATE_Payment, 5, 2) & "-" & Right$(oPayment.DATE_Payment, 2)
                                lExcelRow = lExcelRow + 1

                                For Each oInvoice In oPayment.Invoices
                                    oWb.Sheets(1).Cells(lExcelRow, 3).Value = "24112"
                                    oWb.Sheets(1).Cells(lExcelRow, 7).Value = Trim$(Str(oInvoice.MON_InvoiceAmount / 100))
                                    ' The invoice row's text column holds the invoice's own
                                    ' REF_Own, while the payment row above holds the payment's
                                    ' REF_Bank1.
                                    oWb.Sheets(1).Cells(lExcelRow, 12).Value = Trim$(oInvoice.REF_Own)
                                    oWb.Sheets(1).Cells(lExcelRow, 19).Value = Left$(oPayment.DATE_Payment, 4) & "-" & Mid$(oPayment.DATE_Payment, 5, 2) & "-" & Right$(oPayment.DATE_Payment, 2)
                                    lExcelRow = lExcelRow + 1
                                Next 'oInvoice
                                oPayment.Exported = True
                            Next oPayment
                        Next oBatch
                    Next oBabelFile
                    ' The save comes after all rows are written, because Close in Finally discards
                    ' any unsaved changes.
                    oWb.SaveAs(sFilenameOut)
                    lExcelRow = lExcelRow
            End Select

            ' This is reached only if the chosen branch finished without throwing, including the
            ' case where no branch matched.
            Write_ExcelFile = True

        Catch ex As Exception

            ' The original exception is kept as the inner exception. oPayment is whatever a
            ' payment loop last assigned, which is Nothing if the failure came before any payment
            ' loop, such as while starting Excel or writing headers.
            Throw New Payment.PaymentException("Function: Write_ExcelFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oWb Is Nothing Then
                ' Passing False closes without saving. This step runs after both success and
                ' failure, so a failed export leaves no partly written file from this call.
                oWb.Close(False, sFilenameOut)
                oWb = Nothing
            End If
            If Not oApp Is Nothing Then
                ' Quit ends the Excel instance started by this function. Without it, each call
                ' would leave a hidden Excel process running.
                oApp.Quit()
                oApp = Nothing
            End If
        End Try
    End Function

End Module
