' Rewrites payment and invoice fields in place for several customer-specific treatments, and
' merges or copies exported invoice files on disk. Each treatment walks the BabelFiles, Batches,
' Payments and Invoices collections with nested loops and reports success through its Boolean
' result. Some treatments recompute payment and batch control totals, or re-sort payments, after
' changing invoices, so those steps must come after the field rewrites. The file-copy routine
' works from a two-dimensional export array whose rows hold the target and source paths.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module TreatSpecial

    ''' <summary>
    ''' Splits a combined customer and invoice number held in Unique_Id into separate fields, then
    ''' sorts the payments in every file. When the handler catches an error, the result is never
    ''' assigned, so the function returns False.
    ''' </summary>
    Function TreatTalvaVel(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim sTmp As String

        On Error GoTo ERR_TreatTalvaVel

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        ' Customerno og Invoiceno is sent in as 6.8 digts in Unique_Id
                        sTmp = oInvoice.Unique_Id
                        If Not EmptyString(sTmp) Then
                            ' For Unique_Id "12345612345678", CustomerNo becomes "123456",
                            ' InvoiceNo "12345678" and Unique_Id "K.nr. 123456 F.nr. 12345678". A
                            ' shorter id only gives shorter parts, because Left and Mid do not
                            ' fail on short strings.
                            oInvoice.CustomerNo = Left(oInvoice.Unique_Id, 6)
                            oInvoice.InvoiceNo = Mid(oInvoice.Unique_Id, 7, 8)
                            ' And for easyer sorting, build a new Unique_Id som really sorts out the
                            ' correct invkoice order when more than 9 invoices are present
                            oInvoice.Unique_Id = "K.nr. " & Left(oInvoice.Unique_Id, 6) & " F.nr. " & Mid(oInvoice.Unique_Id, 7, 8)
                        End If
                    Next
                Next
            Next
        Next

        ' Sort payments customerwise
        For Each oBabelFile In oBabelFiles
            ' Payments are ordered by account, then payment date, then customer number. The
            ' criteria must be set before SortPayment is called.
            oBabelFile.SortCriteria1 = "VB_I_Account"
            oBabelFile.SortCriteria2 = "DATE_Payment"
            oBabelFile.SortCriteria3 = "I_CustomerNo"
            oBabelFile.SortPayment(False)
        Next oBabelFile

        TreatTalvaVel = True

        Exit Function

ERR_TreatTalvaVel:

    End Function

    ''' <summary>
    ''' Works only on payments whose E_Account starts with "0000". It reads a reference token from
    ''' each invoice's freetext, turns a valid token into a Unique_Id, sets PayCode "301" and drops
    ''' the "0000" from E_Account.
    ''' </summary>
    Function TreatTORNEVEL(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Check if we find unique_id on the line;
        Dim sTmp As String
        Dim vTmp As Object
        Dim sTmp2 As String
        Dim sAccount As String


        On Error GoTo ERR_TreatTORNEVEL


        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If Left(oPayment.E_Account, 4) = "0000" Then
                        ' The original account is kept so that every invoice strips the four
                        ' characters from the same value. Reading E_Account again after the first
                        ' rewrite would remove four more characters for each further invoice.
                        sAccount = oPayment.E_Account

                        For Each oInvoice In oPayment.Invoices
                            ' use freetext to find unique_id
                            sTmp = ""
                            ' All freetext lines are joined into one string before the token is
                            ' looked for, so a token that runs across lines is still found.
                            For Each oFreeText In oInvoice.Freetexts
                                sTmp = sTmp & oFreeText.Text
                            Next oFreeText

                            If Not EmptyString(sTmp) Then
                                ' remove all after first blank
                                If InStr(sTmp, " ") > 0 Then
                                    ' For "A123456 extra text" only "A123456" is kept.
                                    sTmp = Left(sTmp, InStr(sTmp, " ") - 1)
                                End If
                                If Not EmptyString(sTmp) And InStr("ABCDE", Left(sTmp, 1)) > 0 Then
                                    ' A leading letter A to E must be followed by numeric text. At
                                    ' most 15 characters after the letter are tested.
                                    vTmp = Mid$(sTmp, 2, 15)
                                    sTmp2 = ""
                                    If vbIsNumeric(vTmp, sTmp2) = True Then

                                        oPayment.PayCode = "301"

                                        Select Case Left(sTmp, 1)
                                            Case "A"
                                                ' The letter is replaced by a two-digit prefix. For
                                                ' example "A123456" becomes "01123456" and "C123456"
                                                ' becomes "71123456".
                                                oInvoice.Unique_Id = "01" & Mid(sTmp, 2)
                                            Case "B"
                                                oInvoice.Unique_Id = "04" & Mid(sTmp, 2)
                                            Case "C"
                                                oInvoice.Unique_Id = "71" & Mid(sTmp, 2)
                                            Case "D"
                                                oInvoice.Unique_Id = "73" & Mid(sTmp, 2)
                                            Case "E"
                                                oInvoice.Unique_Id = "75" & Mid(sTmp, 2)
                                        End Select

                                        ' Remove first 4 digits from E_Account
                                        oPayment.E_Account = Mid(sAccount, 5)
                                    End If
                                    End If
                                    ' Apart from the letter check, a token whose first 16
                                    ' characters are numeric gets "04" in front of the whole
                                    ' token. For example "1234567" becomes "041234567".
                                    vTmp = Mid$(sTmp, 1, 16)
                                    sTmp2 = ""
                                    If vbIsNumeric(vTmp, sTmp2) = True Then
                                        oPayment.PayCode = "301"

                                        oInvoice.Unique_Id = "04" & Mid(sTmp, 1)

                                        ' Remove first 4 digits from E_Account
                                        oPayment.E_Account = Mid(sAccount, 5)
                                    End If

                            End If
                        Next oInvoice

                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatTORNEVEL = True

        Exit Function

ERR_TreatTORNEVEL:

        TreatTORNEVEL = False

    End Function
    ''' <summary>
    ''' Returns True without reading or changing oBabelFiles.
    ''' </summary>
    Function TreatSG_ZalneNia(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        On Error GoTo ERR_TreatSG_ZalneNia
        TreatSG_ZalneNia = True

        Exit Function

ERR_TreatSG_ZalneNia:

    End Function
    ''' <summary>
    ''' Returns the transfer currency of the first payment with PayCode "710" whose first invoice
    ''' has the given customer number.
    ''' </summary>
    Private Function FindZalneNiaCurrency(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef sCustomerNo As String) As String

        Dim sTmp As String

        On Error GoTo ERR_FindZalneNiaCurrency

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.PayCode = "710" Then
                        If oPayment.Invoices.Item(1).CustomerNo = sCustomerNo Then
                            sTmp = oPayment.MON_TransferCurrency
                            ' Exit For leaves only the payment loop. The test below stops the
                            ' batch loop once a currency has been found.
                            Exit For
                        End If
                    End If
                Next oPayment
                If Not EmptyString(sTmp) Then
                    Exit For
                End If
            Next oBatch
        Next oBabelFile

        FindZalneNiaCurrency = sTmp

        Exit Function

ERR_FindZalneNiaCurrency:

        ' Any error, such as a matching payment without invoices, gives an empty currency.
        FindZalneNiaCurrency = ""

    End Function
    ''' <summary>
    ''' Builds VoucherNo from REF_Own for payments of import format 33. Any error is passed on to
    ''' the caller rather than returned as False.
    ''' </summary>
    Public Function TreatLANVORA(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim iPaycount As Integer
        Dim sTmp As String

        On Error GoTo ERR_TreatLANVORA
        'First format all the fields
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    iPaycount = 0
                    If oPayment.ImportFormat = 33 Then
                        ' REF_Own is read from its 14th character. The first 7 characters of that
                        ' part are kept as they are, and only the rest goes through
                        ' RemoveCharacters with "0".
                        sTmp = Mid$(oPayment.REF_Own, 14)
                        sTmp = Left$(sTmp, 7) & RemoveCharacters(Mid$(sTmp, 8), "0", False)
                        sTmp = Trim$(sTmp)
                        oPayment.VoucherNo = sTmp

                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatLANVORA = True

        Exit Function

ERR_TreatLANVORA:

        ' The error is re-raised to the caller with source "TreatLANVORA".
        Err.Raise(Err.Number, "TreatLANVORA", Err.Description)
        TreatLANVORA = False

    End Function

    ''' <summary>
    ''' Marks payments as Exported when they should not go further. For payments to the one fixed
    ''' account, it removes OCR invoices with 8-character ids, then rebuilds payment totals and
    ''' afterwards batch totals.
    ''' </summary>
    Public Function TreatTorreZaVisma(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim iBatchCount As Integer
        Dim iPaymentCount As Integer
        Dim bCamt As Boolean

        On Error GoTo ERR_TreatTorreZaOracle

        Dim bDeleteThis As Boolean
        bDeleteThis = False

        For Each oBabelFile In oBabelFiles
            iBatchCount = oBabelFile.Batches.Count
            ' Batches are reached by index, from the last to the first.
            For iBatchCount = iBatchCount To 1 Step -1
                oBatch = oBabelFile.Batches.Item(iBatchCount)
                ' must always have payments inside a batch
                If oBatch.Payments.Count > 0 Then
                    For Each oPayment In oBatch.Payments
                        bCamt = True
                        bDeleteThis = False
                        ' Payments to any other account are only flagged Exported. Their amounts
                        ' are still recalculated below.
                        If oPayment.I_Account <> "82000676000" Then
                            oPayment.Exported = True
                        Else
                            If IsOCR(oPayment.PayCode) Then
                                ' Counting down keeps the indexes not yet visited valid when
                                ' Invoices.Remove shifts the later items.
                                For iPaymentCount = oPayment.Invoices.Count To 1 Step -1
                                    If Len(oPayment.Invoices.Item(iPaymentCount).Unique_Id) = 8 Then
                                        bDeleteThis = True

                                        ' reject back, do not send to Visma
                                        oPayment.Invoices.Remove(iPaymentCount)
                                    Else
                                        ' If any invoice keeps an id that is not 8 characters
                                        ' long, the payment stays unexported. If every invoice was
                                        ' removed, or there were none, bCamt stays True and the
                                        ' payment is flagged Exported.
                                        bCamt = False
                                    End If
                                Next iPaymentCount
                                If bCamt Then
                                    oPayment.Exported = True
                                Else
                                    If bDeleteThis Then
                                    End If
                                End If
                            End If
                        End If
                        ' Wipe out control-amounts
                        oPayment.MON_InvoiceAmount = 0
                        oPayment.MON_TransferredAmount = 0
                        ' Zeroing first and then adding up from the invoices makes the payment
                        ' totals match the invoices left after the removals above.
                        oPayment.AddInvoiceAmountOnPayment()
                        oPayment.AddTransferredAmountOnPayment()
                    Next oPayment
                End If
            Next iBatchCount
        Next oBabelFile

        ' Batch totals are rebuilt from payment amounts, so this pass has to run after every
        ' payment total has been recalculated.
        For Each oBabelFile In oBabelFiles
            iBatchCount = oBabelFile.Batches.Count
            For iBatchCount = iBatchCount To 1 Step -1
                oBatch = oBabelFile.Batches.Item(iBatchCount)
                ' Wipe out control-amounts
                oBatch.MON_InvoiceAmount = 0
                oBatch.MON_TransferredAmount = 0
                oBatch.AddInvoiceAmountOnBatch()
                oBatch.AddTransferredAmountOnBatch()
            Next iBatchCount
        Next oBabelFile

        TreatTorreZaVisma = True

        Exit Function

ERR_TreatTorreZaOracle:

        TreatTorreZaVisma = False

    End Function

    ''' <summary>
    ''' Flags OCR payments whose invoices do not carry a 13-character KID by setting VB_ClientNo to
    ''' "3".
    ''' </summary>
    Public Function TreatTorreZaKID(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Force a check on KID
        On Error GoTo ERR_TreatTorreZaKID

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If IsOCR(oPayment.PayCode) Then
                        For Each oInvoice In oPayment.Invoices
                            ' Any single invoice is enough to flag the payment. An id of 8
                            ' characters or an empty id (length 0) both count.
                            If Not Len(oInvoice.Unique_Id) = 13 Then
                                ' Visma cannot handle these non-KID payments
                                ' Write them to a identifiable "wrong" file
                                oPayment.VB_ClientNo = "3"
                            End If
                        Next oInvoice
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatTorreZaKID = True

        Exit Function

ERR_TreatTorreZaKID:

        TreatTorreZaKID = False

    End Function

    Public Function TreatSGBOLS(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        On Error GoTo ERR_TreatSGBOLS
        ' Special for SGBols
        ' When there are negative agios on payment, the amount should be set to 0
        ' Check if payment- or invoice-amount is negative
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    ' Only the sign of the payment-level invoice amount is tested. Once it is
                    ' negative, every invoice amount and transferred amount is zeroed whatever its
                    ' own sign.
                    If oPayment.MON_InvoiceAmount < 0 Then
                        oPayment.MON_InvoiceAmount = 0
                        oPayment.MON_TransferredAmount = 0
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.MON_InvoiceAmount = 0
                            oInvoice.MON_TransferredAmount = 0
                        Next oInvoice
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatSGBOLS = True
        Exit Function
ERR_TreatSGBOLS:
        ' Return False leaves the function at once with False, as does assigning the result and
        ' exiting.
        Return False

    End Function

    ''' <summary>
    ''' Each column i of aExportArray describes one export, with row 3 as the target file and row 16
    ''' as the source file. A non-empty source is appended to an existing target or copied to a
    ''' missing one, and each step is logged when bLog is set.
    ''' </summary>
    Public Function TreatSGCopyFactoringFiles(ByRef aExportArray As Object, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef bSilent As Boolean) As Boolean
        Dim fs As New Scripting.FileSystemObject
        Dim aInFile As Scripting.TextStream
        Dim aOutFile As Scripting.TextStream
        Dim i As Short
        Dim sInString As String
        Dim bOutputTerm As Boolean
        Dim iRet As Short

        On Error GoTo ERR_TreatSGCopyFactoringFiles

        '-------------- Kopiere fakturafilene inn .. etterlyst 27.07.2010

        If Not Array_IsEmpty(aExportArray) Then

            ' The loop runs over the second dimension, one column per export entry.
            For i = 0 To UBound(aExportArray, 2) Step 1
                If bSilent Then
                    ' Left up to the last backslash gives the target folder with its trailing
                    ' separator, so "dir\sub\out.txt" becomes "dir\sub\". CheckFolder is told to
                    ' raise an error, which sends control to the handler below.
                    iRet = vb_Utils.CheckFolder(Left(aExportArray(3, i), InStrRev(aExportArray(3, i), "\")), vb_Utils.ErrorMessageType.Use_ERR_Raise, True, "TreatSGCopyFactoringFiles: Feil i eksportfolder", False, bSilent)
                Else
                    iRet = vb_Utils.CheckFolder(Left(aExportArray(3, i), InStrRev(aExportArray(3, i), "\")), vb_Utils.ErrorMessageType.Use_ERR_Raise, True, "TreatSGCopyFactoringFiles: Feil i eksportfolder", False, bSilent)
                End If

                If fs.FileExists(aExportArray(3, i)) Then
                    If fs.GetFile(aExportArray(16, i)).Size > 0 Then
                        aInFile = fs.OpenTextFile(aExportArray(3, i), Scripting.IOMode.ForReading, False)
                        sInString = aInFile.ReadAll
                        ' Only the last two characters are searched for LF, so targets ending in
                        ' either CRLF or LF count as terminated.
                        If InStr(VB.Right(sInString, 2), vbLf) = 0 Then
                            bOutputTerm = True
                        Else
                            bOutputTerm = False
                        End If
                        aInFile.Close()
                        aInFile = fs.OpenTextFile(aExportArray(16, i), Scripting.IOMode.ForReading, False)
                        aOutFile = fs.OpenTextFile(aExportArray(3, i), Scripting.IOMode.ForAppending, False)
                        If bOutputTerm Then
                            sInString = vbLf
                            ' Writes an LF followed by WriteLine's own line terminator, so the
                            ' appended lines start on a fresh line.
                            aOutFile.WriteLine(sInString)
                        End If

                        ' Copying line by line with WriteLine ends every copied line with the
                        ' stream's terminator, including a last source line that had none.
                        Do While Not aInFile.AtEndOfStream
                            sInString = aInFile.ReadLine
                            aOutFile.WriteLine(sInString)
                        Loop

                        aInFile.Close()
                        aInFile = Nothing
                        aOutFile.Close()
                        aOutFile = Nothing

                    End If
                Else
                    If fs.GetFile(aExportArray(16, i)).Size > 0 Then
                        ' Direct copy
                        fs.CopyFile(aExportArray(16, i), aExportArray(3, i), True)

                    End If
                End If

                If bLog Then
                    oBabelLog.Heading = "PelnoVik Information: "
                    ' Logged for every entry, including entries where the source was empty and
                    ' nothing was copied.
                    oBabelLog.AddLogEvent("Kopiert fra " & aExportArray(16, i) & " til " & aExportArray(3, i), 8)
                End If

            Next

        End If

        ' Streams are closed here as well as inside the loop, so they are closed on every normal
        ' exit.
        If Not aInFile Is Nothing Then
            aInFile.Close()
            aInFile = Nothing
        End If

        If Not aOutFile Is Nothing Then
            aOutFile.Close()
            aOutFile = Nothing
        End If

        If Not fs Is Nothing Then
            fs = Nothing
        End If
        TreatSGCopyFactoringFiles = True

        Exit Function

ERR_TreatSGCopyFactoringFiles:

        If Not aInFile Is Nothing Then
            aInFile.Close()
            aInFile = Nothing
        End If

        If Not aOutFile Is Nothing Then
            aOutFile.Close()
            aOutFile = Nothing
        End If

        If Not fs Is Nothing Then
            fs = Nothing
        End If

        oBabelLog.Heading = "PelnoVik Feil: "
        ' The message uses the current i, which names the entry that failed. This error entry is
        ' written even when bLog is False.
        oBabelLog.AddLogEvent("Feil i kopiering av fakturafiler: Forsøkte å kopiere fra" & aExportArray(16, i) & " til " & aExportArray(3, i) & vbCrLf & "Feilmelding: " & Err.Description, 2)
        TreatSGCopyFactoringFiles = False

    End Function

End Module
