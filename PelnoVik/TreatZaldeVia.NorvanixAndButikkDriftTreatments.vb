' Prepares imported payment files before export: each public function walks every BabelFile, batch
' and payment and adjusts fields in place for one setup. One flags payments whose account fails
' the modulus-11 check and confirms the import with the user. Others reassign client numbers from
' invoice data or batch branch, reformat and re-sort card-terminal invoices, and tag USD payments
' with charges. The last cancels payments on configured accounts and adds a DIRREM copy of each.
' Functions that rethrow wrap errors in PaymentException together with the current payment and
' input filename.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Returns False only when the user answers No to the import prompt; that exits at once, so
    ''' later files are not processed and the report is not run. Otherwise it returns True.
    ''' </summary>
    Public Function Treat_NORVANIXKundeUtbetalinger(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        ' Check if Bankaccount is correct (not modulus-10, but modulus-11)
        ' If not Modulus-11, set ToSpecialReport to true

        Dim bDoubleEntries As Boolean = False
        Dim iReports As Integer = 0
        Dim obabelReport As valdeNia.BabelReport
        Dim bDoubleMessage As Boolean = False

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' A payment whose account fails modulus-11 goes to the special report and
                        ' is marked exported. Its first invoice is flagged as well, so the payment
                        ' must have at least one invoice.
                        If vb_Utils.IsModulus11(oPayment.E_Account) = False Then
                            ' New 02.04.2008
                            bDoubleEntries = True
                            ' Transfer to specialreport
                            oPayment.ToSpecialReport = True
                            oPayment.Invoices(1).ToSpecialReport = True
                            oPayment.Exported = True
                        End If

                    Next oPayment
                Next oBatch

                ' The message reference must be set before the double-import check, because the
                ' check takes it as one of its keys.
                oBabelFile.EDI_MessageNo = bb_utils.CreateMessageReference(oBabelFile, 0)
                ' New 18.08.06
                bDoubleMessage = bb_utils.CheckForDoubleImport(oBabelFile.VB_Profile.Company_ID, oBabelFile.VB_FileSetupID, _
                    oBabelFile.EDI_MessageNo, oBabelFile.BankByCode, oBabelFile.ImportFormat, oBabelFile.FilenameIn, False, False, Format(Now(), "yyyyMMdd"))
                ' When the check returns False, a Yes/No prompt appears with No as the default.
                ' The text comes from resource 16005, with %4 replaced by the production date in
                ' long format and %5 by the amount in hundredths, so 123456 shows as 1,234.56.
                If Not bDoubleMessage Then
                    If MsgBox(Replace(Replace(LRS(16005, oBabelFile.EDI_MessageNo, Format(Now(), "yyyyMMdd"), oBabelFile.FilenameIn), "%4", VB6.Support.Format(vb_Utils.StringToDate(oBabelFile.DATE_Production), "Long date")), "%5", VB6.Support.Format((oBabelFile.MON_InvoiceAmount / 100), "##,##0.00")) & vbCrLf & vbCrLf & LRS(16006, Nothing, Nothing, Nothing), vbYesNo + vbQuestion + vbDefaultButton2, LRS(16007, Nothing, Nothing, Nothing)) = vbYes Then
                        Treat_NORVANIXKundeUtbetalinger = True
                    Else
                        Treat_NORVANIXKundeUtbetalinger = False
                        Exit Function
                    End If
                Else
                    Treat_NORVANIXKundeUtbetalinger = True
                End If
            Next oBabelFile

            ' The report is run only if at least one account failed. It is the first report
            ' numbered 3 in the given file setup, and it covers all files with only the selected
            ' (special-report) items.
            If bDoubleEntries Then
                ' Changes made 06.06.07
                oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)
                For iReports = 1 To oFilesetup.Reports.Count
                    If oFilesetup.Reports.Item(iReports).ReportNo = 3 Then
                        obabelReport = New valdeNia.BabelReport
                        obabelReport.Special = oBabelFiles.Item(1).Special
                        obabelReport.BabelFiles = oBabelFiles
                        obabelReport.ReportOnSelectedItems = True
                        obabelReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.ReportAfterProcessing
                        ' Whether the report succeeds or fails, the loop exits and the function
                        ' still returns True.
                        If Not obabelReport.RunReports(oFilesetup.FileSetup_ID) Then
                            iReports = 0
                        End If
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        Exit For
                    End If
                Next iReports
            End If

            Treat_NORVANIXKundeUtbetalinger = True

        Catch ex As Exception

            ' oBabelFile is still set if the failure happened inside the file loop, so the
            ' exception carries the current payment and filename.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Payments whose client number is one of the five listed values are reassigned by the first
    ''' invoice whose MyField starts with "INFOSOFT". The second "|"-separated field picks the new
    ''' number; for example, "INFOSOFT|RE|..." gives F14032.
    ''' </summary>
    Public Function TreatSOLVETROInnbetalingerClientNo(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sKundenr As String = ""
        Dim sCase As String = ""

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        sKundenr = oPayment.VB_ClientNo
                        If sKundenr = "F14003" Or sKundenr = "F14006" Or sKundenr = "F14010" Or sKundenr = "F14015" Or sKundenr = "F14032" Then
                            For Each oInvoice In oPayment.Invoices
                                ' Only the first INFOSOFT invoice counts, because of the Exit For
                                ' below. If no invoice matches, the payment keeps its client
                                ' number.
                                If vb_Utils.xDelim(oInvoice.MyField, "|", 1, "", "", "") = "INFOSOFT" Then
                                    sCase = vb_Utils.xDelim(oInvoice.MyField, "|", 2, "", "", "")
                                    Select Case sCase
                                        Case "TW"
                                            sKundenr = "F14003"
                                        Case "UP"
                                            sKundenr = "F14006"
                                        Case "IFCO", "IFNO", "FFI", "FNI", "SFP", "SID" ' Changed 10.03.2014, added FNI, FFI
                                            sKundenr = "F14015"
                                        Case "RE"
                                            sKundenr = "F14032"
                                        ' Any code not listed falls back to F14015, the same
                                        ' number the listed IF/FF/SFP/SID codes get.
                                        Case Else
                                            sKundenr = "F14015"
                                    End Select
                                    oPayment.VB_ClientNo = sKundenr
                                    Exit For
                                End If
                            Next oInvoice
                        End If
                    Next oPayment
                Next oBatch

            Next oBabelFile
            Return True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Sets a client number from each batch's branch, rewrites card freetexts, and re-sorts each
    ''' payment's invoices by ascending amount. Errors are swallowed and give False.
    ''' </summary>
    Public Function Treat_ButikkDrift_Teller(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sID As String = ""
        Dim iCounter As Integer = 0
        Dim sTemp As String = ""

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' sID is not reset per batch. A branch not listed keeps the previous batch's
                    ' value, or "" for the first batch.
                    Select Case oBatch.I_Branch
                        Case "5096821"
                            sID = "100"
                        Case "5107693"
                            sID = "400"
                        Case "5096813"
                            sID = "600"
                        Case "5096730"
                            sID = "1200"
                    End Select
                    For Each oPayment In oBatch.Payments
                        oPayment.VB_ClientNo = sID
                        ' Appends the department and branch to the payer name, for example "Name
                        ' - Avd. 100 - 5096821".
                        oPayment.E_Name = oPayment.E_Name & "  - Avd. " & sID & " - " & oBatch.I_Branch
                        For Each oInvoice In oPayment.Invoices
                            ' Check innholdet i freetext-feltene

                            For iCounter = 1 To oInvoice.Freetexts.Count
                                ' Freetexts 1, 3, 4, 5 and 7 get qualifier 5. Text 2 is rebuilt
                                ' and text 6 is reformatted below, but only when more than six
                                ' freetexts exist.
                                If iCounter = 1 Or iCounter = 3 Or iCounter = 4 Or iCounter = 5 Or iCounter = 7 Then
                                    oInvoice.Freetexts(iCounter).Qualifier = 5
                                End If
                                If iCounter = 2 Then
                                    If oInvoice.Freetexts.Count > 6 Then
                                        ' Text 7 is stripped of "CardType:" here, at position 2,
                                        ' so the cleaned value is what later positions and the
                                        ' label choice see. Its first two letters pick the card
                                        ' label.
                                        oInvoice.Freetexts(7).Text = Replace(oInvoice.Freetexts(7).Text, "CardType:", "").Trim()
                                        Select Case Left$(oInvoice.Freetexts(7).Text, 2)
                                            Case "VI"
                                                ' Text 5 is read before position 5 is visited, and
                                                ' only its qualifier changes there, so the combined
                                                ' text uses the original value.
                                                oInvoice.Freetexts(iCounter).Text = "VISA   " & oInvoice.Freetexts(2).Text & " " & oInvoice.Freetexts(5).Text
                                            Case "MC"
                                                oInvoice.Freetexts(iCounter).Text = "MASTER " & oInvoice.Freetexts(2).Text & " " & oInvoice.Freetexts(5).Text
                                            Case "EU"
                                                oInvoice.Freetexts(iCounter).Text = "EURO   " & oInvoice.Freetexts(2).Text & " " & oInvoice.Freetexts(5).Text
                                            Case "AM"
                                                oInvoice.Freetexts(iCounter).Text = "AMEX   " & oInvoice.Freetexts(2).Text & " " & oInvoice.Freetexts(5).Text
                                            Case Else
                                                oInvoice.Freetexts(iCounter).Text = oInvoice.Freetexts(7).Text & " " & oInvoice.Freetexts(2).Text & " " & oInvoice.Freetexts(5).Text
                                        End Select
                                    End If
                                End If
                                If iCounter = 6 Then
                                    If oInvoice.Freetexts.Count > 6 Then
                                        oInvoice.Freetexts(iCounter).Text = Replace(oInvoice.Freetexts(iCounter).Text, "PurchaseDate", "Dato/tid")
                                        sTemp = oInvoice.Freetexts(iCounter).Text
                                        ' Takes the 10 characters after "Dato/tid: " and drops the
                                        ' dashes, so a yyyy-MM-dd date becomes eight digits
                                        ' yyyyMMdd for comparison with the value date.
                                        sTemp = Mid(sTemp, InStr(sTemp, "Dato/tid: ") + 10)
                                        sTemp = Replace(Left(sTemp, 10), "-", "") ' They have passed midnight...
                                        If Not oPayment.DATE_Value = sTemp Then
                                        End If
                                        ' Every capital T in the text becomes two spaces, which
                                        ' splits an ISO-style date from its time.
                                        oInvoice.Freetexts(iCounter).Text = Replace(oInvoice.Freetexts(iCounter).Text, "T", "  ")
                                    End If
                                End If

                            Next iCounter
                        Next oInvoice

                        ' 2: Sorter fakturaene på beløp
                        Dim aArray(oPayment.Invoices.Count - 1) As Object
                        Dim oTempPayment As valdeNia.Payment
                        Dim oTempInvoice As valdeNia.Invoice
                        Dim iLoop As Integer
                        Dim iPos As Integer

                        iLoop = -1
                        For Each oInvoice In oPayment.Invoices
                            iLoop = iLoop + 1
                            ' Sort key is the amount zero-padded to 15 characters plus "|" and the
                            ' invoice Index. A string sort then orders by amount, for example
                            ' "000000000000250|2" before "000000000001200|1", with equal amounts
                            ' ordered by the text of Index.
                            aArray(iLoop) = (vb_Utils.PadLeft(oInvoice.MON_InvoiceAmount.ToString, 15, "0") & "|" & oInvoice.Index.ToString)
                        Next oInvoice

                        ' With zero or one invoice there is nothing to sort. For an empty payment
                        ' the array has upper bound -1, and the re-add loop is skipped by the
                        ' count check.
                        If aArray.GetUpperBound(0) > 0 Then
                            Array.Sort(aArray)
                        End If

                        oTempPayment = New valdeNia.Payment
                        iLoop = 0
                        For Each oInvoice In oPayment.Invoices
                            ' Copies the invoices into a scratch payment, so they survive the
                            ' clearing of the original collection.
                            oTempInvoice = oTempPayment.Invoices.VB_AddWithObject(oInvoice)
                        Next oInvoice

                        ' delete all invoices
                        oPayment.Invoices = Nothing
                        oPayment.Invoices = New valdeNia.Invoices

                        ' then re-add the invoices in the sorted order

                        If oTempPayment.Invoices.Count > 0 Then
                            For iLoop = 0 To aArray.GetUpperBound(0)
                                ' Takes the original Index back out of the sort key. Item(iPos)
                                ' assumes those indexes match positions in the scratch collection,
                                ' which is true when they ran 1..n in order.
                                iPos = vb_Utils.xDelim(aArray(iLoop), "|", 2, "", "", "")
                                oTempInvoice = oTempPayment.Invoices.Item(iPos)
                                ' Indexes are renumbered 1..n in sorted order as each invoice is
                                ' re-added.
                                oTempInvoice.Index = iLoop + 1
                                oInvoice = oPayment.Invoices.VB_AddWithObject(oTempInvoice)
                            Next iLoop
                        End If
                        iLoop = 0
                    Next oPayment
                Next oBatch
            Next oBabelFile
            Treat_ButikkDrift_Teller = True

        Catch ex As Exception
            Treat_ButikkDrift_Teller = False
        End Try
    End Function
    ''' <summary>
    ''' USD payments get both charge flags set. When ExtraD1 has text, it is prefixed to the first
    ''' freetext of the first invoice, for example "X / old text". Any error returns False instead
    ''' of rethrowing.
    ''' </summary>
    Public Function TreatElroRia_Send(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Try
            ' check if payment is USD and change to sheared
            ' Add exchagerate to freetext

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.MON_InvoiceCurrency = "USD" Then
                            oPayment.MON_ChargeMeAbroad = True
                            oPayment.MON_ChargeMeDomestic = True
                        End If
                        If Not vb_Utils.EmptyString(oPayment.ExtraD1) Then
                            If oPayment.Invoices.Count > 0 Then
                                ' Assumes the first invoice has at least one freetext.
                                oPayment.Invoices(1).Freetexts(1).Text = oPayment.ExtraD1 & " / " & oPayment.Invoices(1).Freetexts(1).Text
                            End If
                        End If
                    Next oPayment
                Next oBatch

            Next oBabelFile

            TreatElroRia_Send = True

        Catch ex As Exception
            TreatElroRia_Send = False
        End Try
    End Function


    ''' <summary>
    ''' Returns True in every case that does not throw. First it collects each distinct account
    ''' number configured on any client. Then every payment to one of those accounts is cancelled as
    ''' "OCR", and a DIRREM copy of it is added.
    ''' </summary>
    Public Function Treat_Nettleie_TilOCR(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim bMatchOK As Boolean = True
        Dim x As Integer
        Dim y As Integer
        Dim aAccount() As String = Nothing
        Dim nAmountToRemove As Double = 0
        Dim oPaymentOCR As valdeNia.Payment
        Dim oPaymentFees As valdeNia.Payment
        Dim bCheckedAccount As Boolean

        Try

            For Each oBabelFile In oBabelFiles
                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                    For Each oClient In oFilesetup.Clients

                        For Each oaccount In oClient.Accounts

                            '1. Fill an array with the accounts;
                            bCheckedAccount = False
                            ' Linear search keeps aAccount free of duplicates, so an account
                            ' appearing in several clients or file setups is handled only once.
                            If Not aAccount Is Nothing Then
                                For x = 0 To aAccount.GetUpperBound(0)
                                    If aAccount(x) = oaccount.Account Then
                                        bCheckedAccount = True
                                        Exit For
                                    End If
                                Next
                            End If
                            If Not bCheckedAccount Then
                                If aAccount Is Nothing Then
                                    ReDim aAccount(0)
                                Else
                                    ReDim Preserve aAccount(aAccount.GetUpperBound(0) + 1)
                                End If
                                aAccount(aAccount.GetUpperBound(0)) = oaccount.Account

                            End If

                        Next oaccount
                    Next oClient
                Next oFilesetup
            Next oBabelFile

            ' With no configured accounts there is nothing to move, so the files are left
            ' untouched.
            If aAccount Is Nothing Then Return bMatchOK

            ' 2.Find all items with this account, and mark them as OCR
            For x = 0 To aAccount.GetUpperBound(0)

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            nAmountToRemove = 0
                            ' Payments already marked DIRREM are skipped, so the copies added
                            ' below are not cancelled and copied again on later passes.
                            If oPayment.E_Account = aAccount(x) And oPayment.MATCH_MyField <> "DIRREM" Then
                                'Changed 22.02.2011
                                'This account to be removed

                                oPayment.Cancel = True

                                ' delete this payment, but first mark it as OCR, to get it to appear in reports, etc;
                                oPayment.MATCH_MyField = "OCR"

                                ' store the amounts
                                oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                                ' nAmountToRemove is reset for each payment, so each matching
                                ' payment gets its own copy. Payments with a zero or negative
                                ' amount get none.
                                nAmountToRemove = nAmountToRemove + oPayment.MON_InvoiceAmount
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                Next oInvoice


                                ' change clientno, since the kontoinformasjon now will be linked in other ways;
                                ' Set clientno corresponding with kundenr in database
                                oClient = FindClient(oBabelFile.VB_Profile, iFileSetup_ID, oPayment.E_Account, "", 1, True)
                                ' The client is looked up again from the payment's account, and
                                ' the payment takes its client number.
                                oPayment.VB_ClientNo = oClient.ClientNo
                            End If
                            If nAmountToRemove > 0 Then
                                oPaymentOCR = oPayment
                                ' The new payment is added to the same batch and filled by copying
                                ' the cancelled one. Its index is set to one past the original's.
                                oPaymentFees = oBatch.Payments.Add("")
                                ' Copy values to the duplicate object
                                bb_utils.CopyPaymentObject(oPaymentOCR, oPaymentFees, -1)

                                ' Change payment-values, since it is a copy of the
                                ' returndata-object, and some of the values is NOT correct;

                                ' Retain index
                                oPaymentFees.Index = oPayment.Index + 1

                                ' Remove amounts
                                oPaymentFees.MON_InvoiceAmount = nAmountToRemove
                                ' For example, a cancelled payment of 50000 over three invoices
                                ' gets a DIRREM copy of 50000 that is not cancelled and keeps one
                                ' invoice of 50000.
                                oPaymentFees.MON_TransferredAmount = nAmountToRemove
                                ' 19.10.2016: For å få riktig utskrift, må en ny MATCH_myfield være på plass;
                                oPaymentFees.MATCH_MyField = "DIRREM"
                                oPaymentFees.Cancel = False


                                ' Remove all but ONE invoice from W-payment
                                For y = oPayment.Invoices.Count To 2 Step -1
                                    ' Removes invoices from the last down to the second, so
                                    ' removal does not shift the positions still to be removed.
                                    ' The count is taken from the original payment, which the copy
                                    ' mirrors.
                                    oPaymentFees.Invoices.Remove(y)
                                Next y
                                oPaymentFees.Invoices(1).MON_InvoiceAmount = nAmountToRemove
                                oPaymentFees.Invoices(1).MON_TransferredAmount = nAmountToRemove

                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            Next x
        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return bMatchOK

    End Function

End Module
