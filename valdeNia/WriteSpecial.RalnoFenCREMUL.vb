' Appends RalnoFen CREMUL records for selected payments to sFilenameOut. Payments are filtered at
' file, batch and payment level on format ID and cancel state, and in multi-file mode also on
' client number and the own-reference part of REF_Own. For each exported payment, an invoice list
' that looks like split freetext is first merged into its first invoice. Each invoice then yields
' a type 1 record, a type 2 record, extra type 2 records for matched invoice numbers, and type 3
' records that carry its freetext in 350-character slices. Two counters run across the whole call:
' one numbers exported payments for the shared stamp, the other numbers every written line.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecial
    ''' <summary>
    ''' Returns True when every selected payment has been written. Any exception is rethrown as a
    ''' PaymentException after Finally closes the file, so lines written before a failure stay in
    ''' the file.
    ''' </summary>
    Public Function WriteRalnoFen_CREMUL(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef sOwnRef As String, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef sSpecial As String) As Boolean

        Dim sLine As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFreetext2 As Freetext
        Dim sClearText As String
        Dim bWriteRecord As Boolean
        Dim bExportoBabel As Boolean
        Dim bExportTotalBatch, bExportBabelFile, lEvdarelInvoiceNo As Boolean
        Dim sOwnRefToCompare As String
        Dim sREF_Own As String
        Dim sFirstParts As String
        Dim nCounter As Double
        Dim nRESTCounter As Integer
        Dim sAmount As String
        Dim bDueDate As Boolean
        Dim sClientNoInUse As String
        Dim sInvFreetext As String
        Dim sMessage As String
        Dim nPos As Integer
        Dim sFreetext As String
        Dim i As Integer
        Dim sEvdarel As String
        Dim sRESTInfo As String
        Dim sSpecialTag As String
        Dim nAvtaleGiroID As Integer
        Dim bExported As Boolean
        Dim sUnique_Id As String
        Dim bEvdarel As Boolean
        Dim bAddInvoice As Boolean
        Dim bWasEvdarel As Boolean
        Dim nMON_InvoiceAmount As Double
        Dim bSetExportedOnPayment As Boolean
        Dim bOCRPayment As Boolean
        Dim bHasBeenExported As Boolean


        Try

            bExported = True

            ' nRESTCounter counts exported payments and nCounter counts written records; neither
            ' is reset per file or batch, so numbering runs through every BabelFile of this call.
            nRESTCounter = 0
            nCounter = 0
            sEvdarel = ""
            sSpecialTag = ""

            oFs = New Scripting.FileSystemObject
            ' ForAppending with create set to True keeps any existing content of sFilenameOut and
            ' creates the file if it is absent, so repeated calls add to the same file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            For Each oBabelFile In oBabelFiles
                ' First pass: scans the file only to learn whether any payment in it qualifies, so
                ' files without one are skipped whole; the same test is repeated per batch and per
                ' payment below.
                bExportBabelFile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' A payment qualifies when its VB_FilenameOut_ID equals iFormat_ID and it
                        ' is not cancelled; with bMultiFiles False that is enough, otherwise
                        ' client number and own reference must match too.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not oPayment.Cancel Then
                                If bMultiFiles = False Then
                                    'Export all payments in batch
                                    bExportBabelFile = True
                                Else
                                    ' Option Compare Text is on, so this comparison is
                                    ' case-insensitive. So are the reference, "EVDAREL" and InStr
                                    ' comparisons below.
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        ' Split sRef_Own into OwnRef and BankRef
                                        '----------------------------------------
                                        'sRef_Own can have 3 formats:
                                        '   1 - only OwnRef
                                        '   2 - BANKREF&?OWNREF
                                        '   3 - BANKREF&!OWNREF
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' Keeps the text after the first "&?": for
                                            ' "BANK1&?ABC", Len is 10 and InStr is 6, so Right
                                            ' takes 10 - 6 - 1 = 3 characters, giving "ABC".
                                            sREF_Own = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            'Only ownref, not BANKREF and not PELNOVIK_ID
                                            sREF_Own = ""
                                        End If

                                        ' Format 1 and format 3 references leave sREF_Own empty,
                                        ' so such payments match only when sOwnRef is empty as
                                        ' well.
                                        If sREF_Own = sOwnRef Then
                                            'Export all payments for client in batch
                                            bExportBabelFile = True
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Stops at the first qualifying payment; the same flag then ends the batch
                        ' loop, because one hit is enough to take the file.
                        If bExportBabelFile Then
                            Exit For
                        End If

                    Next oPayment
                    If bExportBabelFile Then
                        Exit For
                    End If
                Next oBatch

                If bExportBabelFile Then
                    For Each oBatch In oBabelFile.Batches
                        ' Second pass: decides per batch whether it holds at least one qualifying
                        ' payment before any of its payments are written.
                        bExportTotalBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel Then
                                    If bMultiFiles = False Then
                                        'Export all payments in batch
                                        bExportTotalBatch = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            ' Split sRef_Own into OwnRef and BankRef
                                            '----------------------------------------
                                            'sRef_Own can have 3 formats:
                                            '   1 - only OwnRef
                                            '   2 - BANKREF&?OWNREF
                                            '   3 - BANKREF&!OWNREF
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sREF_Own = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                'Only ownref, not BANKREF and not PELNOVIK_ID
                                                sREF_Own = ""
                                            End If

                                            If sREF_Own = sOwnRef Then
                                                'Export all payments for client in batch
                                                bExportTotalBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportTotalBatch Then
                                Exit For
                            End If
                        Next oPayment
                        ' Records are written only inside this branch, for batches that passed the
                        ' second pass.
                        If bExportTotalBatch Then

                            For Each oPayment In oBatch.Payments
                                ' Third pass: each payment is tested again, so payments that fail
                                ' the test inside a qualifying batch are passed over.
                                bExportoBabel = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not oPayment.Cancel Then
                                        If bMultiFiles = False Then
                                            'Export all payments in batch
                                            bExportoBabel = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                ' Split sRef_Own into OwnRef and BankRef
                                                '----------------------------------------
                                                'sRef_Own can have 3 formats:
                                                '   1 - only OwnRef
                                                '   2 - BANKREF&?OWNREF
                                                '   3 - BANKREF&!OWNREF
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sREF_Own = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    'Only ownref, not BANKREF and not PELNOVIK_ID
                                                    sREF_Own = ""
                                                End If

                                                If sREF_Own = sOwnRef Then
                                                    'Export all payments for client in batch
                                                    bExportoBabel = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoBabel Then
                                    ' Marked before its records are written, so if a writer
                                    ' throws, this payment is still flagged Exported.
                                    oPayment.Exported = True
                                    nRESTCounter = nRESTCounter + 1
                                    ' Shared by every record of this payment. It is a timestamp, a
                                    ' dot and the payment counter padded to six places; for
                                    ' example, the 12th payment ends in ".000012". Str gives "
                                    ' 12", so Trim drops the sign space first.
                                    sRESTInfo = CStr(VB6.Format(Now, "YYYY-MM-DD-hh.mm.ss")) & "." & PadLeft(Trim(Str(nRESTCounter)), 6, "0")

                                    ' bEvdarel is used here for the freetext merge, then set again
                                    ' for each invoice in the loop below.
                                    bEvdarel = False
                                    ' Find out if there are any freetext info on invoicelevel
                                    If oPayment.Invoices.Count > 1 Then
                                        ' A payment with several invoices is treated as split
                                        ' freetext when any invoice has a zero amount and neither
                                        ' Unique_Id nor InvoiceNo. A payment with a single invoice
                                        ' is never merged.
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.MON_InvoiceAmount = 0 Then
                                                If EmptyString(oInvoice.Unique_Id) And EmptyString(oInvoice.InvoiceNo) Then
                                                    bEvdarel = True
                                                    Exit For
                                                End If
                                            End If
                                        Next oInvoice
                                    End If

                                    If bEvdarel Then
                                        ' Move freetext to Invoices(1) level
                                        For i = oPayment.Invoices.Count To 2 Step -1
                                            ' Runs from the last invoice down to 2 so that
                                            ' removing Invoices(i) does not shift indexes still to
                                            ' be visited; invoice 1 is kept as the target.
                                            If Not oPayment.Invoices(i) Is Nothing Then
                                                ' Must first "move" any Freetext
                                                For Each oFreetext2 In oPayment.Invoices.Item(i).Freetexts
                                                    ' Each freetext is appended to invoice 1 before its
                                                    ' own invoice is removed. Because the loop runs
                                                    ' backwards, with three invoices the texts end up in
                                                    ' the order of invoice 1, then 3, then 2.
                                                    oFreetext = oPayment.Invoices.Item(1).Freetexts.Add("")
                                                    oFreetext.Qualifier = oFreetext2.Qualifier
                                                    oFreetext.Text = oFreetext2.Text
                                                Next oFreetext2
                                                'Remove unwanted Structured infos in
                                                oPayment.Invoices.Remove(i)
                                            End If

                                        Next i
                                        ' The remaining invoice takes the payment's amounts, so
                                        ' its amount now covers the whole payment rather than its
                                        ' own share.
                                        oPayment.Invoices.Item(1).MON_TransferredAmount = oPayment.MON_TransferredAmount
                                        oPayment.Invoices.Item(1).MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                        ' When matching found possible invoice numbers, invoice 1
                                        ' is flagged so that the matched-number type 2 records are
                                        ' written for it below.
                                        If oPayment.MATCH_PossibleNumberOfInvoices > 0 Then
                                            oPayment.Invoices(1).TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoiceRetrievedFromMessage
                                        Else
                                            oPayment.Invoices(1).TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.NotStructured
                                        End If

                                    End If

                                    ' Then traverse payments, take invoice by invoice
                                    For Each oInvoice In oPayment.Invoices
                                        'Evdarel
                                        If oInvoice.CustomerNo = "EVDAREL" Then
                                            ' Clear Match-info
                                            oPayment.MATCH_HowMatched = ""
                                            ' The match results of the payment and the invoice are
                                            ' cleared before the lookup, so they stay cleared even
                                            ' though RetrieveEvdarelInfo throws.
                                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched
                                            oInvoice.MATCH_ID = ""
                                            oInvoice.MATCH_Matched = False

                                            bSetExportedOnPayment = False
                                            ' RetrieveEvdarelInfo always throws, so an EVDAREL
                                            ' invoice ends the export here through the Catch;
                                            ' records of earlier invoices and payments are already
                                            ' in the file.
                                            bEvdarel = RetrieveEvdarelInfo(oPayment)
                                            bSetExportedOnPayment = True

                                        Else
                                            bEvdarel = False
                                        End If

                                        ' The signed amount string is reused for the type 1 record
                                        ' and for every type 2 record of this invoice.
                                        sAmount = Trim$(TranslateToSignedAmount(oInvoice.MON_InvoiceAmount, "RALNOFEN"))

                                        sLine = ""
                                        bSetExportedOnPayment = False
                                        ' nCounter is raised before each record so that every
                                        ' written line carries the next number in the run.
                                        nCounter = nCounter + 1
                                        sLine = WriteRalnoFenRecordtype1(oBatch, oPayment, oInvoice, sAmount, sRESTInfo, nCounter)
                                        bSetExportedOnPayment = True
                                        oFile.WriteLine(sLine)

                                        sLine = ""
                                        bSetExportedOnPayment = False
                                        nCounter = nCounter + 1
                                        ' bAddInvoice False with an empty invoice number asks for
                                        ' the invoice's own type 2 record; the extra records below
                                        ' pass True together with a matched number.
                                        bAddInvoice = False
                                        'First write one invoice-string
                                        sLine = WriteRalnoFenRecordtype2(oPayment, oInvoice, sAmount, sRESTInfo, nCounter, bAddInvoice, "")
                                        bSetExportedOnPayment = True

                                        If Not EmptyString(sLine) Then
                                            oFile.WriteLine(sLine)
                                        Else
                                            ' An empty type 2 result is not written and its number
                                            ' is given back, so the next record reuses that number
                                            ' and the numbering has no gap.
                                            nCounter = nCounter - 1
                                        End If

                                        'Then check if we have more invoices on the payment
                                        If oPayment.Invoices.Count = 1 Then

                                            ' With one invoice, an extra type 2 record is written
                                            ' for each possible matched number; for example, three
                                            ' possible numbers give three more records.
                                            ' MATCH_FirstInvoice positions on the first number,
                                            ' and MATCH_NextInvoice advances from the second round
                                            ' on.
                                            If oPayment.Invoices(1).CustomerNo <> "EVDAREL" Then
                                                If oPayment.Invoices(1).TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoiceRetrievedFromMessage Then
                                                    oPayment.MATCH_FirstInvoice()
                                                    For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                                                        If i > 1 Then
                                                            oPayment.MATCH_NextInvoice()
                                                        End If
                                                        nCounter = nCounter + 1
                                                        bAddInvoice = True
                                                        sLine = WriteRalnoFenRecordtype2(oPayment, oInvoice, sAmount, sRESTInfo, nCounter, bAddInvoice, oPayment.MATCH_InvoiceNumber)
                                                        oFile.WriteLine(sLine)
                                                    Next i
                                                End If
                                            End If

                                        ElseIf oPayment.Invoices.Count > 1 Then

                                            ' With several invoices, all possible matched numbers
                                            ' are walked, but only those whose MATCH_InvoiceIndex
                                            ' equals this invoice's Index are written. That places
                                            ' each number under the invoice it was matched to, and
                                            ' the cursor advances after every check.
                                            If oInvoice.CustomerNo <> "EVDAREL" Then
                                                If oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoiceRetrievedFromMessage Then
                                                    oPayment.MATCH_FirstInvoice()
                                                    For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                                                        If oPayment.MATCH_InvoiceIndex = oInvoice.Index Then
                                                            nCounter = nCounter + 1
                                                            bAddInvoice = True
                                                            sLine = WriteRalnoFenRecordtype2(oPayment, oInvoice, sAmount, sRESTInfo, nCounter, bAddInvoice, oPayment.MATCH_InvoiceNumber)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                        oPayment.MATCH_NextInvoice()
                                                    Next i
                                                End If
                                            End If

                                        End If

                                        ' sInvFreetext gathers all freetext of this invoice into
                                        ' one string, which is then cut into type 3 records.
                                        sInvFreetext = ""
                                        sLine = ""

                                        For Each oFreetext In oInvoice.Freetexts
                                            ' With a Unique_Id, " Beløp: " and the amount padded
                                            ' to 18 characters are added only when the invoice has
                                            ' a single freetext; several freetexts are joined
                                            ' without an amount.
                                            If Not EmptyString(oInvoice.Unique_Id) Then
                                                If InStr(sInvFreetext, "Beløp:") = 0 And oInvoice.Freetexts.Count = 1 Then
                                                    sInvFreetext = sInvFreetext & oFreetext.Text & " Beløp: " & PadLeft(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ","), 18, " ")
                                                Else
                                                    sInvFreetext = sInvFreetext & oFreetext.Text
                                                End If
                                            Else
                                                ' Without a Unique_Id, the layout follows
                                                ' TypeOfStructuredInfo. The invoice structure joins
                                                ' texts with a leading space. KID adds a "KID: "
                                                ' label and the amount to every text. Other types
                                                ' add the amount once, after the freetext whose
                                                ' Index equals the count.
                                                If oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice Then
                                                    sInvFreetext = sInvFreetext & " " & oFreetext.Text
                                                ElseIf oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID Then
                                                    sInvFreetext = sInvFreetext & "KID: " & oFreetext.Text & " Beløp: " & PadLeft(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ","), 18, " ")
                                                Else
                                                    If oFreetext.Index = oInvoice.Freetexts.Count Then
                                                        sInvFreetext = sInvFreetext & oFreetext.Text & " Beløp: " & PadLeft(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ","), 18, " ")
                                                    Else
                                                        sInvFreetext = sInvFreetext & oFreetext.Text
                                                    End If
                                                End If
                                            End If
                                        Next oFreetext

                                        ' Each round converts the remaining text with
                                        ' ChangeCharactersRalnoFen and writes its first 350
                                        ' characters as a type 3 record, while Mid$ from 351 keeps
                                        ' the rest. For example, 800 characters give records of
                                        ' 350, 350 and 100. Slices are measured after conversion.
                                        Do While Not EmptyString(sInvFreetext)
                                            If Not EmptyString(sInvFreetext) Then
                                                sInvFreetext = ChangeCharactersRalnoFen(sInvFreetext)

                                                bSetExportedOnPayment = False
                                                nCounter = nCounter + 1
                                                sLine = WriteRalnoFenRecordtype3(oPayment, sRESTInfo, nCounter, Left$(sInvFreetext, 350))
                                                bSetExportedOnPayment = True
                                                oFile.WriteLine(sLine)

                                                sInvFreetext = Mid$(sInvFreetext, 351)

                                            End If

                                        Loop
                                    Next
                                Else

                                End If

                            Next oPayment
                        End If
                    Next oBatch

                End If
            Next oBabelFile

        Catch ex As Exception

            ' Wraps the failure with the function name and the payment last assigned by the loops,
            ' which is Nothing if none was reached, and keeps the original exception as the inner
            ' one.
            Throw New Payment.PaymentException("Function: WriteRalnoFen_CREMUL" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Runs on both success and failure, so the stream is closed and the lines written so
            ' far remain in the file.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception escaped, so this function never returns False.
        Return True

    End Function
    ''' <summary>
    ''' Builds a line prefix from the currency, I_Account padded to 35, the given stamp, the counter
    ''' zero-padded to nine digits and the transaction type, each followed by one space. For
    ''' example, counter 42 gives "000000042 ". The ByRef arguments are read but not changed.
    ''' </summary>
    Private Function WriteRalnoFenStartOfRecord(ByRef oPayment As Payment, ByRef sDateTimeStamp As String, ByRef dInvoiceCounter As Double, ByRef sTransType As String) As String

        Dim sLine As String
        sLine = ""

        'Position 001 - 003
        sLine = Trim$(oPayment.MON_InvoiceCurrency) & " "
        'Position 004 - 038 Avsenderinformasjon
        sLine = sLine & PadRight(oPayment.I_Account, 35, " ") & " "
        'Position 039 - 060 Dato/Klokkeslett
        sLine = sLine & sDateTimeStamp & " "
        'Position 061 - 069 Sortingsnummer
        sLine = sLine & PadLeft(Trim$(Str(dInvoiceCounter)), 9, "0") & " "
        'Position 070 - 072 Transaksjonstype
        sLine = sLine & sTransType & " "

        Return sLine
    End Function


    ''' <summary>
    ''' The lookup that fills an EVDAREL invoice's Extra1 fields (read by the record writers) is not
    ''' in the sources: such an invoice stops the export with this message.
    ''' </summary>
    Private Function RetrieveEvdarelInfo(ByVal oPayment As Payment) As Boolean
        ' Always throws; the export's Catch wraps this into a PaymentException naming the current
        ' payment and sFilenameOut, after the invoice's match fields were cleared.
        Throw New NotSupportedException("RetrieveEvdarelInfo: the EVDAREL invoice lookup is not in the sources.")
    End Function

End Module
