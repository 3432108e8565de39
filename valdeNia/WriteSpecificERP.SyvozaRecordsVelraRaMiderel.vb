' Builds delimited export lines from the payment hierarchy, where BabelFiles holds BabelFile
' objects, each BabelFile holds Batches, each Batch holds Payments, and each Payment holds
' Invoices with Freetexts. The two private functions each build and return one semicolon-separated
' line for the Navision_SyvozaJalnevo format and write nothing themselves. The two public writers
' open the output file for appending and select BabelFiles, batches and payments in three passes
' with the same account and client filter. They write one line per payment or per invoice and mark
' each written payment Exported. Option Compare Text makes every string = and <> comparison below
' case-insensitive, including the account, client number and Cargo.Special tests.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Module WriteSpecificERP
    ''' <summary>
    ''' For any format other than Navision_SyvozaJalnevo, no case runs and the function returns
    ''' Nothing.
    ''' </summary>
    Private Function WriteSyvozaNotMatchedRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef iFormat As BabelFiles.FileType, ByRef bNegativeAmountsExists As Boolean) As String

        ' Nytt første år 2018.
        Dim sLine As String
        Dim sDate As String
        Dim dDate As Date

        Select Case iFormat

            Case BabelFiles.FileType.Navision_SyvozaJalnevo

                ' The date comes from the first of DATE_Payment, DATE_Value and today's date that
                ' is not "19900101". Today's date goes through valdeNia.DateToString so that all
                ' three sources reach the reformatting below as eight-character yyyymmdd strings.
                ' That reformatting takes characters 7-8 as the day, 5-6 as the month and 1-4 as
                ' the year, so a value of any other length would be cut into wrong pieces.
                If oPayment.DATE_Payment <> "19900101" Then
                    ' Payment-date first priority
                    sDate = oPayment.DATE_Payment
                ElseIf oPayment.DATE_Value <> "19900101" Then
                    ' Valuedate second priority
                    sDate = oPayment.DATE_Value
                Else
                    ' Today's date last choice
                    dDate = Date.Today
                    sDate = valdeNia.DateToString(dDate)
                End If

                ' Convert the date "yyyymmdd" to "dd.mm.yyyy";
                sDate = Right$(sDate, 2) & "." & Mid$(sDate, 5, 2) & "." & Left$(sDate, 4)
                ' Dato;
                sLine = sLine & sDate & ";"

                '             Transaktion;
                If bNegativeAmountsExists Then
                    ' bNegativeAmountsExists comes from the caller and applies to the whole line.
                    ' When it is set, the Transaktion column is left empty instead of holding
                    ' PAYMENT, so the column count stays the same in both cases.
                    sLine = sLine & ";"
                Else
                    sLine = sLine & "PAYMENT;"
                End If

                '             KontoType;
                sLine = sLine & "KUNDE;"

                '             Konto;
                sLine = sLine & Trim(oInvoice.MATCH_ID) & ";"

                '             Tekst;
                sLine = sLine & Replace(Left$(sFreetext, 50), ";", "") & ";"

                '             Debet;
                If oInvoice.MON_InvoiceAmount < 0 Then
                    ' Only the sign picks the column, and only the magnitude is written. A
                    ' negative amount goes through Math.Abs into Debet, with Kredit set to "0.00".
                    ' For example, -250 is passed as 250 into Debet, followed by "0.00" in Kredit.
                    sLine = sLine & ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & ";"
                    sLine = sLine & "0.00" & ";"
                Else
                    ' Kredit;
                    sLine = sLine & "0.00" & ";"
                    ' Zero and positive amounts take this branch, so a zero invoice amount appears
                    ' as "0.00" in Debet and a formatted zero in Kredit.
                    sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & ";"
                End If

                ' helt tomt
                sLine = sLine & ";"

                ' The finished line holds seven filled fields (date, transaction, account type,
                ' MATCH_ID, text, debit, credit) and then an empty eighth field closed by the last
                ' semicolon. Because the Return sits inside the Case, any other format falls out
                ' of the Select and returns Nothing.
                Return sLine

        End Select

    End Function
    ''' <summary>
    ''' Uses the same date priority, transaction flag and debit/credit split as
    ''' WriteSyvozaNotMatchedRecord. The differences are that Konto holds the trimmed CustomerNo and
    ''' that the line ends with MATCH_ID and a document type instead of an empty field. Because
    ''' sLine starts as "", a format other than Navision_SyvozaJalnevo returns an empty string
    ''' rather than Nothing.
    ''' </summary>
    Private Function WriteSyvozaInvoiceRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef iFormat As BabelFiles.FileType, ByRef bNegativeAmountsExists As Boolean) As String

        ' Nytt første år 2018.
        Dim sLine As String = ""
        Dim sDate As String
        Dim dDate As Date

        Select Case iFormat

            Case BabelFiles.FileType.Navision_SyvozaJalnevo

                ' This is the same three-step date fallback as in the not-matched record, and it
                ' also expects yyyymmdd from every source.
                If oPayment.DATE_Payment <> "19900101" Then
                    ' Payment-date first priority
                    sDate = oPayment.DATE_Payment
                ElseIf oPayment.DATE_Value <> "19900101" Then
                    ' Valuedate second priority
                    sDate = oPayment.DATE_Value
                Else
                    ' Today's date last choice
                    dDate = Date.Today
                    sDate = valdeNia.DateToString(dDate)
                End If
                ' dd.mm.yyyy
                ' Convert the date "yyyymmdd" to "dd.mm.yyyy";
                sDate = Right$(sDate, 2) & "." & Mid$(sDate, 5, 2) & "." & Left$(sDate, 4)
                ' Dato;
                sLine = sLine & sDate & ";"

                ' Transaktion;
                If bNegativeAmountsExists Then
                    sLine = sLine & ";"
                Else
                    sLine = sLine & "PAYMENT;"
                End If

                ' KontoType;
                sLine = sLine & "KUNDE;"

                ' Konto;
                sLine = sLine & Trim(oInvoice.CustomerNo) & ";"

                ' Tekst;
                sLine = sLine & Replace(Left$(sFreetext, 50), ";", "") & ";"

                ' Debet;
                If oInvoice.MON_InvoiceAmount < 0 Then
                    ' The free text is cut to 50 characters before its semicolons are removed. The
                    ' text field can therefore end up shorter than 50 characters, but it can never
                    ' add a column.
                    sLine = sLine & ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & ";"
                    sLine = sLine & "0.00" & ";"
                Else
                    ' Kredit;
                    sLine = sLine & "0.00" & ";"
                    sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & ";"
                End If

                ' MATCH_ID is written untrimmed, unlike CustomerNo in the Konto column.
                sLine = sLine & oInvoice.MATCH_ID & ";"
                ' The document type uses the same sign test as the debit/credit split. Negative
                ' amounts give KREDITNOTA, and zero or positive amounts give FAKTURA. No semicolon
                ' follows this last field.
                If oInvoice.MON_InvoiceAmount < 0 Then
                    sLine = sLine & "KREDITNOTA"
                Else
                    sLine = sLine & "FAKTURA"
                End If

        End Select

        Return sLine

    End Function

    ''' <summary>
    ''' Writes one semicolon-separated line per selected payment, padding most fields to fixed
    ''' widths. The function returns True only when no exception was raised, because every error is
    ''' rethrown from the Catch.
    ''' </summary>
    Public Function WriteVelraRa(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim nBatchTotal As Double
        Dim nFileTotal As Double
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sName As String
        Dim iCounter As Short
        Dim sFreeText As String
        Dim sOldOCR As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bExportoTransferFile As Boolean
        Dim bExportoBabelBatch As Boolean
        Dim bExportoBabelPayment As Boolean
        Dim bDuePayment As Boolean
        Dim sLine As String
        Dim bFileEnd As Boolean
        Dim dVoucherNo As Double
        Dim sTraceNoFileEnd As String
        Dim nSumAmounts As Double
        Dim iBatchCounter As Short
        Dim sTEXT As String
        Dim bFirstPayment As Boolean
        Dim bFirstBabelFile As Boolean
        Dim sSpecial As String
        Dim sVirementNo As String
        Dim sREF_Own As String
        Dim sClientName As String
        Dim iCounter2 As Integer
        Dim iCount As Short
        Dim sInvoiceNo As String

        Try

            bFileEnd = False
            bFirstBabelFile = False
            bFirstPayment = True
            sSpecial = ""
            sVirementNo = "0"
            sTraceNoFileEnd = "0"

            oFs = New Scripting.FileSystemObject
            ' ForAppending together with create=True keeps any existing content and creates the
            ' file if it is missing, so repeated calls add to the same file. TristateFalse opens
            ' it as ASCII.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            'Loop all BabelFiles
            For Each oBabel In oBabelFiles
                ' First pass: it checks whether this BabelFile has at least one payment that
                ' qualifies, and stops at the first one found. Without bMultiFiles every payment
                ' qualifies. With it, I_Account must equal sI_Account, and the payment must either
                ' have an empty VB_ClientNo or one equal to sClientNo.
                bExportoBabelPayment = False
                'Only export the payments that are not exported
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bExportoBabelPayment = True
                        Else
                            If oPayment.I_Account = sI_Account Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBabelPayment = True
                                    End If
                                Else
                                    bExportoBabelPayment = True
                                End If
                            End If
                        End If
                        If bExportoBabelPayment Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabelPayment Then
                        Exit For
                    End If
                Next oBatch
                ' * * * * * * * * * * * * * * * * * * * * * * * * * * *

                If bExportoBabelPayment Then
                    nFileTotal = 0

                    For Each oBatch In oBabel.Batches
                        ' Second pass: it applies the same filter to decide whether this batch has
                        ' any qualifying payment. Here the loop scans every payment without
                        ' exiting early, but the result is the same.
                        bExportoBabelBatch = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoBabelBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBabelBatch = True
                                        End If
                                    Else
                                        bExportoBabelBatch = True
                                    End If
                                End If
                            End If
                        Next oPayment
                        If bExportoBabelBatch Then

                            bFirstBabelFile = False
                            nBatchTotal = 0

                            For Each oPayment In oBatch.Payments

                                ' Third pass: the filter is applied to each payment again, so in
                                ' multi-file mode a batch that qualifies can still contain
                                ' payments that are skipped.
                                bExportoBabelPayment = False
                                If Not bMultiFiles Then
                                    bExportoBabelPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoBabelPayment = True
                                            End If
                                        Else
                                            bExportoBabelPayment = True
                                        End If
                                    End If
                                End If
                                If bExportoBabelPayment Then

                                    ' iCounter counts free texts across all MATCH_Original
                                    ' invoices of the payment and is not reset per invoice, so at
                                    ' most the first two texts overall are kept. The Exit For only
                                    ' leaves the inner loop. The payer name is then put in front.
                                    ' For example, name "A" with texts "x", "y", "z" gives "A x
                                    ' y", and a payment with no texts gives "A " with a trailing
                                    ' space.
                                    iCounter = 0
                                    sFreeText = ""
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                iCounter = iCounter + 1
                                                If iCounter = 1 Then
                                                    sFreeText = Trim(oFreetext.Text)
                                                ElseIf iCounter = 2 Then
                                                    sFreeText = sFreeText & " " & Trim(oFreetext.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreetext
                                        End If
                                    Next oInvoice
                                    sFreeText = Trim(oPayment.E_Name) & " " & sFreeText

                                    sName = Replace(sName, "   ", "")

                                    ' Lagt inn for å få med Navision-nr på bilaget.
                                    If Not EmptyString(oPayment.VoucherNo) Then
                                        ' CDbl raises an error on a non-numeric VoucherNo, and
                                        ' that error ends the export through the Catch.
                                        dVoucherNo = CDbl(oPayment.VoucherNo)
                                    End If

                                    ' Added 17.10.2012
                                    ' ---------------------------------------------------------------------------
                                    If oPayment.I_Account = "50810790102" Then
                                        ' This block runs only for payments on this one I_Account.
                                        ' It extracts invoice-number candidates using the "#####"
                                        ' description and no leading zeros, then walks them with
                                        ' the MATCH_FirstInvoice/MATCH_NextInvoice cursor.
                                        ' MATCH_ExtractInvoiceNo must run before
                                        ' MATCH_FirstInvoice so that the cursor has candidates to
                                        ' walk.
                                        oPayment.MATCH_NoOfLeadingZeros = 0
                                        oPayment.MATCH_InvoiceDescription = "#####"
                                        oPayment.MATCH_ExtractInvoiceNo("")
                                        iCount = 0
                                        sInvoiceNo = ""
                                        oPayment.MATCH_FirstInvoice()
                                        For iCounter2 = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                                            ' Only candidates for which IsModulus10 holds are
                                            ' counted. sInvoiceNo keeps the last such candidate.
                                            If IsModulus10(Trim(oPayment.MATCH_InvoiceNumber)) Then
                                                iCount = iCount + 1
                                                sInvoiceNo = Trim(oPayment.MATCH_InvoiceNumber)
                                            End If
                                            oPayment.MATCH_NextInvoice()
                                        Next iCounter2
                                        ' The payment and all its invoices are marked matched only
                                        ' when exactly one candidate passes the check. For
                                        ' example, with three candidates of which one passes, that
                                        ' number is used. If two pass, or none pass, sInvoiceNo is
                                        ' blanked and the match state is left unchanged.
                                        If iCount = 1 Then
                                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                                            For Each oInvoice In oPayment.Invoices
                                                oInvoice.MATCH_Matched = True
                                            Next oInvoice
                                        Else
                                            sInvoiceNo = ""
                                        End If
                                    End If
                                    ' ---------------------------------------------------------------------------

                                    sLine = ""


                                    ' The fields are written in this order: payer name, addresses
                                    ' and zip, receiver name, addresses and zip, then both
                                    ' accounts. Text fields are padded on the right with spaces,
                                    ' while zips, accounts and references are padded on the left
                                    ' with zeros.
                                    sLine = sLine & PadRight(oPayment.E_Name, 35, " ") & ";"

                                    sLine = sLine & PadRight(oPayment.E_Adr1, 30, " ") & ";"
                                    sLine = sLine & PadRight(oPayment.E_Adr2, 30, " ") & ";"
                                    sLine = sLine & PadLeft(oPayment.E_Zip, 4, "0") & ";"
                                    sLine = sLine & PadRight(oPayment.E_City, 30, " ") & ";"
                                    sLine = sLine & PadRight(oPayment.I_Name, 35, " ") & ";"

                                    sLine = sLine & PadRight(oPayment.I_Adr1, 30, " ") & ";"
                                    sLine = sLine & PadRight(oPayment.I_Adr2, 30, " ") & ";"
                                    sLine = sLine & PadLeft(oPayment.I_Zip, 4, "0") & ";"
                                    sLine = sLine & PadRight(oPayment.I_City, 30, " ") & ";"

                                    sLine = sLine & PadLeft(oPayment.I_Account, 11, "0") & ";"
                                    sLine = sLine & PadLeft(oPayment.E_Account, 11, "0") & ";"
                                    ' The payment amount is formatted with empty separator
                                    ' arguments and left-padded with zeros to 13 characters.
                                    sLine = sLine & PadLeft(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ""), 13, "0") & ";"
                                    sLine = sLine & PadLeft(oPayment.REF_Bank1, 11, "0") & ";"
                                    sLine = sLine & PadLeft(oPayment.REF_Bank2, 11, "0") & ";"
                                    ' 22.02.2019
                                    sLine = sLine & PadLeft(oPayment.DATE_Value, 8, "0") & ";"
                                    ' This field is space-padded to 5 characters. It is blank for
                                    ' every payment outside the special account above, and also
                                    ' when that account's match was ambiguous.
                                    sLine = sLine & PadLeft(sInvoiceNo, 5, " ") & ";"
                                    sLine = sLine & PadRight(sFreeText, 200, " ")
                                    sLine = sLine & ";"
                                    ' The batch total and the batch REF_Bank are repeated on every
                                    ' payment line of the batch. The last field has no trailing
                                    ' semicolon.
                                    sLine = sLine & PadLeft(ConvertFromAmountToString(oBatch.MON_InvoiceAmount, Nothing, Nothing), 13, "0") & ";"
                                    sLine = sLine & PadLeft(oBatch.REF_Bank, 11, "0")

                                    oFile.WriteLine(sLine)

                                    ' The Exported flag is set only after the line has been
                                    ' written, so a write failure leaves this payment unflagged.
                                    oPayment.Exported = True

                                End If

                            Next oPayment

                        End If
                    Next oBatch

                End If

            Next oBabel
        Catch ex As Exception

            ' oPayment is the last payment the loops reached, and it is Nothing if the failure
            ' happened before any payment was visited.
            Throw New valdeNia.Payment.PaymentException("Function: WriteVelraRa" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' Finally closes the file on both success and error, so any lines written before a
            ' failure stay in the file.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Writes one tab-separated line per invoice of each selected payment. The payment filter
    ''' differs from the one in WriteVelraRa in that an empty sI_Account accepts any account, and
    ''' this batch check stops at the first qualifying payment.
    ''' </summary>
    Public Function WriteMiderel_Liv_bankavst(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim nBatchTotal As Double
        Dim nFileTotal As Double
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sName As String
        Dim iCounter As Short
        Dim sFreeText As String
        Dim sOldOCR As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bExportoTransferFile As Boolean
        Dim bExportoBabelBatch As Boolean
        Dim bExportoBabelPayment As Boolean
        Dim bDuePayment As Boolean
        Dim sLine As String
        Dim bFileEnd As Boolean
        Dim dVoucherNo As Double
        Dim sTraceNoFileEnd As String
        Dim nSumAmounts As Double
        Dim iBatchCounter As Short
        Dim sTEXT As String
        Dim bFirstPayment As Boolean
        Dim bFirstBabelFile As Boolean
        Dim sSpecial As String
        Dim sVirementNo As String
        Dim sREF_Own As String
        Dim sClientName As String
        Dim sContent As String
        Dim iCounter2 As Integer
        Dim iCount As Short
        Dim sInvoiceNo As String
        Dim sDim As String
        Dim bWriteLine As Boolean

        Try

            bFileEnd = False
            bFirstBabelFile = False
            bFirstPayment = True
            sSpecial = ""
            sVirementNo = "0"
            sTraceNoFileEnd = "0"

            oFs = New Scripting.FileSystemObject
            ' The file is opened the same way as in WriteVelraRa, for appending, created when
            ' missing and written as ASCII, so output from several calls accumulates.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            'Loop all BabelFiles
            For Each oBabel In oBabelFiles
                bExportoBabelPayment = False
                'Only export the payments that are not exported
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bExportoBabelPayment = True
                        Else
                            ' Unlike WriteVelraRa, an empty sI_Account accepts payments on any
                            ' account in multi-file mode.
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBabelPayment = True
                                    End If
                                Else
                                    bExportoBabelPayment = True
                                End If
                            End If
                        End If
                        If bExportoBabelPayment Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabelPayment Then
                        Exit For
                    End If
                Next oBatch
                ' * * * * * * * * * * * * * * * * * * * * * * * * * * *

                If bExportoBabelPayment Then
                    nFileTotal = 0

                    For Each oBatch In oBabel.Batches
                        bExportoBabelBatch = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoBabelBatch = True
                            Else
                                ' This is the same filter as in the first pass, now used to decide
                                ' whether the batch is written at all.
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBabelBatch = True
                                        End If
                                    Else
                                        bExportoBabelBatch = True
                                    End If
                                End If
                            End If
                            If bExportoBabelBatch Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabelBatch Then

                            bFirstBabelFile = False
                            nBatchTotal = 0

                            For Each oPayment In oBatch.Payments

                                bExportoBabelPayment = False
                                If Not bMultiFiles Then
                                    bExportoBabelPayment = True
                                Else
                                    ' The filter is checked once more for each payment, so only
                                    ' payments that pass it write their invoice lines.
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoBabelPayment = True
                                            End If
                                        Else
                                            bExportoBabelPayment = True
                                        End If
                                    End If
                                End If
                                If bExportoBabelPayment Then

                                    iCounter = 0
                                    sFreeText = ""
                                    For Each oInvoice In oPayment.Invoices

                                        sLine = ""
                                        ' Each line starts with the fixed text "000CREMUL",
                                        ' followed by DATE_Payment reformatted from yyyymmdd to
                                        ' dd.mm.yyyy. There is no fallback to the value date or
                                        ' today's date here, unlike in the Syvoza records.
                                        sLine = sLine & "000" & "CREMUL" & Chr(9) ' Tab
                                        ' dd.mm.yyyy
                                        ' Convert the date "yyyymmdd" to "dd.mm.yyyy";
                                        sLine = sLine & Right$(oPayment.DATE_Payment, 2) & "." & Mid$(oPayment.DATE_Payment, 5, 2) & "." & Left$(oPayment.DATE_Payment, 4) & Chr(9) ' Tab


                                        ' An empty Unique_Id is written as "-" so that the column
                                        ' is never blank. Otherwise at most its first 15
                                        ' characters are kept.
                                        If EmptyString(oInvoice.Unique_Id) Then
                                            sLine = sLine & "-" & Chr(9) ' Tab
                                        Else
                                            sLine = sLine & Left(oInvoice.Unique_Id, 15) & Chr(9) ' Tab
                                        End If

                                        sFreeText = ""
                                        ' Only the first free text of the invoice is used, cut to
                                        ' 35 characters. An invoice with no free texts gets an
                                        ' empty column.
                                        For Each oFreetext In oInvoice.Freetexts
                                            sFreeText = sFreeText & Left(oFreetext.Text, 35)
                                            Exit For
                                        Next oFreetext

                                        sLine = sLine & Left(sFreeText, 35) & Chr(9) ' Tab

                                        ' The only difference between the two calls is the second
                                        ' argument, "" instead of ".". This is chosen when
                                        ' Cargo.Special matches the text, ignoring case because of
                                        ' Option Compare Text. Both calls use "," as the third
                                        ' argument.
                                        If oPayment.Cargo.Special = "MIDEREL LIV HENTDATA EXCEL" Then
                                            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",") & Chr(9) ' Tab
                                        Else
                                            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",") & Chr(9) ' Tab
                                        End If

                                        ' The payer name is the last field and is written
                                        ' untrimmed, with no trailing tab.
                                        sLine = sLine & oPayment.E_Name

                                        oFile.WriteLine(sLine)

                                    Next oInvoice
                                    ' The payment is flagged after all of its invoice lines have
                                    ' been written. A payment with no invoices writes nothing but
                                    ' is still marked Exported.
                                    oPayment.Exported = True

                                End If

                            Next oPayment

                        End If
                    Next oBatch

                End If

            Next oBabel
        Catch ex As Exception

            ' Errors are wrapped the same way as in WriteVelraRa, naming this function and passing
            ' the last payment reached and the output file name. The Finally then closes the file.
            Throw New valdeNia.Payment.PaymentException("Function: WriteMiderel_Liv_bankavst" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        Return True

    End Function

End Module
