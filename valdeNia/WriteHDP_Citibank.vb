' Appends payment records to a text file as pairs of lines, where a field-number line is followed
' by its value line, each record opening with "0" and "11" and closing with "-1". The single
' function walks the BabelFiles collection and acts only on the input file whose number matches
' iFilenameInNo. It first checks whether any payment in that file qualifies, then which batches
' hold one, then which payments to write, using the same format-ID test at each level. In
' multi-file mode that test also checks the debit account and the own-reference text after "&?".
' Failed field checks raise errors that the Catch wraps into a PaymentException, and the Finally
' always closes the stream. Option Compare Text makes every = and <> on strings below
' case-insensitive, including the account, reference and PayType tests.
Option Compare Text
Option Strict Off
Option Explicit On

Module WriteHDP_Citibank
    ''' <summary>
    ''' sI_Account and sOwnRef are only consulted when bMultiFiles is True. The function returns
    ''' True only when the whole pass finishes, because every failure leaves as an exception.
    ''' </summary>
    Public Function WriteHDP_CitibankFile(ByRef oBabelFiles As vbbabel.BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short) As Boolean
        Dim fs As Scripting.FileSystemObject
        Dim t As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBabelBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As vbbabel.Invoice
        Dim bFileFromBank As Boolean
        Dim sTxt As String
        Dim sDate As String
        Dim sString As String
        Dim sTmp As String
        Dim bFoundSelected, bAccountBatchIsOK As Boolean
        Dim sOwnrefOK As String
        ' bFound is reset for each payment, while bFoundSelected and bAccountBatchIsOK are reset
        ' per file and per batch.
        Dim bFound As Boolean


        Try

            fs = New Scripting.FileSystemObject
            ' The file is opened for appending and created if absent, in ASCII mode (0), so
            ' repeated calls for different accounts or references add to one output file.
            t = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, 0)


            ' Loop through all files
            For Each oBabel In oBabelFiles

                ' check each file with correct FilenameInID;
                ' NB! If not to check FilenameID, one might find multiple
                ' references etc;
                If oBabel.VB_FilenameInNo = iFilenameInNo Then
                    ' ok, file that we're about to convert
                    ' Check each batch for criteria
                    bFoundSelected = False
                    ' This first pass only decides whether the file holds at least one qualifying
                    ' payment; both loops stop at the first match.
                    For Each oBabelBatch In oBabel.Batches
                        ' loop payments:
                        For Each oPayment In oBabelBatch.Payments
                            ' At least one Payment must be valid
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                                ' Without multi-file mode, a matching format ID alone qualifies
                                ' the payment.
                                If Not bMultiFiles Then
                                    bFoundSelected = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If InStr(oPayment.REF_Own, "&?") Then
                                            ' Takes the text after the "&?" marker. For example,
                                            ' REF_Own "ABC&?123" has length 8 and the marker at 4,
                                            ' so Right(8-4-1 = 3) gives "123". A marker at the
                                            ' very end gives an empty suffix.
                                            sOwnrefOK = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            ' With no marker the suffix is empty, so the payment
                                            ' matches only when sOwnRef is empty too.
                                            sOwnrefOK = ""
                                        End If
                                        ' Comparison is case-insensitive under Option Compare
                                        ' Text.
                                        If sOwnrefOK = sOwnRef Then
                                            bFoundSelected = True
                                        End If

                                    End If

                                End If
                            End If
                            If bFoundSelected = True Then
                                Exit For
                            End If
                        Next oPayment
                        If bFoundSelected = True Then
                            Exit For
                        End If
                    Next oBabelBatch

                    ' Files where nothing qualified are skipped entirely, and nothing is written
                    ' for them.
                    If bFoundSelected = True Then


                        bFileFromBank = oBabel.FileFromBank

                        For Each oBabelBatch In oBabel.Batches

                            ' A batch is processed only if at least one of its payments passes the
                            ' same test as the first pass.
                            bAccountBatchIsOK = False
                            For Each oPayment In oBabelBatch.Payments
                                '********* CHANGED 07.01.2007 ***************************
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                                    If Not bMultiFiles Then
                                        bAccountBatchIsOK = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") Then
                                                sOwnrefOK = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnrefOK = ""
                                            End If
                                            If sOwnrefOK = sOwnRef Then
                                                bAccountBatchIsOK = True
                                            End If

                                        End If

                                    End If
                                End If
                                If bAccountBatchIsOK = True Then
                                    Exit For
                                End If
                            Next

                            ' Within an accepted batch, each payment is tested again, so
                            ' non-matching payments in the same batch are not written.
                            If bAccountBatchIsOK Then
                                '********* CHANGED 07.01.2007 ***************************
                                For Each oPayment In oBabelBatch.Payments
                                    bFound = False
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                                        If Not bMultiFiles Then
                                            bFound = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If InStr(oPayment.REF_Own, "&?") Then
                                                    sOwnrefOK = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnrefOK = ""
                                                End If
                                                If sOwnrefOK = sOwnRef Then
                                                    bFound = True
                                                End If
                                            End If

                                        End If

                                    End If
                                    ' One record is written per invoice, so payment-level fields
                                    ' such as reference, accounts and date repeat in every
                                    ' invoice's record.
                                    If bFound = True Then

                                        For Each oInvoice In oPayment.Invoices

                                            ' Payments with PayType "I" (either case) produce no
                                            ' records and are not marked exported. The same holds
                                            ' for payments with no invoices.
                                            If oPayment.PayType <> "I" Then

                                                ' Each record begins with the lines "0" and "11"
                                                ' before the numbered field pairs.
                                                t.WriteLine("0")
                                                t.WriteLine("11")

                                                ' Reference
                                                If Len(oPayment.REF_Own) > 0 Then
                                                    ' Field 1 is the full own reference, including any
                                                    ' "&?" suffix, cut to its first 10 characters.
                                                    If Len(oPayment.REF_Own) < 11 Then
                                                        t.WriteLine("1")
                                                        t.WriteLine(oPayment.REF_Own)
                                                    Else
                                                        t.WriteLine("1")
                                                        t.WriteLine(Left(oPayment.REF_Own, 10))
                                                    End If
                                                Else
                                                    ' sTxt names the failing field so the Catch can put
                                                    ' it into the error message.
                                                    sTxt = "Reference"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                ' Debit account
                                                If Len(oPayment.I_Account) > 0 Then
                                                    ' The length test above uses the raw account, but
                                                    ' the written value is trimmed and then cut to 10
                                                    ' characters.
                                                    If Len(Trim(oPayment.I_Account)) < 11 Then
                                                        t.WriteLine("2")
                                                        t.WriteLine(Trim(oPayment.I_Account))
                                                    Else
                                                        t.WriteLine("2")
                                                        t.WriteLine(Left(Trim(oPayment.I_Account), 10))
                                                    End If
                                                Else
                                                    sTxt = "Debit account"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                ' Field 3 is always written with an empty value.
                                                t.WriteLine("3")
                                                t.WriteLine("")

                                                ' Amount
                                                t.WriteLine("4")
                                                If oInvoice.MON_InvoiceAmount >= 0 Then
                                                    ' Drops the last two digits into decimals. For
                                                    ' example, 12345 gives Str " 12345", trimmed to
                                                    ' "12345", then Left 3 "123" & "." & "45" =
                                                    ' "123.45". For 5, Math.Max keeps the left length at
                                                    ' 0 and Right("05", 2) gives ".05", while 0 gives
                                                    ' ".00".
                                                    t.WriteLine(Left(Trim(Str(oInvoice.MON_InvoiceAmount)), Math.Max(Len(Trim(Str(oInvoice.MON_InvoiceAmount))) - 2, 0)) & "." & Right("0" & Trim(Str(oInvoice.MON_InvoiceAmount)), 2))
                                                Else
                                                    ' Negative amounts are rejected with error 35040.
                                                    ' The message joins LRS texts with the input
                                                    ' filename, debit account, reference, amount, payee
                                                    ' account and payee name. sTxt is not set for this
                                                    ' case.
                                                    sString = LRS(35040)
                                                    sString = sString & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                    sString = sString & vbCrLf & LRS(35030) & oPayment.I_Account
                                                    sString = sString & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                    sString = sString & vbCrLf & LRS(35002, "") & oInvoice.MON_InvoiceAmount
                                                    sString = sString & vbCrLf & LRS(35031) & oPayment.E_Account
                                                    sString = sString & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                    Err.Raise(35040, , sString)
                                                End If

                                                ' Book date
                                                sDate = oPayment.DATE_Payment
                                                ' "19900101" is treated as a missing date. Otherwise
                                                ' the YYYYMMDD value is rewritten as DD/MM/YY from
                                                ' its last two, middle two and third-fourth
                                                ' characters.
                                                If sDate <> "19900101" Then
                                                    t.WriteLine("5")
                                                    t.WriteLine(Right(sDate, 2) & "/" & Mid(sDate, 5, 2) & "/" & Mid(sDate, 3, 2))
                                                Else
                                                    sTxt = "Book date"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If
                                                ' Clearing sTxt stops later errors that are not tied
                                                ' to a field from being reported under "Book date".
                                                sTxt = ""

                                                ' Recipient account
                                                If Not IsNumeric(oPayment.E_Account) Then
                                                    sString = LRS(35033)
                                                    sString = sString & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                    sString = sString & vbCrLf & LRS(35030) & oPayment.I_Account
                                                    sString = sString & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                    sString = sString & vbCrLf & LRS(35002, "") & oInvoice.MON_InvoiceAmount
                                                    sString = sString & vbCrLf & LRS(35031) & oPayment.E_Account
                                                    sString = sString & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                    Err.Raise(35033, , sString)
                                                Else
                                                    ' For a 16-digit account such as "1234567890123456",
                                                    ' field 6 gets the last 8 ("90123456"), field 9 the
                                                    ' first 3 ("123") and field 10 characters 4–8
                                                    ' ("45678"). Field 8 is never written.
                                                    If Len(oPayment.E_Account) = 16 Then
                                                        t.WriteLine("6")
                                                        t.WriteLine(Right(oPayment.E_Account, 8))
                                                        ' Field 7 is the payee name, cut to 32 characters.
                                                        If Len(oPayment.E_Name) < 33 Then
                                                            t.WriteLine("7")
                                                            t.WriteLine(oPayment.E_Name)
                                                        Else
                                                            t.WriteLine("7")
                                                            t.WriteLine(Left(oPayment.E_Name, 32))
                                                        End If
                                                        t.WriteLine("9")
                                                        t.WriteLine(Left(oPayment.E_Account, 3))
                                                        t.WriteLine("10")
                                                        t.WriteLine(Right(Left(oPayment.E_Account, 8), 5))
                                                    ElseIf Len(oPayment.E_Account) = 24 Then
                                                        t.WriteLine("6")
                                                        t.WriteLine(Right(oPayment.E_Account, 16))
                                                        If Len(oPayment.E_Name) < 33 Then
                                                            t.WriteLine("7")
                                                            t.WriteLine(oPayment.E_Name)
                                                        Else
                                                            t.WriteLine("7")
                                                            t.WriteLine(Left(oPayment.E_Name, 32))
                                                        End If
                                                        t.WriteLine("9")
                                                        t.WriteLine(Left(oPayment.E_Account, 3))
                                                        t.WriteLine("10")
                                                        t.WriteLine(Right(Left(oPayment.E_Account, 8), 5))
                                                    Else
                                                        ' Any other length raises error 35024, with %1 in
                                                        ' the LRS text replaced by the account.
                                                        sString = Replace(LRS(35024), "%1", oPayment.E_Account)
                                                        sString = sString & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                        sString = sString & vbCrLf & LRS(35030) & oPayment.I_Account
                                                        sString = sString & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                        sString = sString & vbCrLf & LRS(35002, "") & oInvoice.MON_InvoiceAmount
                                                        sString = sString & vbCrLf & LRS(35031) & oPayment.E_Account
                                                        sString = sString & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                        Err.Raise(35024, , sString)
                                                    End If
                                                End If

                                                ' Bank name
                                                t.WriteLine("12")
                                                ' Field 12 is written even when the bank name is
                                                ' empty, and the name is not shortened.
                                                If Len(oPayment.BANK_Name) > 0 Then
                                                    t.WriteLine(oPayment.BANK_Name)
                                                Else
                                                    t.WriteLine("")
                                                End If

                                                ' Free text
                                                t.WriteLine("13")
                                                If oInvoice.Freetexts.Count > 0 Then
                                                    ' The first free text is trimmed. If it fits in 27
                                                    ' characters it forms line one, and the second text,
                                                    ' untrimmed, becomes line two, cut to 27.
                                                    sTmp = Trim(oInvoice.Freetexts(1).Text)
                                                    If Len(sTmp) < 28 Then
                                                        t.WriteLine(sTmp)
                                                        If oInvoice.Freetexts.Count > 1 Then
                                                            sTmp = oInvoice.Freetexts(2).Text
                                                            If Len(sTmp) < 28 Then
                                                                t.WriteLine(sTmp)
                                                            Else
                                                                t.WriteLine(Left(sTmp, 27))
                                                            End If
                                                        Else
                                                            t.WriteLine("")
                                                        End If
                                                    Else
                                                        ' A first text of 28 characters or more fills line
                                                        ' one with its first 27. Its overflow, joined by a
                                                        ' space to the trimmed second text, forms line two.
                                                        ' A 30-character first text plus "XY" gives a second
                                                        ' line of its last 3 characters followed by " XY".
                                                        t.WriteLine(Left(sTmp, 27))
                                                        If oInvoice.Freetexts.Count > 1 Then
                                                            sTmp = sTmp & " " & Trim(oInvoice.Freetexts(2).Text)
                                                            sTmp = Mid(sTmp, 28)
                                                        Else
                                                            If Len(sTmp) = 27 Then
                                                                sTmp = ""
                                                            Else
                                                                ' Without a second text, line two holds whatever the
                                                                ' first text had past character 27, again cut to 27.
                                                                sTmp = Mid(sTmp, 28)
                                                            End If
                                                        End If
                                                        If Len(sTmp) > 0 Then
                                                            If Len(sTmp) < 28 Then
                                                                t.WriteLine(sTmp)
                                                            Else
                                                                t.WriteLine(Left(sTmp, 27))
                                                            End If
                                                        Else
                                                            t.WriteLine("")
                                                        End If
                                                    End If
                                                Else
                                                    ' With no free texts, both value lines are empty.
                                                    t.WriteLine("")
                                                    t.WriteLine("")
                                                End If

                                                ' Servicecode
                                                If Len(oInvoice.STATEBANK_Code) > 0 Then
                                                    t.WriteLine("14")
                                                    t.WriteLine(oInvoice.STATEBANK_Code)
                                                Else
                                                    sTxt = "Servicecode"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If
                                                sTxt = ""

                                                ' "-1" closes the record. The payment is flagged
                                                ' exported after each written invoice record, so a
                                                ' payment with several invoices is flagged by the
                                                ' first and stays flagged.
                                                t.WriteLine("-1")
                                                oPayment.Exported = True

                                            End If

                                        Next

                                    End If
                                Next
                            End If
                        Next oBabelBatch

                    End If ' FilenameIn

                End If

            Next oBabel

        Catch ex As Exception
            ' When no field name was recorded, the message is the function name plus the original
            ' error text. oPayment is the payment last reached by the loops, which lets the
            ' exception identify it.
            If Len(sTxt) = 0 Then
                Throw New vbbabel.Payment.PaymentException("Function: WriteHDP_CitibankFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
            Else
                ' When sTxt holds a field name, it replaces %1 in the LRS(35029) text ahead of the
                ' original message.
                Throw New vbbabel.Payment.PaymentException("Function: WriteHDP_CitibankFile" & vbCrLf & Replace(LRS(35029), "%1", sTxt) & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
            End If
        Finally
            ' Runs on success and on error, so the appended lines are flushed and the file is
            ' released either way.
            If Not t Is Nothing Then
                t.Close()
                'UPGRADE_NOTE: Object t may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                t = Nothing
            End If

            If Not fs Is Nothing Then
                'UPGRADE_NOTE: Object fs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                fs = Nothing
            End If

        End Try
        ' Reached only when no exception occurred, since the Catch always throws.
        WriteHDP_CitibankFile = True

    End Function

End Module
