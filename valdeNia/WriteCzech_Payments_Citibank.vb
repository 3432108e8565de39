' Appends payment records for a Czech import format to a text file, one record block per invoice.
' Each block is written as a tag line followed by one or more value lines and ends with a "-1"
' line. The single function walks the BabelFile, Batch, Payment and Invoice collections in three
' filtering passes that all use the same selection rule. Invoices of payments whose PayType is "I"
' get the foreign-transfer layout; every other PayType gets the domestic layout. A missing or
' malformed field raises an error, which the Catch block wraps in a Payment.PaymentException; the
' field label held in sOldReference adds detail to that message.
Option Compare Text
Option Strict Off
Option Explicit On

Module WriteCzech_Payments_Citibank

    ''' <summary>
    ''' Writes every qualifying invoice of the BabelFiles whose VB_FilenameInNo equals iFilenameInNo
    ''' and whose payments carry VB_FilenameOut_ID = iFormat_ID. When bMultiFiles is True, a payment
    ''' must also have I_Account = sI_Account and an own-reference suffix equal to sOwnRef. The
    ''' function returns True only when the loop finishes; any failure leaves through a thrown
    ''' PaymentException, never a False result. As side effects it sets Exported on written payments
    ''' and can shorten their E_Account.
    ''' </summary>
    Public Function WriteCzech_Payments_CitibankFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short) As Boolean

        'This function writes payments to the Czech payment file for Citibank Prague.

        Dim oFs As Scripting.FileSystemObject
        ' Opened in append mode, so repeated calls with the same sFilenameOut add to one file; the
        ' Finally block closes it on every exit path.
        Dim oFile As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        ' The three flags gate the three passes in turn: file level, batch level and payment
        ' level.
        Dim bExportoBabel As Boolean
        Dim bExportBatch As Boolean
        Dim bExportPayment As Boolean
        ' Holds the text after the first "&?" in REF_Own, compared with sOwnRef when bMultiFiles
        ' is True.
        Dim sPaymentOwnRef As String
        Dim bFileFromBank As Boolean
        Dim bPaymentExported As Boolean
        ' Label of the field being checked when an Err.Raise(1, ...) fires; the Catch block uses
        ' it to add detail. It is cleared after each invoice block, so a later error of another
        ' kind does not pick up a stale label.
        Dim sOldReference As String
        ' Scratch text reused for dates, the account part before a dash, error messages and
        ' free-text accumulation; each use clears or overwrites it first.
        Dim sTempText As String
        ' Counts the value lines already written in the free-text and name/address blocks, so the
        ' fill loops know how many blank lines keep those blocks at four lines.
        Dim iCounter As Short

        ' In VB.NET, Err.Raise throws an exception, so every validation failure below jumps
        ' straight to the Catch block and nothing more is written for that invoice.
        Try

            'Initialize a FileSystemObject object
            oFs = New Scripting.FileSystemObject

            'Open the file for output
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' First pass: decides per BabelFile whether it contains at least one payment that
            ' passes the selection rule, so unrelated files are skipped entirely.
            For Each oBabel In oBabelFiles
                ' Only input files whose number matches iFilenameInNo are considered; all other
                ' BabelFiles are ignored.
                If oBabel.VB_FilenameInNo = iFilenameInNo Then
                    ' Reset for each BabelFile, so a match in an earlier file does not select this
                    ' one.
                    bExportoBabel = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' Selection rule, part one: the payment must be routed to this output
                            ' format.
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                                ' Added 22.04.08 - New code check existing sending account, if multiaccounts;
                                '----------------
                                If Not bMultiFiles Then
                                    ' Without multi-file splitting, the format match alone selects
                                    ' the file.
                                    bExportoBabel = True
                                Else
                                    ' With multi-file splitting, the debit account must equal
                                    ' sI_Account as well.
                                    If oPayment.I_Account = sI_Account Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' Takes everything after the first "&?" marker. For
                                            ' REF_Own "ABC&?XY", Len is 7 and InStr returns 4, so
                                            ' Right keeps 7 - 4 - 1 = 2 characters, giving "XY".
                                            sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            ' Without the marker the suffix is empty, so such a
                                            ' payment matches only when sOwnRef has zero length.
                                            sPaymentOwnRef = ""
                                        End If
                                        ' Option Compare Text makes this equality check
                                        ' case-insensitive, so "xy" matches "XY".
                                        If sPaymentOwnRef = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If
                            End If
                            ' One matching payment is enough to select the file; the exits stop
                            ' the scan early.
                            If bExportoBabel Then Exit For
                        Next oPayment
                        If bExportoBabel Then Exit For
                    Next oBatch

                    ' Second pass: the batches of a selected file are checked one by one for a
                    ' matching payment.
                    If bExportoBabel Then
                        bFileFromBank = oBabel.FileFromBank
                        For Each oBatch In oBabel.Batches
                            ' Reset for each batch, so one batch's match does not carry over to
                            ' the next.
                            bExportBatch = False
                            For Each oPayment In oBatch.Payments

                                ' This is the same rule as in the first pass; the three copies
                                ' must stay identical, or a file or batch could be selected while
                                ' none of its payments is written.
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                                    'Added 22.04.08 - New code check existing sending account, if multiaccounts;
                                    'Is this a payment to be exported?
                                    '----------------
                                    If Not bMultiFiles Then
                                        bExportBatch = True
                                        ' Leaves the payment scan at the first match, because only
                                        ' the batch flag is needed here.
                                        Exit For
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sPaymentOwnRef = ""
                                            End If
                                            If sPaymentOwnRef = sOwnRef Then
                                                bExportBatch = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            Next oPayment

                            ' Third pass: within a selected batch, each payment is tested again
                            ' and only matching payments are written.
                            If bExportBatch Then
                                For Each oPayment In oBatch.Payments
                                    ' Reset per payment, so payments of the same batch that fail
                                    ' the rule are skipped.
                                    bExportPayment = False

                                    ' Third copy of the selection rule; this one decides which
                                    ' payments actually reach the file.
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                                        ' Added 22.04.08 - New code check existing sending account, if multiaccounts;
                                        '----------------
                                        If Not bMultiFiles Then
                                            bExportPayment = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sPaymentOwnRef = ""
                                                End If
                                                If sPaymentOwnRef = sOwnRef Then
                                                    bExportPayment = True
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Each invoice gets its own complete record block. A payment
                                    ' with three invoices therefore yields three blocks, each
                                    ' repeating the payment-level fields with that invoice's
                                    ' amount, number, code and free text.
                                    If bExportPayment Then
                                        For Each oInvoice In oPayment.Invoices
                                            bPaymentExported = False

                                            ' PayType "I" (or "i", because of Option Compare Text)
                                            ' takes the foreign-transfer layout in the Else part.
                                            ' Every other value takes this domestic layout, which
                                            ' starts with fixed tags 0 to 1 carrying the literal
                                            ' currency and then the invoice amount.
                                            If oPayment.PayType <> "I" Then

                                                'First record
                                                oFile.WriteLine("0")

                                                'Second record currency
                                                oFile.WriteLine("CZK")

                                                'Third Record
                                                oFile.WriteLine("1")

                                                'Fourth record
                                                'InvoiceAmount
                                                oFile.WriteLine(Left(Trim(Str(oInvoice.MON_InvoiceAmount)), Math.Max(Len(Trim(Str(oInvoice.MON_InvoiceAmount))) - 2, 0)) & "." & Right("0" & Trim(Str(oInvoice.MON_InvoiceAmount)), 2))

                                                'Sixth record
                                                oFile.WriteLine("2")

                                                'date due
                                                sTempText = oPayment.DATE_Payment
                                                ' DATE_Payment is read as eight characters,
                                                ' year-month-day. Day (characters 7-8), month (5-6)
                                                ' and the two-digit year (3-4) are rearranged to
                                                ' DD/MM/YY. The sentinel value compared here is
                                                ' rejected in the domestic layout instead of being
                                                ' replaced.
                                                If sTempText <> "19900101" Then
                                                    oFile.WriteLine(Right(sTempText, 2) & "/" & Mid(sTempText, 5, 2) & "/" & Mid(sTempText, 3, 2))
                                                Else
                                                    ' The label is set before raising, so the Catch
                                                    ' block can say which field was missing.
                                                    sOldReference = "book date"
                                                    ' Everything already written for this invoice stays
                                                    ' in the file, because the Finally block only closes
                                                    ' the stream.
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                'First record for BETGL
                                                If Len(oPayment.REF_Own) > 0 Then
                                                    ' Lengths up to 10 are written as is; longer values
                                                    ' lose everything after the tenth character.
                                                    If Len(oPayment.REF_Own) < 11 Then
                                                        oFile.WriteLine("3")
                                                        oFile.WriteLine(oPayment.REF_Own)
                                                    Else
                                                        oFile.WriteLine("3")
                                                        oFile.WriteLine(Left(oPayment.REF_Own, 10))
                                                    End If
                                                Else
                                                    sOldReference = "document number (payment_REF_Own)"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                'Second record for BETGL
                                                If Len(oPayment.I_Account) > 0 Then
                                                    ' The debit account must pass IsNumeric and be
                                                    ' exactly 10 characters long. Accounts that are too
                                                    ' long, too short or not numeric each raise their
                                                    ' own error number with the same detail lines.
                                                    If IsNumeric(oPayment.I_Account) Then
                                                        If Len(oPayment.I_Account) = 10 Then
                                                            oFile.WriteLine("4")
                                                            oFile.WriteLine(oPayment.I_Account)
                                                        Else

                                                            'XOKNET-641 Error message when A/N base is too long.
                                                            ' 22.04.2015  - changed seriously
                                                            If Len(oPayment.I_Account) > 10 Then
                                                                ' Each detailed message is the text LRS returns for
                                                                ' the error number, followed by the input file name,
                                                                ' debit account, own reference, invoice amount,
                                                                ' beneficiary account and name.
                                                                sTempText = LRS(35035) ' Not supported lenght...
                                                                sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                                sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                                sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                                sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                                sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                                sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                                Err.Raise(35035, , sTempText)
                                                            Else
                                                                ' Accounts that are numeric but shorter than 10
                                                                ' characters end here.
                                                                sTempText = LRS(35036) ' Not supported lenght...
                                                                sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                                sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                                sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                                sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                                sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                                sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                                Err.Raise(35036, , sTempText)
                                                            End If
                                                        End If
                                                    Else
                                                        ' A non-numeric debit account ends here, whatever
                                                        ' its length.
                                                        sTempText = LRS(35034)
                                                        sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                        sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                        sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                        sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                        Err.Raise(35034, , sTempText)
                                                    End If
                                                Else
                                                    ' An empty debit account gets the generic error with
                                                    ' a label, not a detailed message.
                                                    sOldReference = "debit account"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                'Third & fourth record for BETGL
                                                If Len(oPayment.E_AccountPrefix) = 4 And IsNumeric(oPayment.E_AccountPrefix) Then
                                                    oFile.WriteLine("10")
                                                    oFile.WriteLine(oPayment.E_AccountPrefix)
                                                Else
                                                    sTempText = LRS(35037, oPayment.E_AccountPrefix)
                                                    sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                    sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                    sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                    sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                    sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                    sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                    Err.Raise(35037, , sTempText)
                                                End If

                                                ' Cleared so that tag 12 below is written only when
                                                ' the beneficiary account really contained a dash
                                                ' with text before it.
                                                sTempText = ""
                                                If Len(oPayment.E_Account) > 0 Then
                                                    ' Splits at the first dash. For "123-4567890",
                                                    ' sTempText becomes "123" and E_Account becomes
                                                    ' "4567890". The assignment changes the Payment
                                                    ' object itself, so later invoices of this payment,
                                                    ' and any later reader of E_Account, see the value
                                                    ' after the dash.
                                                    If InStr(oPayment.E_Account, "-") > 0 Then
                                                        sTempText = Left(oPayment.E_Account, InStr(oPayment.E_Account, "-") - 1)
                                                        oPayment.E_Account = Mid(oPayment.E_Account, InStr(oPayment.E_Account, "-") + 1)
                                                    End If
                                                    ' After the split, the account must be numeric and
                                                    ' at most 10 characters long; the "10" passed to LRS
                                                    ' below matches this limit.
                                                    If Len(oPayment.E_Account) < 11 And IsNumeric(oPayment.E_Account) Then
                                                        oFile.WriteLine("11")
                                                        oFile.WriteLine(oPayment.E_Account)
                                                    Else
                                                        sTempText = LRS(35041, oPayment.E_Account, "10")
                                                        sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                        sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                        sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                        sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                        Err.Raise(35041, , sTempText)
                                                    End If
                                                Else
                                                    ' An empty beneficiary account stops the export with
                                                    ' a labelled generic error.
                                                    sOldReference = "credit A/N base"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                ' Tag 12 carries the part before the dash and is
                                                ' written after tag 11, only when that part is not
                                                ' empty.
                                                If Len(sTempText) > 0 Then
                                                    oFile.WriteLine("12")
                                                    oFile.WriteLine(sTempText)
                                                End If

                                                'Sixth record
                                                If Len(oPayment.E_AccountSuffix) > 0 And IsNumeric(oPayment.E_AccountSuffix) Then
                                                    If Len(oPayment.E_AccountSuffix) < 11 Then
                                                        oFile.WriteLine("13")
                                                        oFile.WriteLine(oPayment.E_AccountSuffix)
                                                    Else
                                                        oFile.WriteLine("13")
                                                        oFile.WriteLine(Left(oPayment.E_AccountSuffix, 10))
                                                    End If
                                                End If

                                                'Seventh record for BETGL
                                                If Len(oInvoice.InvoiceNo) > 0 And IsNumeric(oInvoice.InvoiceNo) Then
                                                    If Len(oInvoice.InvoiceNo) < 11 Then
                                                        oFile.WriteLine("14")
                                                        oFile.WriteLine(oInvoice.InvoiceNo)
                                                    Else
                                                        oFile.WriteLine("14")
                                                        oFile.WriteLine(Left(oInvoice.InvoiceNo, 10))
                                                    End If
                                                End If

                                                'Eight record
                                                If Len(oPayment.E_Name) > 0 Then
                                                    oFile.WriteLine("15")
                                                    If Len(oPayment.E_Name) < 21 Then
                                                        oFile.WriteLine(oPayment.E_Name)
                                                    Else
                                                        oFile.WriteLine(Left(oPayment.E_Name, 20))
                                                    End If
                                                End If

                                                'Ninth record
                                                oFile.WriteLine("16")
                                                ' Tag 16 always carries this fixed value, whatever
                                                ' the payment holds.
                                                oFile.WriteLine("11")

                                                'Tenth record
                                                If Len(oInvoice.STATEBANK_Code) > 0 Then
                                                    If IsNumeric(oInvoice.STATEBANK_Code) And Len(oInvoice.STATEBANK_Code) < 11 Then
                                                        oFile.WriteLine("17")
                                                        oFile.WriteLine(oInvoice.STATEBANK_Code)
                                                    Else
                                                        sTempText = LRS(35039, oPayment.E_AccountPrefix)
                                                        sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                        sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                        sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                        sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                        Err.Raise(35039, , sTempText)
                                                    End If
                                                Else
                                                    sOldReference = "K-Symbol"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                ' 28.10.2016
                                                ' changed all E-TEXT to hold max 140 characters.
                                                If Len(oPayment.REF_Own) > 0 Then
                                                    ' Tag 18 always gets exactly four value lines of up
                                                    ' to 35 characters each, padded with empty lines.
                                                    ' For an 80-character reference, the lines are
                                                    ' characters 1-35, 36-70, 71-80 and an empty line.
                                                    If Len(oPayment.REF_Own) < 36 Then
                                                        oFile.WriteLine("18")
                                                        oFile.WriteLine(oPayment.REF_Own)
                                                        oFile.WriteLine("")
                                                        oFile.WriteLine("")
                                                        oFile.WriteLine("")
                                                    ElseIf Len(oPayment.REF_Own) < 71 Then
                                                        oFile.WriteLine("18")
                                                        oFile.WriteLine(Left(oPayment.REF_Own, 35))
                                                        oFile.WriteLine(Mid(oPayment.REF_Own, 36))
                                                        oFile.WriteLine("")
                                                        oFile.WriteLine("")
                                                    ElseIf Len(oPayment.REF_Own) < 106 Then
                                                        oFile.WriteLine("18")
                                                        oFile.WriteLine(Left(oPayment.REF_Own, 35))
                                                        oFile.WriteLine(Mid(oPayment.REF_Own, 36, 35))
                                                        oFile.WriteLine(Mid(oPayment.REF_Own, 71))
                                                        oFile.WriteLine("")
                                                    ElseIf Len(oPayment.REF_Own) < 141 Then
                                                        oFile.WriteLine("18")
                                                        oFile.WriteLine(Left(oPayment.REF_Own, 35))
                                                        oFile.WriteLine(Mid(oPayment.REF_Own, 36, 35))
                                                        oFile.WriteLine(Mid(oPayment.REF_Own, 71, 35))
                                                        oFile.WriteLine(Mid(oPayment.REF_Own, 106))
                                                    Else
                                                        ' References over 140 characters cannot fit in four
                                                        ' lines, so the export stops. sOldReference is empty
                                                        ' here, so the Catch block adds only the exception
                                                        ' text.
                                                        Err.Raise(1, "vbBabel", "The debit identification is to long. Maximium length is 140 characters.")
                                                    End If
                                                End If

                                                'Eleventh record
                                                If oInvoice.Freetexts.Count > 0 Then
                                                    oFile.WriteLine("20")
                                                    'Collect the freetext to one string
                                                    iCounter = 0
                                                    sTempText = ""
                                                    For Each oFreeText In oInvoice.Freetexts
                                                        sTempText = sTempText & Trim(oFreeText.Text)
                                                        If Len(sTempText) < 36 Then
                                                            oFile.WriteLine(sTempText)
                                                            iCounter = iCounter + 1
                                                            sTempText = ""
                                                        Else
                                                            oFile.WriteLine(Left(sTempText, 35))
                                                            iCounter = iCounter + 1
                                                            sTempText = Mid(sTempText, 36)
                                                        End If
                                                        ' Stops after four lines; free text that remains
                                                        ' unread or uncarried at this point is not written.
                                                        If iCounter = 4 Then Exit For
                                                    Next oFreeText

                                                    'Fill the rest of the array
                                                    For iCounter = iCounter To 3
                                                        If Len(sTempText) > 0 Then
                                                            If Len(sTempText) < 36 Then
                                                                oFile.WriteLine(sTempText)
                                                                sTempText = ""
                                                            Else
                                                                oFile.WriteLine(Left(sTempText, 35))
                                                                sTempText = Mid(sTempText, 36)
                                                            End If
                                                        Else
                                                            oFile.WriteLine("")
                                                        End If
                                                    Next iCounter
                                                End If
                                                ' Cleared at the end of every block so the next
                                                ' invoice starts without a label.
                                                sOldReference = ""
                                                ' "-1" ends the record block of this invoice in both
                                                ' layouts.
                                                oFile.WriteLine("-1")

                                            Else
                                                'Second payment type CZTT
                                                'Record type and name of bank

                                                oFile.WriteLine("0")
                                                ' The foreign layout opens with tag 0 carrying this
                                                ' fixed bank line and tag 1 carrying the fixed value
                                                ' "TT".
                                                oFile.WriteLine("CITIBANK PRAGUE")

                                                'First 1 record
                                                oFile.WriteLine("1")
                                                oFile.WriteLine("TT")

                                                'First record = 3
                                                If Len(oInvoice.REF_Own) > 0 Then
                                                    oFile.WriteLine("3")
                                                    oFile.WriteLine(Left(oInvoice.REF_Own, 16))
                                                ElseIf Len(oPayment.REF_Own) > 0 Then
                                                    oFile.WriteLine("3")
                                                    oFile.WriteLine(Left(oPayment.REF_Own, 16))
                                                Else
                                                    oFile.WriteLine("3")
                                                    oFile.WriteLine("X")
                                                End If

                                                'Second record currency
                                                oFile.WriteLine("4")
                                                ' Unlike the domestic layout's fixed currency, this
                                                ' one writes the payment's transfer currency as is.
                                                oFile.WriteLine(oPayment.MON_TransferCurrency)

                                                'Third record
                                                'InvoiceAmount
                                                oFile.WriteLine("5")
                                                ' The amount is treated as hundredths: its digits
                                                ' get a decimal point before the last two. 12345
                                                ' becomes "123" & "." & "45" = "123.45". 5 becomes
                                                ' "" & "." & "05" = ".05", because Math.Max keeps
                                                ' the Left length from going below zero.
                                                oFile.WriteLine(Left(Trim(Str(oInvoice.MON_InvoiceAmount)), Math.Max(Len(Trim(Str(oInvoice.MON_InvoiceAmount))) - 2, 0)) & "." & Right("0" & Trim(Str(oInvoice.MON_InvoiceAmount)), 2))

                                                'Fourth record
                                                'Payment date
                                                oFile.WriteLine("6")
                                                sTempText = oPayment.DATE_Payment
                                                ' A usable payment date must differ from the
                                                ' sentinel and lie after the current moment. Past
                                                ' dates, the sentinel and today's date (StringToDate
                                                ' is compared with Now, which includes the time) are
                                                ' all replaced by today.
                                                If sTempText <> "19900101" And StringToDate(sTempText) > Now Then
                                                    oFile.WriteLine(Right(sTempText, 2) & "/" & Mid(sTempText, 5, 2) & "/" & Mid(sTempText, 3, 2))
                                                Else
                                                    ' Today's date is written as DD/MM/YY, with day and
                                                    ' month padded to two digits and the last two digits
                                                    ' of the year.
                                                    oFile.WriteLine(Right("0" & Trim(Str(Day(Now))), 2) & "/" & Right("0" & Trim(Str(Month(Now))), 2) & "/" & Right(Str(Year(Now)), 2))
                                                End If

                                                'Sixth record - debit account number
                                                If Len(oPayment.I_Account) > 0 Then
                                                    ' The debit account rule is the same as in the
                                                    ' domestic layout: numeric and exactly 10 characters
                                                    ' long, with separate errors for too long, too short
                                                    ' and non-numeric.
                                                    If IsNumeric(oPayment.I_Account) Then
                                                        If Len(oPayment.I_Account) = 10 Then
                                                            oFile.WriteLine("7")
                                                            oFile.WriteLine(oPayment.I_Account)
                                                        Else

                                                            'XOKNET-641 Error message when A/N base is too long.
                                                            ' 22.04.2015  - changed seriously
                                                            If Len(oPayment.I_Account) > 10 Then
                                                                sTempText = LRS(35035) ' Not supported lenght...
                                                                sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                                sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                                sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                                sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                                sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                                sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                                Err.Raise(35035, , sTempText)
                                                            Else
                                                                sTempText = LRS(35036) ' Not supported lenght...
                                                                sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                                sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                                sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                                sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                                sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                                sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                                Err.Raise(35036, , sTempText)
                                                            End If
                                                        End If
                                                    Else
                                                        sTempText = LRS(35034)
                                                        sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                        sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                        sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                        sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                        Err.Raise(35034, , sTempText)
                                                    End If
                                                Else
                                                    ' An empty debit account raises the labelled generic
                                                    ' error here as well.
                                                    sOldReference = "Debit account"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                'Seventh record - beneficiary account
                                                If Len(oPayment.E_Account) > 0 Then
                                                    If Len(oPayment.E_Account) < 35 Then
                                                        oFile.WriteLine("8")
                                                        oFile.WriteLine(oPayment.E_Account)
                                                    Else
                                                        'XOKNET-742 Error msg
                                                        sTempText = LRS(35041, oPayment.E_Account, "34")
                                                        sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                        sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                        sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                        sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                        Err.Raise(35041, , sTempText)
                                                    End If
                                                Else
                                                    sOldReference = "Beneficiary account"
                                                    Err.Raise(1, , "Unexpected error during export.")
                                                End If

                                                'Eight record
                                                iCounter = 0

                                                oFile.WriteLine("9")

                                                If Trim(oPayment.E_Name) <> "" Then
                                                    iCounter = iCounter + 1
                                                    oFile.WriteLine(oPayment.E_Name)
                                                End If
                                                If Trim(oPayment.E_Adr1) <> "" Then
                                                    iCounter = iCounter + 1
                                                    oFile.WriteLine(oPayment.E_Adr1)
                                                End If

                                                If Trim(oPayment.E_Adr2) <> "" Then
                                                    iCounter = iCounter + 1
                                                    oFile.WriteLine(oPayment.E_Adr2)
                                                End If

                                                ' The city line is written when either the trimmed
                                                ' city or the untrimmed country code is non-empty;
                                                ' both go on the same line, separated by a space.
                                                If Trim(oPayment.E_City) <> "" Or oPayment.E_CountryCode <> "" Then
                                                    iCounter = iCounter + 1
                                                    oFile.WriteLine(oPayment.E_City & " " & oPayment.E_CountryCode)
                                                End If

                                                'Fill the rest of the array
                                                For iCounter = iCounter + 1 To 4
                                                    oFile.WriteLine("")
                                                Next iCounter

                                                'Nineth record
                                                oFile.WriteLine("10")

                                                ' Tag 10 always gets exactly four lines. The first
                                                ' is the SWIFT code if present, else the branch
                                                ' number, else the bank name; in the first two
                                                ' cases, name, address 1 and address 3 follow.
                                                If Len(oPayment.BANK_SWIFTCode) > 0 Then
                                                    oFile.WriteLine(oPayment.BANK_SWIFTCode)
                                                    oFile.WriteLine(oPayment.BANK_Name)
                                                    oFile.WriteLine(oPayment.BANK_Adr1)
                                                    oFile.WriteLine(oPayment.BANK_Adr3)
                                                ElseIf Len(oPayment.BANK_BranchNo) > 0 Then
                                                    oFile.WriteLine(oPayment.BANK_BranchNo)
                                                    oFile.WriteLine(oPayment.BANK_Name)
                                                    oFile.WriteLine(oPayment.BANK_Adr1)
                                                    oFile.WriteLine(oPayment.BANK_Adr3)
                                                Else
                                                    oFile.WriteLine(oPayment.BANK_Name)
                                                    oFile.WriteLine(oPayment.BANK_Adr1)
                                                    oFile.WriteLine(oPayment.BANK_Adr2)
                                                    oFile.WriteLine(oPayment.BANK_Adr3)
                                                End If

                                                'Tenth record
                                                oFile.WriteLine("11")
                                                ' Tags 11, 12 and 14 carry fixed values that do not
                                                ' depend on the payment.
                                                oFile.WriteLine("N")

                                                'Eleventh record
                                                oFile.WriteLine("12")
                                                oFile.WriteLine("")

                                                'Twelfth record
                                                oFile.WriteLine("13")
                                                ' Charge code: OUR when MON_ChargeMeAbroad is True,
                                                ' otherwise BEN.
                                                If oPayment.MON_ChargeMeAbroad = True Then
                                                    oFile.WriteLine("OUR")
                                                Else
                                                    oFile.WriteLine("BEN")
                                                End If

                                                'Thirteeth record
                                                oFile.WriteLine("14")
                                                oFile.WriteLine("")

                                                'Fourteenth record
                                                oFile.WriteLine("15")
                                                ' Notification type maps PHONE to "2", TELEX to "3"
                                                ' and anything else, including empty, to "0"; Option
                                                ' Compare Text makes the match case-insensitive.
                                                If oPayment.NOTI_NotificationType = "PHONE" Then
                                                    oFile.WriteLine("2")
                                                ElseIf oPayment.NOTI_NotificationType = "TELEX" Then
                                                    oFile.WriteLine("3")
                                                Else
                                                    oFile.WriteLine("0")
                                                End If

                                                'First & second record
                                                If oInvoice.Freetexts.Count > 0 Then
                                                    sTempText = ""

                                                    For Each oFreeText In oInvoice.Freetexts
                                                        'Collect the freetext to one string
                                                        sTempText = sTempText & Trim(oFreeText.Text)
                                                    Next oFreeText

                                                    oFile.WriteLine("16")
                                                    oFile.WriteLine(Left(sTempText, 35))
                                                    ' Mid from a position past the end returns an empty
                                                    ' string, so short texts leave the later tags empty.
                                                    sTempText = Mid(sTempText, 36)

                                                    oFile.WriteLine("17")
                                                    oFile.WriteLine(Left(sTempText, 35))
                                                    sTempText = Mid(sTempText, 36)

                                                    oFile.WriteLine("18")
                                                    oFile.WriteLine(Left(sTempText, 35))
                                                    sTempText = Mid(sTempText, 36)

                                                    oFile.WriteLine("19")
                                                    oFile.WriteLine(Left(sTempText, 35))
                                                Else

                                                    ' Without free text, tags 16 to 19 are still
                                                    ' written, each with an empty value.
                                                    oFile.WriteLine("16")
                                                    oFile.WriteLine("")

                                                    oFile.WriteLine("17")
                                                    oFile.WriteLine("")

                                                    oFile.WriteLine("18")
                                                    oFile.WriteLine("")

                                                    oFile.WriteLine("19")
                                                    oFile.WriteLine("")

                                                End If

                                                'First record for BETGL
                                                If Len(oInvoice.STATEBANK_Code) > 0 Then
                                                    ' STATEBANK_Code is mandatory in this layout too,
                                                    ' with the same numeric, 10-character limit, but it
                                                    ' is written under tag 20.
                                                    If IsNumeric(oInvoice.STATEBANK_Code) And Len(oInvoice.STATEBANK_Code) < 11 Then
                                                        oFile.WriteLine("20")
                                                        oFile.WriteLine(oInvoice.STATEBANK_Code)
                                                    Else
                                                        sTempText = LRS(35039, oPayment.E_AccountPrefix)
                                                        sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                                                        sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                                                        sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                                                        sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                                                        sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name
                                                        Err.Raise(35039, , sTempText)
                                                    End If
                                                Else
                                                    ' The message text itself names the field, in
                                                    ' addition to the label passed through
                                                    ' sOldReference.
                                                    sOldReference = "K-Symbol"
                                                    Err.Raise(1, , "Unexpected error during export. (K-Symbol)") 'XNET 07.02.2013 - added '(K-Symbol)' to discover which K-Symbol that causes the error
                                                End If
                                                ' Clears the label and closes the block the same way
                                                ' as the domestic branch.
                                                sOldReference = ""
                                                oFile.WriteLine("-1")

                                            End If
                                            ' Set once per written invoice block. A payment with
                                            ' no invoices is never marked Exported, and payments
                                            ' written before a later error stay marked.
                                            oPayment.Exported = True

                                        Next oInvoice

                                    End If
                                Next oPayment
                            End If
                        Next oBatch
                    End If
                End If
            Next oBabel

        Catch exCritical As Exception
            ' The detailed message is built only for the labelled generic errors. It uses the
            ' BabelFile, payment and invoice the loops held when the exception was thrown, so it
            ' points at the failing invoice.
            If Len(sOldReference) > 0 Then
                sTempText = LRS(35029, sOldReference)
                sTempText = sTempText & vbCrLf & vbCrLf & LRS(35001, "") & oBabel.FilenameIn
                sTempText = sTempText & vbCrLf & LRS(35030) & oPayment.I_Account
                sTempText = sTempText & vbCrLf & LRS(35032) & oPayment.REF_Own
                sTempText = sTempText & vbCrLf & LRS(35002, "") & CStr(oInvoice.MON_InvoiceAmount)
                sTempText = sTempText & vbCrLf & LRS(35031) & oPayment.E_Account
                sTempText = sTempText & vbCrLf & LRS(35003, "") & oPayment.E_Name

                sTempText = sTempText & vbCrLf & vbCrLf & LRS(10015) ' Please send us your...
                ' This Throw leaves the Catch block, so the plain Throw below runs only when no
                ' label was set.
                Throw New Payment.PaymentException("Function: WriteCzech_Payments_CitibankFile" & vbCrLf & exCritical.Message & vbCrLf & sTempText, exCritical, oPayment, "", sFilenameOut)
            End If
            ' Errors without a label, including the detailed validation errors whose text already
            ' carries the details, are wrapped with the function name and the original message.
            Throw New Payment.PaymentException("Function: WriteCzech_Payments_CitibankFile" & vbCrLf & exCritical.Message, exCritical, oPayment, "", sFilenameOut)
        Finally
            ' Close the file
            If oFile IsNot Nothing Then
                ' Runs on success and on failure, so the appended lines are flushed and the file
                ' is released either way.
                oFile.Close()
                oFile = Nothing
            End If

            ' release oFs
            If oFs IsNot Nothing Then
                ' Dropping the reference is all that is done for the FileSystemObject; it has no
                ' Close call here.
                oFs = Nothing
            End If

        End Try
        ' Reached only when the whole loop completed, because the Catch block always throws.
        WriteCzech_Payments_CitibankFile = True

    End Function

End Module
