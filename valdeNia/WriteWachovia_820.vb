' Exports payments as an X12 820 remittance file, with "|" between elements and "~" after each
' segment. WriteWachovia_820_Receivables walks each BabelFile, batch and payment, and selects
' those that match the output format, are neither cancelled nor exported and, when bMultiFiles is
' set, carry the requested I_Account. Around them it writes an envelope: one ISA before the first
' BabelFile with a selection, a GS/GE pair per batch with a selection, an ST/SE pair per payment,
' and one IEA at the end. The private Write_ functions each build one segment and share
' module-level counters, so they must run in that envelope order. Option Compare Text makes the
' string equality tests on qualifiers, versions and the BPR marker case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Module WriteWachovia_820

	Dim sLine As String

'Used for totalnumbers
	Dim BatchSumAmount As Double
	Dim BatchNoRecords As Double
	Dim nFileSumAmount As Double
	Dim dFileFirstDate As Date
	Dim iBatchNumber As Integer
	''' <summary>
	''' Terminator appended to every written segment; it is set at the start of each export run,
	''' before any Write_ function is called.
	''' </summary>
	Dim sSegmentSeparator As String
	''' <summary>
	''' Marker removed from incoming CTX free-text lines; followed by BPR, it also marks the start
	''' of a payment in them.
	''' </summary>
	Dim sIncomingSegmentSeparator As String
	''' <summary>
	''' ST/SE control counter, reset only at the start of an export run, so it keeps counting across
	''' groups and BabelFiles.
	''' </summary>
	Dim iTransactionSetControlnumber As Integer
	''' <summary>
	''' Segments in the current transaction set: Write_ST sets it to 1, each segment writer adds
	''' one, and Write_SE adds itself before reporting it.
	''' </summary>
	Dim iNoOfSegmentsInST As Integer
	''' <summary>
	''' Transactions in the current group; Write_GS clears it and Write_GE reports it.
	''' </summary>
	Dim iNoOfTransactions As Integer
	''' <summary>
	''' Groups in the interchange; Write_ISA clears it and Write_IEA reports it.
	''' </summary>
	Dim iNoOfFunctionalGroups As Integer
	''' <summary>
	''' GS/GE control number, counted per export run, so the first group is 1.
	''' </summary>
	Dim iGroupControlNumber As Integer
    Dim sSpecial As String

    ''' <summary>
    ''' Returns True when all BabelFiles are written. Any exception is rethrown as a
    ''' PaymentException that carries the message, the payment being processed and the output
    ''' filename. Sequence numbers are read from and written back to the profile's FileSetups entry
    ''' for iFormat_ID.
    ''' </summary>
    Function WriteWachovia_820_Receivables(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sCompanyNo As String, ByVal nSequenceNumberStart As Double, ByVal nSequenceNumberEnd As Double) As Boolean

        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportoBabel As Boolean
        Dim bFileStartWritten As Boolean
        Dim NOTUSEDbExportoBabel As Boolean
        Dim bCheckSpecialsBabelFile As Boolean
        Dim sDateProduction As String

        Try

            ' Module fields outlive a call, so the run-level counters are cleared here before any
            ' segment is built.
            iTransactionSetControlnumber = 0
            iGroupControlNumber = 0
            iNoOfTransactions = 0
            Dim bx12wanted As Boolean = True
            If bx12wanted Then
                sSegmentSeparator = "~"
            Else
                sSegmentSeparator = vbCrLf
            End If
            sIncomingSegmentSeparator = "\"

            ' Opened for appending and created if missing, in ASCII mode, so earlier content in
            ' the file is kept.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            iBatchNumber = 0

            For Each oBabelFile In oBabelFiles

                If EmptyString(sCompanyNo) Then
                    sCompanyNo = oBabelFile.VB_Profile.CompanyNo
                End If

                ' Starts from the stored total plus one; for example, a SeqNoTotal of 41 gives 42
                ' here.
                nSequenceNumberStart = oBabelFile.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal + 1
                sSpecial = UCase(oBabelFile.Special)

                ' find at least one payment to export;
                bExportoBabel = False
                ' This first pass only checks whether anything is selectable, so that no ISA is
                ' written for a BabelFile with nothing to export.
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not oPayment.Cancel And Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        bExportoBabel = True
                                    End If
                                End If
                                If bExportoBabel Then Exit For
                            End If
                        End If
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch

                If bExportoBabel Then

                    ' The ISA is written once per output file and raises the sequence number
                    ' again: 42 becomes 43, giving the ISA control number "000000043".
                    If Not bFileStartWritten Then
                        nSequenceNumberStart = nSequenceNumberStart + 1
                        sLine = Write_ISA(oBabelFile, nSequenceNumberStart)
                        oFile.Write(sLine)
                        bFileStartWritten = True
                    End If

                    For Each oBatch In oBabelFile.Batches

                        ' The same selection test, applied per batch, decides whether this batch
                        ' gets a GS/GE pair.
                        bCheckSpecialsBabelFile = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel And Not oPayment.Exported Then
                                    If Not bMultiFiles Then
                                        bCheckSpecialsBabelFile = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            bCheckSpecialsBabelFile = True
                                        End If
                                    End If
                                    If bCheckSpecialsBabelFile Then Exit For
                                End If
                            End If
                        Next oPayment
                        If bCheckSpecialsBabelFile Then

                            sLine = Write_GS(oBabelFile, nSequenceNumberStart)
                            oFile.Write(sLine)

                            ' The third pass writes the transaction sets for the selected payments
                            ' of this batch.
                            For Each oPayment In oBatch.Payments
                                NOTUSEDbExportoBabel = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not oPayment.Cancel And Not oPayment.Exported Then
                                        If Not bMultiFiles Then
                                            NOTUSEDbExportoBabel = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                NOTUSEDbExportoBabel = True
                                            End If
                                        End If
                                    Else
                                        ' Payments that match the format but are cancelled or
                                        ' already exported are flagged Exported here without
                                        ' output. Payments rejected only by I_Account are left
                                        ' untouched.
                                        oPayment.Exported = True
                                    End If
                                    If NOTUSEDbExportoBabel Then
                                        sLine = Write_ST(nSequenceNumberStart)
                                        oFile.Write(sLine)
                                        ' For CTX batches the segments are copied from the invoice
                                        ' free texts; all other versions are built from payment
                                        ' fields.
                                        If oBatch.Version = "CTX" Then
                                            'The text should simply be copied out
                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreetext In oInvoice.Freetexts
                                                    ' Each free-text line that starts with the marker
                                                    ' followed by BPR counts as one transaction for the
                                                    ' GE count.
                                                    If Left(oFreetext.Text, 4) = sIncomingSegmentSeparator & "BPR" Then
                                                        iNoOfTransactions = iNoOfTransactions + 1
                                                    End If
                                                    sLine = Write_820Segment(oFreetext.Text)
                                                    oFile.Write(sLine)
                                                Next oFreetext
                                            Next oInvoice

                                        Else

                                            ' This branch writes exactly six segments, so with ST
                                            ' and SE the SE segment count is 8.
                                            iNoOfTransactions = iNoOfTransactions + 1
                                            sLine = Write_BPR(oBatch, oPayment)
                                            oFile.Write(sLine)
                                            sLine = Write_TRN(oPayment)
                                            oFile.Write(sLine)
                                            sLine = Write_DTM(oPayment, "bookdate")
                                            oFile.Write(sLine)
                                            sLine = Write_DTM(oPayment, "valuedate")
                                            oFile.Write(sLine)
                                            sLine = Write_N1(oPayment, "PE")
                                            oFile.Write(sLine)
                                            sLine = Write_N1(oPayment, "PR")
                                            oFile.Write(sLine)
                                        End If

                                        sLine = Write_SE(nSequenceNumberStart)
                                        oFile.Write(sLine)

                                        ' Marked so that later runs, and the selection passes
                                        ' above, skip this payment.
                                        oPayment.Exported = True
                                    End If
                                End If
                            Next oPayment

                            sLine = Write_GE()
                            oFile.Write(sLine)

                        End If

                        sDateProduction = oBatch.DATE_Production


                    Next oBatch

                End If

                ' Worked through: a start of 43 gives an end of 43 and a stored SeqNoTotal of 42.
                ' A BabelFile with nothing to export stores SeqNoTotal+1-1, which leaves the total
                ' unchanged.
                nSequenceNumberEnd = nSequenceNumberStart

                oBabelFile.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNumberEnd - 1
                ' Flags the profile and this file setup as changed, carrying the new sequence
                ' total.
                oBabelFile.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                oBabelFile.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange

            Next oBabelFile

            ' IEA is written only if an ISA was written, using the last sequence value; with a
            ' single BabelFile this equals the ISA control number.
            If bFileStartWritten Then
                sLine = Write_IEA(nSequenceNumberEnd)
                oFile.Write(sLine)
            End If

            Return True

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteWachovia_820_Receivables" & vbCrLf & e.Message, e, oPayment, "", sFilenameOut)

        Finally

            ' Runs on success and on failure, so the stream is closed even when a segment writer
            ' throws.
            If Not (oFile Is Nothing) Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

    End Function
    ''' <summary>
    ''' Builds the interchange header with fixed-width sender and receiver IDs padded to 15
    ''' characters, and clears the functional group count for the new interchange.
    ''' </summary>
    Private Function Write_ISA(ByVal oBabelFile As BabelFile, ByVal nSequenceNumberStart As Double) As String

        iNoOfFunctionalGroups = 0

        Write_ISA = "ISA|00|"
        Write_ISA = Write_ISA & Space(10) & "|"
        Write_ISA = Write_ISA & "00|"
        Write_ISA = Write_ISA & Space(10) & "|"
        Write_ISA = Write_ISA & "17|"
        Write_ISA = Write_ISA & PadRight("02600005610", 15, " ") & "|"
        Write_ISA = Write_ISA & "01|"
        Write_ISA = Write_ISA & PadRight(Trim(oBabelFile.VB_Profile.AdditionalNo), 15, " ") & "|"
        ' Date and time come from Now in separate calls, as yyMMdd and HHmm.
        Write_ISA = Write_ISA & Format(Now, "yyMMdd") & "|"
        Write_ISA = Write_ISA & Format(Now, "HHmm") & "|"
        Write_ISA = Write_ISA & "U|"
        Write_ISA = Write_ISA & "00401|"
        ' Str puts a leading space before positive numbers, which LTrim removes. Right(...,9) then
        ' zero-pads, so 43 becomes "000000043", and a longer number keeps only its last nine
        ' digits.
        Write_ISA = Write_ISA & Right("000000000" & LTrim(Str(nSequenceNumberStart)), 9) & "|"
        Write_ISA = Write_ISA & "0|"
        Write_ISA = Write_ISA & "P|"
        Write_ISA = Write_ISA & ">|"
        Write_ISA = Write_ISA & sSegmentSeparator

    End Function

    Private Function Write_GS(ByVal oBabelFile As BabelFile, ByVal nSequenceNumberStart As Double) As String

        ' Opens a new group: it raises the group control number and the group count, and restarts
        ' the transaction count for Write_GE.
        iGroupControlNumber = iGroupControlNumber + 1
        iNoOfFunctionalGroups = iNoOfFunctionalGroups + 1
        iNoOfTransactions = 0

        Write_GS = "GS|RA|"
        Write_GS = Write_GS & "026006510|"
        Write_GS = Write_GS & PadRight(Trim(oBabelFile.VB_Profile.AdditionalNo), 15, " ") & "|"
        Write_GS = Write_GS & Format(Now, "yyyyMMdd") & "|"
        Write_GS = Write_GS & Format(Now, "HHmm") & "|"
        Write_GS = Write_GS & LTrim(Str(iGroupControlNumber)) & "|"
        Write_GS = Write_GS & "X|"
        Write_GS = Write_GS & "004010"
        Write_GS = Write_GS & sSegmentSeparator


    End Function

    Private Function Write_ST(ByVal nSequenceNumberStart As Double) As String

        iTransactionSetControlnumber = iTransactionSetControlnumber + 1
        iNoOfSegmentsInST = 1
        ' The control number is the last four digits of the sequence number followed by the
        ' five-digit running counter; sequence 43 and counter 7 give "004300007".
        Write_ST = "ST|820|" & Right("0000" & LTrim(Str(nSequenceNumberStart)), 4) & Right("00000" & LTrim(Str(iTransactionSetControlnumber)), 5)
        Write_ST = Write_ST & sSegmentSeparator


    End Function
    Private Function Write_820Segment(ByVal sText As String) As String

        Dim sIncomingSeparator As String
        Dim sOutgoingSeparator As String

        sIncomingSeparator = "*"
        sOutgoingSeparator = "|"
        ' Each copied line counts as one segment of the current transaction set.
        iNoOfSegmentsInST = iNoOfSegmentsInST + 1

        'First remove the incoming segmentterminator, for sPX that is \
        sText = Replace(sText, sIncomingSegmentSeparator, "")
        'Replace the incoming separator with our separator
        Write_820Segment = Replace(sText, sIncomingSeparator, sOutgoingSeparator)
        Write_820Segment = Write_820Segment & sSegmentSeparator

    End Function

    Private Function Write_GE() As String

        ' Resets the segment count to 1 before the group trailer is built.
        iNoOfSegmentsInST = 1
        Write_GE = "GE|"
        ' Reports the transactions counted since the last Write_GS.
        Write_GE = Write_GE & LTrim(Str(iNoOfTransactions)) & "|"
        Write_GE = Write_GE & LTrim(Str(iGroupControlNumber)) & "|"
        Write_GE = Write_GE & sSegmentSeparator


    End Function

    ''' <summary>
    ''' Closes a transaction set. The count includes ST and SE, and the control number matches the
    ''' preceding ST as long as the same sequence number is passed and no Write_ST has run in
    ''' between.
    ''' </summary>
    Private Function Write_SE(ByVal nSequenceNumberStart As Double) As String

        iNoOfSegmentsInST = iNoOfSegmentsInST + 1
        Write_SE = "SE|"
        Write_SE = Write_SE & LTrim(Str(iNoOfSegmentsInST)) & "|"
        Write_SE = Write_SE & Right("0000" & LTrim(Str(nSequenceNumberStart)), 4) & Right("00000" & LTrim(Str(iTransactionSetControlnumber)), 5)
        Write_SE = Write_SE & sSegmentSeparator


    End Function
    Private Function Write_IEA(ByVal nSequenceNumberStart As Double) As String

        Write_IEA = "IEA|"
        ' Reports the number of groups written since Write_ISA.
        Write_IEA = Write_IEA & LTrim(Str(iNoOfFunctionalGroups)) & "|"
        Write_IEA = Write_IEA & Right("000000000" & LTrim(Str(nSequenceNumberStart)), 9) & "|"
        Write_IEA = Write_IEA & sSegmentSeparator


    End Function
    Private Function Write_BPR(ByVal oBatch As Batch, ByVal oPayment As Payment) As String

        ' Builds the payment order segment for non-CTX batches.
        iNoOfSegmentsInST = iNoOfSegmentsInST + 1

        Write_BPR = "BPR|"
        ' An ExtraD4 of "RMR" gives handling code C; anything else gives X.
        If oPayment.ExtraD4 = "RMR" Then
            Write_BPR = Write_BPR & "C|" ' remittance credit of money
        Else
            Write_BPR = Write_BPR & "X|" ' Payment or transfer
        End If
        ' The amount is held in hundredths: 12345 gives "123.45" and 10000 gives "100". The
        ' Replace turns any comma into a dot.
        Write_BPR = Write_BPR & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ",", ".") & "|"
        Write_BPR = Write_BPR & "C|" ' credit of account
        Write_BPR = Write_BPR & "ACH|" ' only ACH supported
        Write_BPR = Write_BPR & oBatch.Version & "|" ' Payformat
        Write_BPR = Write_BPR & "01|"
        Write_BPR = Write_BPR & oPayment.BANK_BranchNo & "|"
        ' With no E_Account, two empty elements keep the later fields in their positions.
        If Not EmptyString(oPayment.E_Account) Then
            Write_BPR = Write_BPR & "DA|"
            Write_BPR = Write_BPR & oPayment.E_Account & "|"
        Else
            Write_BPR = Write_BPR & "||"
        End If
        Write_BPR = Write_BPR & oPayment.ExtraD1 & "|" ' Customeraccount
        Write_BPR = Write_BPR & "|"
        Write_BPR = Write_BPR & "01|"
        Write_BPR = Write_BPR & "123456789|"
        Write_BPR = Write_BPR & "DA|"
        Write_BPR = Write_BPR & oPayment.I_Account & "|"
        ' DATE_Payment is appended as held, with no date formatting applied here.
        Write_BPR = Write_BPR & oPayment.DATE_Payment
        Write_BPR = Write_BPR & sSegmentSeparator


    End Function

    Private Function Write_TRN(ByVal oPayment As Payment) As String
        iNoOfSegmentsInST = iNoOfSegmentsInST + 1

        ' Trace number segment with type 1 and the bank reference.
        Write_TRN = "TRN|" & "1|"
        Write_TRN = Write_TRN & oPayment.REF_Bank1
        Write_TRN = Write_TRN & sSegmentSeparator


    End Function
    Private Function Write_N1(ByVal oPayment As Payment, ByVal sEntityQualifier As String) As String
        ' Payee or Payer
        iNoOfSegmentsInST = iNoOfSegmentsInST + 1

        Write_N1 = "N1|"
        ' Any qualifier other than "PE" writes a PR (payer) segment with E_Name; the payee name
        ' falls back to the profile's company name when I_Name is empty.
        If sEntityQualifier = "PE" Then
            Write_N1 = Write_N1 & "PE|"
            If EmptyString(oPayment.I_Name) Then
                Write_N1 = Write_N1 & oPayment.VB_Profile.CompanyName
            Else
                Write_N1 = Write_N1 & oPayment.I_Name
            End If
        Else
            Write_N1 = Write_N1 & "PR|"
            Write_N1 = Write_N1 & oPayment.E_Name
        End If
        Write_N1 = Write_N1 & sSegmentSeparator
    End Function
    Private Function Write_DTM(ByVal oPayment As Payment, ByVal sDatetype As String) As String
        iNoOfSegmentsInST = iNoOfSegmentsInST + 1
        Write_DTM = "DTM|"
        ' "bookdate" writes qualifier 044 with DATE_Payment; any other type writes 007 with
        ' DATE_Value.
        If sDatetype = "bookdate" Then
            Write_DTM = Write_DTM & "044|"
            Write_DTM = Write_DTM & oPayment.DATE_Payment
        Else
            Write_DTM = Write_DTM & "007|"
            Write_DTM = Write_DTM & oPayment.DATE_Value
        End If

        Write_DTM = Write_DTM & sSegmentSeparator

    End Function

End Module
