' Sorts payment files and merges payments for the TBI export, and also looks up notification
' recipients. SortTBI orders each file's payments on six keys: internal account, external account,
' name, date, invoice currency and pay type. Every group helper treats a run of adjacent payments
' that share those same keys as one merge group, so the scans depend on that ordering.
' MergePreControl totals a group before merging, MergePostControl compares the group afterwards
' against that total, and MergeCheckCreditNotes reports whether a group holds a negative amount.
' MergeBrutal and MergeSoft rewrite payments in place, collapse invoices and wrap freetext into
' 35- or 40-character lines, using the module-level oPayment, oInvoice and oFreeText; the Exported
' flag both selects payments for merging and marks the ones that carry a merged result.
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports System.ServiceModel
Imports DidiSoft.Pgp

Partial Module TreatSpecial

    ''' <summary>
    ''' Reads the flagged notification recipients for company "1" and returns them as a string array
    ''' with three rows: row 0 is Notification_ID, row 1 is Name and row 2 is an e-mail address,
    ''' with one column per recipient. Column 0 is never filled, so real entries start at index 1,
    ''' and an empty result is a single empty column.
    ''' </summary>
    Private Function dbSelectTBINotifications() As String(,)

        Dim oDAL As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim nReturnValue As Short = 0
        Dim aReturnArray(,) As String

        Try

            Dim sCompanyNo As String = "1"
            ' Recipients form the second dimension because ReDim Preserve can only grow the last
            ' dimension of a multidimensional array.
            ReDim aReturnArray(2, 0)

            oDAL = New valdeNia.DAL
            oDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDAL.ConnectToDB() Then
                Throw New Exception(oDAL.ErrorMessage)
            End If


            ' Ordering by Notification_ID makes the returned columns follow the table's ID order,
            ' except that one Danish row expands into several consecutive columns.
            sMySQL = "SELECT * FROM Notification WHERE Company_ID=" & sCompanyNo & " AND DnBNORTBI = True ORDER BY Notification_ID"
            oDAL.SQL = sMySQL
            If oDAL.Reader_Execute(-1) Then
                nReturnValue = 0
                Do While oDAL.Reader_ReadRecord

                    ' Names are compared upper-cased, so casing in the stored Name does not change
                    ' the branch. The country-named branches put a fixed per-country recipient in
                    ' row 2, replacing the value just read from EMail_Adress, and they leave row 0
                    ' empty.
                    Select Case UCase(oDAL.Reader_GetString("Name", True))
                        'NB! The two DNBNOR_DENMARK and ZENMETRO_DENMARK must be the same
                    Case "DNBNOR DENMARK", "ZENMETRO DENMARK"
                        ' Copy Denmark notifications to all e-mails
                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.dk1@bank.example"

                        ' Each of the five blocks repeats the same Name with a different fixed
                        ' recipient, so one matching row yields five columns; for example, a
                        ' Danish row read when nReturnValue is 2 fills columns 3 to 7.
                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.dk2@bank.example"

                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.dk3@bank.example"

                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.dk4@bank.example"

                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.dk5@bank.example"

                    Case "DNBNOR GERMANY", "ZENMETRO GERMANY"
                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.de@bank.example"

                    Case "DNBNOR FINLAND", "ZENMETRO FINLAND"
                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.fi@bank.example"

                    Case "DNBNOR SINGAPORE", "ZENMETRO SINGAPORE"
                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.sg@bank.example"

                    Case "DNBNOR US", "ZENMETRO US"
                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.us@bank.example"

                    Case "DNBNOR UK", "PERSON.UK@BANK.EXAMPLE", "ZENMETRO UK"
                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                        aReturnArray(2, nReturnValue) = "notify.uk@bank.example"
                    Case Else '("DNBNOR NORGE", "DNBNOR SVERIGE")
                        ' Like the named branches above, the index is incremented first, so
                        ' records start at 1. Only this branch fills Notification_ID.
                        nReturnValue = nReturnValue + 1
                        ReDim Preserve aReturnArray(2, nReturnValue)
                        aReturnArray(0, nReturnValue) = oDAL.Reader_GetString("Notification_ID", True)
                        aReturnArray(1, nReturnValue) = oDAL.Reader_GetString("Name", True)
                        aReturnArray(2, nReturnValue) = oDAL.Reader_GetString("EMail_Adress", True)
                    End Select

                Loop
            Else
                ' A failed query is raised here, and the Catch below closes the connection and
                ' rethrows the error with the function name prefixed to the message.
                Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDAL.ErrorMessage)
            End If


        Catch ex As Exception

            ' Closing in the Catch as well as after the Try releases the connection whichever step
            ' throws; the rethrown exception is a plain Exception that carries only the message
            ' text.
            If Not oDAL Is Nothing Then
                oDAL.Close()
                oDAL = Nothing
            End If
            Throw New Exception("Function: dbSelectTBINotifications" & vbCrLf & ex.Message)

        End Try

        If Not oDAL Is Nothing Then
            oDAL.Close()
            oDAL = Nothing
        End If

        dbSelectTBINotifications = aReturnArray

    End Function
    ''' <summary>
    ''' Sorts the payments of every BabelFile in place so that payments of one merge group become
    ''' adjacent. The group helpers below compare each payment only with the ones that follow it and
    ''' rely on this order.
    ''' </summary>
    Private Function SortTBI(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch

        ' An error anywhere in the loop jumps to the label, which sets the result to False and
        ' then raises error 17014, so callers see the raised error rather than a False return.
        On Error GoTo ERR_SortTBI

        ' The result is set to True first, so a loop that completes returns True.
        SortTBI = True

        For Each oBabelFile In oBabelFiles
            'NB! The sorting must be:
            'Account/Date/Debet before credit/dnbnortbiPayType

            ' 04.02.2013 - changed Hvis Ingen aksepterer ustrukturerte meldinger:
            ' Sort by Account/Customer Name/Date/CurrencyCode/PayType
            With oBabelFile
                ' These six criteria are the same six fields that MergePreControl,
                ' MergePostControl and MergeCheckCreditNotes compare, so a change here must be
                ' matched in those loops.
                .SortCriteria1 = "VB_I_Account"
                .SortCriteria2 = "E_ACCOUNT"
                .SortCriteria3 = "E_NAME"
                .SortCriteria4 = "DATE_PAYMENT"
                .SortCriteria5 = "MON_INVOICECURRENCY" ' If we have different payment currency, then this criteria also applies
                .SortCriteria6 = "DNBNORTBIPAYTYPE" ' sort +/-
                .SortPayment(False)
            End With
        Next

        Exit Function

ERR_SortTBI:

        SortTBI = False

        Err.Raise(17014, "SortTBI", LRS(17014, Nothing, Nothing, Nothing)) '"Feil ved sortering av utbetalingsfilen"


    End Function
    ''' <summary>
    ''' Returns the sum of MON_InvoiceAmount over the consecutive payments, starting at
    ''' lBasePayment, that share the base payment's six keys. For example, if payments 4, 5 and 6
    ''' match and 7 differs, the amounts of 4 to 6 are summed and the loop stops on 7. lBasePayment
    ''' is passed ByVal, so the caller's index does not move.
    ''' </summary>
    Private Function MergePreControl(ByRef oBatch As valdeNia.Batch, ByVal lBasePayment As Integer) As Double
        Dim oPayment As valdeNia.Payment
        Dim lLastPayment As Integer
        Dim sI_Account As String
        Dim sE_Account As String
        Dim sE_Name As String
        Dim sDate_Payment As String, sCurrency As String
        Dim dMergeControlTotal As Double
        Dim sDnBNORTBIPayType As String

        lLastPayment = oBatch.Payments.Count
        oPayment = oBatch.Payments.Item(lBasePayment)
        sI_Account = oPayment.I_Account
        sE_Account = oPayment.E_Account
        sE_Name = oPayment.E_Name
        sDate_Payment = oPayment.DATE_Payment
        sCurrency = oPayment.MON_InvoiceCurrency
        sDnBNORTBIPayType = oPayment.DnBNORTBIPayType

        ' The base payment always matches itself, so its own amount is always counted. The keys
        ' are compared as exact strings, so an account written differently starts a new group.
        Do While sI_Account = oPayment.I_Account And sE_Account = oPayment.E_Account And sE_Name = oPayment.E_Name And sDate_Payment = oPayment.DATE_Payment And sCurrency = oPayment.MON_InvoiceCurrency And sDnBNORTBIPayType = oPayment.DnBNORTBIPayType
            dMergeControlTotal = dMergeControlTotal + oPayment.MON_InvoiceAmount

            ' The loop stops once the last payment has been added, so it never reads past Count
            ' when a group runs to the end of the batch.
            If lBasePayment < lLastPayment Then
                lBasePayment = lBasePayment + 1
                oPayment = oBatch.Payments.Item(lBasePayment)
            Else
                Exit Do
            End If
        Loop

        MergePreControl = dMergeControlTotal

    End Function
    ''' <summary>
    ''' After a merge, checks that the group starting at lBasePayment still totals
    ''' dMergeControlTotal, the figure MergePreControl produced before the merge. Only payments
    ''' whose Exported flag is False are summed, which in MergeSoft are the payments that received a
    ''' merged amount. A difference above 0.001 returns False.
    ''' </summary>
    Private Function MergePostControl(ByRef oBatch As valdeNia.Batch, ByVal lBasePayment As Integer, ByRef dMergeControlTotal As Double) As Boolean
        Dim oPayment As valdeNia.Payment
        Dim sI_Account As String, sE_Account As String, sE_Name As String, sDate_Payment As String, sCurrency As String, dTotalAmount As Double, sDnBNORTBIPayType As String
        Dim bStructuredPayments As Boolean

        oPayment = oBatch.Payments.Item(lBasePayment)

        sI_Account = oPayment.I_Account
        sE_Account = oPayment.E_Account
        sE_Name = oPayment.E_Name
        sDate_Payment = oPayment.DATE_Payment
        sCurrency = oPayment.MON_InvoiceCurrency
        sDnBNORTBIPayType = oPayment.DnBNORTBIPayType
        ' bStructuredPayments is True when the base payment is not Structured. The check runs only
        ' when that holds and its PayCode is not OCR; for any other base payment the function
        ' returns True without summing.
        bStructuredPayments = Not oPayment.Structured
        ' referansen medsendes for alle OCR-betalinger
        If bStructuredPayments And Not vb_Utils.IsOCR(oPayment.PayCode) Then

            Do While sI_Account = oPayment.I_Account And sE_Account = oPayment.E_Account And sE_Name = oPayment.E_Name And sDate_Payment = oPayment.DATE_Payment And sCurrency = oPayment.MON_InvoiceCurrency And sDnBNORTBIPayType = oPayment.DnBNORTBIPayType
                If Not oPayment.Exported Then
                    dTotalAmount = dTotalAmount + oPayment.MON_InvoiceAmount
                End If
                lBasePayment = lBasePayment + 1
                ' The index is tested against Count before Item is read, so a group that ends at
                ' the last payment exits cleanly.
                If lBasePayment > oBatch.Payments.Count Then
                    Exit Do
                End If
                oPayment = oBatch.Payments.Item(lBasePayment)

            Loop

            ' The 0.001 tolerance absorbs Double rounding: a pre-total of 150.10 against a
            ' post-sum of 150.0999999 passes, while 150.10 against 150.00 returns False.
            If System.Math.Abs(dTotalAmount - dMergeControlTotal) > 0.001 Then
                MergePostControl = False
                Exit Function
            End If

        End If

        MergePostControl = True

    End Function

    ''' <summary>
    ''' Scans the group that starts at lInitialBasePayment, using the same six keys, and returns
    ''' True as soon as a payment has a negative MON_InvoiceAmount. The scan stops at the first
    ''' non-matching payment or at the end of the batch, and lInitialBasePayment itself is not
    ''' changed.
    ''' </summary>
    Private Function MergeCheckCreditNotes(ByVal oBatch As valdeNia.Batch, ByRef lInitialBasePayment As Long) As Boolean

        ' Check if we have a creditnote for DnBNOR-payments on the same account
        Dim sI_Account As String, sE_Account As String, sE_Name As String, sDate_Payment As String, sCurrency As String, sDnBNORTBIPayType As String
        Dim lBasePayment As Long
        Dim oPayment As valdeNia.Payment
        Dim bFoundCreditnote As Boolean

        bFoundCreditnote = False
        lBasePayment = lInitialBasePayment
        oPayment = oBatch.Payments.Item(lBasePayment)
        sI_Account = oPayment.I_Account
        sE_Account = oPayment.E_Account
        sE_Name = oPayment.E_Name
        sDate_Payment = oPayment.DATE_Payment
        sCurrency = oPayment.MON_InvoiceCurrency
        sDnBNORTBIPayType = oPayment.DnBNORTBIPayType

        Do While sI_Account = oPayment.I_Account And sE_Account = oPayment.E_Account And sE_Name = oPayment.E_Name And sDate_Payment = oPayment.DATE_Payment And sCurrency = oPayment.MON_InvoiceCurrency And sDnBNORTBIPayType = oPayment.DnBNORTBIPayType

            ' Zero counts as non-negative, so a group made only of zero and positive amounts
            ' returns False.
            If oPayment.MON_InvoiceAmount < 0 Then
                bFoundCreditnote = True
                Exit Do
            Else
                lBasePayment = lBasePayment + 1
                If lBasePayment > oBatch.Payments.Count Then
                    Exit Do
                Else
                    oPayment = oBatch.Payments.Item(lBasePayment)
                End If
            End If
        Loop

        oPayment = oBatch.Payments.Item(lInitialBasePayment)

        MergeCheckCreditNotes = bFoundCreditnote


    End Function
    ''' <summary>
    ''' Collapses the payment at lBasePayment into one invoice that carries dTotalAmount. The new
    ''' invoice keeps REF_Own, the STATEBANK fields and MyField from the first old invoice, or "-"
    ''' and empty values if the payment had none. It clears Exported on that payment and, unless
    ''' iMergePayments is 3, writes sTotalNotification as freetext lines. oPayment, oInvoice and
    ''' oFreeText are module variables, so they still point at the merged payment afterwards.
    ''' </summary>
    Private Function MergeBrutal(ByRef oBatch As valdeNia.Batch, ByRef lBasePayment As Integer, ByRef dTotalAmount As Double, ByRef sTotalNotification As String, ByRef iMergePayments As Short, ByVal iExportFormat As valdeNia.BabelFiles.FileType) As Boolean
        Dim i As Integer
        Dim sOwnRef As String
        Dim sStateBankCode As String
        Dim sStateBankText As String
        Dim sMyField As String
        Dim sTempString As String
        Dim iEndpos As Integer
        Dim iEndPosTBI As Integer

        ' Freetext lines are limited to 35 characters for ZenmeTro_TBIW_Telepay and 40 for the other
        ' formats.
        If iExportFormat = valdeNia.BabelFiles.FileType.ZenmeTro_TBIW_Telepay Then
            iEndPosTBI = 35
        Else
            iEndPosTBI = 40
        End If

        oPayment = oBatch.Payments.Item(lBasePayment)

        If oPayment.Invoices.Count > 0 Then
            sOwnRef = Trim$(oPayment.Invoices.Item(1).REF_Own)
            sStateBankCode = oPayment.Invoices.Item(1).STATEBANK_Code
            sStateBankText = oPayment.Invoices.Item(1).STATEBANK_Text
            sMyField = oPayment.Invoices.Item(1).MyField
        Else
            sOwnRef = "-"
            sStateBankCode = ""
            sStateBankText = ""
            sMyField = ""
        End If

        ' removing all other invoices, leaving only one;
        For i = oPayment.Invoices.Count To 1 Step -1
            ' Deletion runs from the highest index down, so each Remove targets an index that
            ' still exists as the collection shrinks.
            oPayment.Invoices.Remove(i)
        Next i
        ' The payment's invoice and transferred amounts and the new invoice's amount all receive
        ' the same merged total, so payment and invoice agree.
        oPayment.MON_InvoiceAmount = dTotalAmount
        oPayment.MON_TransferredAmount = dTotalAmount
        oPayment.Exported = False
        oInvoice = oPayment.Invoices.Add("")
        oInvoice.MON_InvoiceAmount = dTotalAmount
        oInvoice.REF_Own = sOwnRef
        oInvoice.STATEBANK_Code = sStateBankCode
        oInvoice.STATEBANK_Text = sStateBankText
        oInvoice.MyField = sMyField

        ' If we had merged to a freetext in the header,
        ' make sure that this notification isn't added to mergetext
        If iMergePayments <> 3 Then

            ' Splits the notification into chunks of iEndPosTBI characters, one freetext each; 90
            ' characters with a limit of 40 give chunks of 40, 40 and 10. An empty notification
            ' still produces one empty freetext, and because sTotalNotification is ByRef the
            ' caller is left holding the last chunk.
            Do
                oFreeText = oInvoice.Freetexts.Add("")
                oFreeText.Text = Left$(sTotalNotification, iEndPosTBI)
                If Len(sTotalNotification) > iEndPosTBI Then
                    sTotalNotification = Mid$(sTotalNotification, iEndPosTBI + 1)
                Else
                    Exit Do
                End If
            Loop
        End If


    End Function
    ''' <summary>
    ''' Merges payments in two passes. In the first pass, each column of aMergeCreditNotes names a
    ''' credit note payment (row 0), an amount (row 1) and a target payment (row 3); the amount is
    ''' added to the target, the credit note's text is appended to it and the credit note is flagged
    ''' Exported. In the second pass, qualifying payments between lBasePayment and lLastPayment are
    ''' combined while their joined freetext stays under iTextLimit.
    ''' </summary>
    Private Function MergeSoft(ByVal aMergeDebitNotes As Object(,), ByVal aMergeCreditNotes As Object(,), ByVal oBatch As valdeNia.Batch, ByVal iTextLimit As Integer, ByVal lBasePayment As Long, ByVal lLastPayment As Integer, ByVal iExportFormat As valdeNia.BabelFiles.FileType) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim lPayment As Long
        Dim sOwnRef As String
        Dim sStateBankCode As String
        Dim sStateBankText As String
        Dim sMyField As String
        Dim dTotalAmount As Double
        Dim sMergeText As String
        Dim sTempString As String
        Dim bFirstPayment As Boolean
        Dim bPaymentsToMerge As Boolean
        Dim iEndpos As Integer
        Dim sOwnRefBase As String
        Dim sStateBankCodeBase As String
        Dim sStateBankTextBase As String
        Dim sMyFieldBase As String

        ' The same 35/40 split as in MergeBrutal sets the line width for every freetext written in
        ' both passes.
        If iExportFormat = valdeNia.BabelFiles.FileType.ZenmeTro_TBIW_Telepay Then
            iEndpos = 35
        Else
            iEndpos = 40
        End If

        ' Legg til melding for debetpost til slutt
        If Not (UBound(aMergeCreditNotes, 2) = 0 And IsNothing(aMergeCreditNotes(0, 0))) Then
            For i = 0 To UBound(aMergeCreditNotes, 2)
                lPayment = CLng(aMergeCreditNotes(3, i))
                oPayment = oBatch.Payments.Item(lPayment)

                If oPayment.Invoices.Count > 0 Then
                    sOwnRefBase = Trim$(oPayment.Invoices.Item(1).REF_Own)
                    sStateBankCodeBase = oPayment.Invoices.Item(1).STATEBANK_Code
                    sStateBankTextBase = oPayment.Invoices.Item(1).STATEBANK_Text
                    sMyFieldBase = oPayment.Invoices.Item(1).MyField
                Else
                    sOwnRefBase = "-"
                    sStateBankCodeBase = ""
                    sStateBankTextBase = ""
                    sMyFieldBase = ""
                End If

                ' Row 1 is added to the target's amount; a target of 500 and a row-1 value of -120
                ' give 380, which is later written to the target's first invoice and to the
                ' payment.
                dTotalAmount = oPayment.MON_InvoiceAmount + aMergeCreditNotes(1, i)

                If oPayment.Exported Then
                    ' For an Exported, unstructured, non-OCR target, the freetexts are flattened
                    ' into one string and rewrapped into a single fresh invoice. A space is
                    ' inserted only before a freetext with Index 1, so continuation lines join
                    ' without a gap.
                    If Not oPayment.Structured And Not vb_Utils.IsOCR(oPayment.PayCode) Then
                        sMergeText = vbNullString

                        For Each oInvoice In oPayment.Invoices
                            For Each oFreeText In oInvoice.Freetexts
                                If oFreeText.Index = 1 Then
                                    ' IndexZero or IndexOne
                                    sMergeText = sMergeText & " " & Trim$(oFreeText.Text)
                                Else
                                    ' For subsequent invoices, removing the space
                                    sMergeText = sMergeText & Trim$(oFreeText.Text)
                                End If
                            Next oFreeText
                        Next oInvoice

                        sMergeText = Trim$(sMergeText)

                        ' We need to move this to the first freetext
                        ' Start:  Remove all invoices, leaving only oBabel.Payment (to book full payment)
                        For j = oPayment.Invoices.Count To 1 Step -1
                            oPayment.Invoices.Remove(j)
                        Next j

                        oPayment.Exported = False
                        oInvoice = oPayment.Invoices.Add("")
                        sTempString = sMergeText
                        Do
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Left$(sTempString, iEndpos)
                            If Len(sTempString) > iEndpos Then
                                sTempString = Mid$(sTempString, iEndpos + 1)
                            Else
                                Exit Do
                            End If
                        Loop

                    End If
                End If


                ' Row 0 gives the credit note's payment index. Its freetexts are read before it is
                ' flagged Exported and the target is reloaded.
                oPayment = oBatch.Payments.Item(aMergeCreditNotes(0, i))
                sMergeText = vbNullString
                For Each oInvoice In oPayment.Invoices
                    For Each oFreeText In oInvoice.Freetexts
                        ' Unlike the target's rebuild above, every credit note freetext is joined
                        ' after a single space, whatever its Index.
                        sMergeText = Trim$(sMergeText & " " & Trim$(oFreeText.Text))
                    Next oFreeText
                Next oInvoice
                oPayment.Exported = True
                oPayment = oBatch.Payments.Item(lPayment)
                ' Item(1) requires the target to have an invoice at this point; the rebuild above
                ' provides one for targets that went through that branch.
                oInvoice = oPayment.Invoices.Item(1)
                oInvoice.MON_InvoiceAmount = dTotalAmount
                oPayment.MON_InvoiceAmount = dTotalAmount
                oPayment.MON_TransferredAmount = dTotalAmount
                oInvoice.REF_Own = sOwnRefBase
                oInvoice.STATEBANK_Code = sStateBankCodeBase
                oInvoice.STATEBANK_Text = sStateBankTextBase
                oInvoice.MyField = sMyFieldBase
                sTempString = sMergeText
                ' The credit note text is added as new freetexts after any existing ones on the
                ' target's first invoice, in chunks of iEndpos characters.
                Do
                    oFreeText = oInvoice.Freetexts.Add("")
                    oFreeText.Text = Left$(sTempString, iEndpos)
                    If Len(sTempString) > iEndpos Then
                        sTempString = Mid$(sTempString, iEndpos + 1)
                    Else
                        Exit Do
                    End If
                Loop

            Next i

        End If

        ' The accumulators are reset, so the second pass starts with no total or text carried over
        ' from the credit-note pass.
        dTotalAmount = 0
        sMergeText = vbNullString
        bFirstPayment = True 'Used in the loop below
        bPaymentsToMerge = False

        For lPayment = lBasePayment To lLastPayment
            oPayment = oBatch.Payments.Item(lPayment)
            If oPayment.Invoices.Count > 0 Then
                sOwnRef = Trim$(oPayment.Invoices.Item(1).REF_Own)
                sStateBankCode = oPayment.Invoices.Item(1).STATEBANK_Code
                sStateBankText = oPayment.Invoices.Item(1).STATEBANK_Text
                sMyField = oPayment.Invoices.Item(1).MyField
            Else
                sOwnRef = "-"
                sStateBankCode = ""
                sStateBankText = ""
                sMyField = ""
            End If

            ' A payment joins the running group only if it is Exported, not Structured, not OCR
            ' and has an amount of zero or more. Any other payment in the range is skipped without
            ' closing the group.
            If oPayment.Exported Then
                If Not oPayment.Structured And Not vb_Utils.IsOCR(oPayment.PayCode) Then

                    If oPayment.MON_InvoiceAmount >= 0 Then
                        oPayment = oBatch.Payments.Item(lPayment)

                        If bFirstPayment Then
                            lBasePayment = lPayment
                        Else
                            bFirstPayment = False
                        End If

                        For Each oInvoice In oPayment.Invoices
                            For Each oFreeText In oInvoice.Freetexts
                                ' Each freetext is appended after one space and the whole text is
                                ' re-trimmed, so leading blanks never build up.
                                sMergeText = Trim$(sMergeText & " " & Trim$(oFreeText.Text))
                            Next oFreeText
                        Next ' oInvoice

                        bPaymentsToMerge = True

                        If lBasePayment = lPayment Then
                            For i = oPayment.Invoices.Count To 1 Step -1
                                oPayment.Invoices.Remove(i)
                            Next i
                        End If

                        dTotalAmount = dTotalAmount + oPayment.MON_InvoiceAmount

                        If lPayment < lLastPayment Then
                            ' With iTextLimit 140, a merged text of 100 characters and a next
                            ' payment whose LengthOfFreetext is 45, 100 + 1 + 45 = 146 is not
                            ' below 140, so the current group is written out and a new one begins.
                            ' A next payment that is not Exported reports 0, so it never forces a
                            ' write.
                            If Len(Trim$(sMergeText)) + 1 + LengthOfFreetext(oBatch.Payments.Item(lPayment + 1)) < iTextLimit Then
                                ' visma does not allow multiple freetexts, so we can not write each new payment
                                ' on a new line with vbCrLf=x0D0A=Chr$(13) & Chr(10)
                            Else
                                ' The group's total and text are written into the base payment,
                                ' reusing its first invoice or adding one, and its Exported flag
                                ' is cleared. The total, text and first-payment flag are then
                                ' reset for the next group.
                                oPayment = oBatch.Payments.Item(lBasePayment)
                                oPayment.Exported = False
                                If oPayment.Invoices.Count = 0 Then
                                    oInvoice = oPayment.Invoices.Add("")
                                Else
                                    oInvoice = oPayment.Invoices.Item(1)
                                End If
                                oInvoice.MON_InvoiceAmount = dTotalAmount
                                oPayment.MON_InvoiceAmount = dTotalAmount
                                oPayment.MON_TransferredAmount = dTotalAmount
                                oInvoice.REF_Own = sOwnRef
                                oInvoice.STATEBANK_Code = sStateBankCode
                                oInvoice.STATEBANK_Text = sStateBankText
                                oInvoice.MyField = sMyField

                                Do
                                    oFreeText = oInvoice.Freetexts.Add("")
                                    oFreeText.Text = Left$(sMergeText, iEndpos)
                                    If Len(sMergeText) > iEndpos Then
                                        sMergeText = Mid$(sMergeText, iEndpos + 1)
                                    Else
                                        Exit Do
                                    End If
                                Loop
                                dTotalAmount = 0
                                sMergeText = vbNullString
                                bFirstPayment = True
                            End If
                        End If
                    End If
                End If
            End If
        Next lPayment

        ' After the loop, a group still being accumulated is written out the same way, but only if
        ' some payment qualified and the running total is not zero; nothing is rewritten for a
        ' group that sums to exactly 0.
        If bPaymentsToMerge Then
            If Not (dTotalAmount = 0) Then

                ' Set all xpayment values equal to values from first payment
                oPayment = oBatch.Payments.Item(lBasePayment)
                oPayment.Exported = False
                For i = oPayment.Invoices.Count To 1 Step -1
                    oPayment.Invoices.Remove(i)
                Next i

                oInvoice = oPayment.Invoices.Add("")
                oInvoice.MON_InvoiceAmount = dTotalAmount
                oPayment.MON_InvoiceAmount = dTotalAmount
                oPayment.MON_TransferredAmount = dTotalAmount
                oInvoice.REF_Own = sOwnRef
                oInvoice.STATEBANK_Code = sStateBankCode
                oInvoice.STATEBANK_Text = sStateBankText
                oInvoice.MyField = sMyField
                ' Empty merged text adds no freetext here, unlike MergeBrutal, which always adds
                ' at least one line.
                If Len(Trim$(sMergeText)) > 0 Then
                    Do
                        oFreeText = oInvoice.Freetexts.Add("")
                        oFreeText.Text = Left$(sMergeText, iEndpos)
                        If Len(sMergeText) > iEndpos Then
                            sMergeText = Mid$(sMergeText, iEndpos + 1)
                        Else
                            Exit Do
                        End If
                    Loop
                End If
                dTotalAmount = 0
                sMergeText = vbNullString
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns the length a payment's freetext would add to a merged text: the trimmed length of
    ''' every freetext plus one per line for the joining space. Texts "ABC " and "DE" give 3+1 + 2+1
    ''' = 7. A payment not flagged Exported returns 0, because the result keeps its default value.
    ''' </summary>
    Private Function LengthOfFreetext(ByRef oPayment As valdeNia.Payment) As Short
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim iReturnValue As Short

        If oPayment.Exported Then
            For Each oInvoice In oPayment.Invoices
                For Each oFreeText In oInvoice.Freetexts
                    iReturnValue = iReturnValue + Len(Trim(oFreeText.Text)) + 1
                Next oFreeText
            Next oInvoice
            LengthOfFreetext = iReturnValue
        End If


    End Function

End Module
