' Writes payment advices as a fixed-width PBS text file, either as a new file or appended to an
' existing one whose FI090 trailer is removed and written again. WritePBSFile drives the process:
' it selects BabelFiles, batches and payments by format ID, export flag, OCR pay code, account and
' client number, and calls the Wr_ functions to build each line: FI010 header, FI020 section
' start, FI030 advice, FI040 name and address, FI041 message, FI080 section end and FI090 trailer.
' The record builders share module-level counters. FI020 resets the per-section counts and amount
' sum, the advice builders increment them, FI080 adds them to the file totals, and FI090 writes
' those totals, so the calls must come in that order. Option Compare Text makes string comparisons
' here, such as the FI090 and pay code checks, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module WritePBS

	Dim sLine As String
	''' <summary>
	''' Loop counter for Wr_PBSSectionStart020, which declares no local of its own; WritePBSFile
	''' shadows it with a local Short.
	''' </summary>
	Dim i As Double
	Dim oBatch As Batch
	''' <summary>
	''' Sum of transferred amounts for the current section: reset by Wr_PBSSectionStart020,
	''' increased by each FI030 line and written by Wr_PBSSectionEnd080.
	''' </summary>
	Dim nSectionSumAmount As Double
	''' <summary>
	''' Per-section counts of FI041, FI040 and FI030 lines; Wr_PBSSectionStart020 sets them to zero
	''' and Wr_PBSSectionEnd080 adds them to the totals below.
	''' </summary>
	Dim nType41 As Double
	Dim nType40 As Double
	Dim nType30 As Double
	''' <summary>
	''' Number of FI020 sections in the whole file, not reset per section; when appending it starts
	''' from the count in the old trailer.
	''' </summary>
	Dim nType20 As Double
	''' <summary>
	''' File-wide totals of FI030, FI040 and FI041 lines, written into the FI090 trailer; they grow
	''' only when a section is closed by FI080.
	''' </summary>
	Dim nTotalType30 As Double
	Dim nTotalType40 As Double
	Dim nTotalType41 As Double

	''' <summary>
	''' Returns True when done, and False when an existing target file has no FI090 line among its
	''' last two lines; other errors are rethrown wrapped in a PaymentException. Written payments
	''' are marked Exported, so a later pass over the same collection skips them.
	''' </summary>
	Public Function WritePBSFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sAdditionalID As String, Optional ByRef sClientNo As String = "") As Object
        ' The counters are module-level, so they must be cleared here, or counts from an earlier
        ' call would carry into this file's trailer.
        nType20 = 0
        nType30 = 0
        nType40 = 0
        nType41 = 0
        nTotalType30 = 0
        nTotalType40 = 0
        nTotalType41 = 0
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim i As Short
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sNewFilename As String
        Dim bExportoBabel As Boolean
        Dim bFileStartWritten As Boolean
        Dim bFileSetupOK As Boolean
        Dim bBatchOK As Boolean
        Dim iBatchCounter As Double
        Dim iInvoiceCounter As Double
        Dim iFreetextCounter As Short
        Dim bCorrectFileFound As Boolean
        Dim iLineCorrection As Double
        Dim sOldFilename As String
        Dim oFsT As Scripting.TextStream
        Dim bSectionStartWritten As Boolean

        Dim bAppendFile As Boolean
        Dim dDateProduction As Date

        Dim sTxt As String

        Try


            bAppendFile = False
            bFileStartWritten = False
            ' Check if targetfile allready exists
            dDateProduction = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
            sOldFilename = ""
            oFs = New Scripting.FileSystemObject
            ' An existing target is treated as a PBS file to append to: its trailer is located,
            ' everything before it is kept, and the trailer's counts seed the new totals.
            If oFs.FileExists(sFilenameOut) Then
                bAppendFile = True
                bCorrectFileFound = False
                iLineCorrection = 0
                ' Arguments 1 and 0 open the file for reading as ASCII; this first pass only
                ' counts lines, so iLineCorrection ends as the total line count.
                oFile = oFs.OpenTextFile(sFilenameOut, 1, False, 0)
                ' The temporary copy is placed in the target's folder, so sFilenameOut must
                ' contain a backslash-separated folder path.
                sNewFilename = Left(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\BBFile.tmp"
                Do While oFile.AtEndOfStream <> True
                    iLineCorrection = iLineCorrection + 1
                    oFile.SkipLine()
                Loop
                oFile.Close()
                oFile = Nothing
                ' Reopened to start from the top again; TextStream.Line is the 1-based number of
                ' the next line, so skipping until it reaches iLineCorrection - 1 leaves the last
                ' two lines to read.
                oFile = oFs.OpenTextFile(sFilenameOut, 1, False, 0)
                Do While oFile.Line < iLineCorrection - 1
                    oFile.SkipLine()
                Loop
                For i = 1 To 0 Step -1
                    If oFile.AtEndOfStream Then Exit For
                    sLine = oFile.ReadLine
                    ' Lines of 8 characters or fewer, such as an empty final line, are passed
                    ' over.
                    If Len(sLine) > 8 Then
                        If Left(sLine, 5) = "FI090" Then
                            iLineCorrection = iLineCorrection - i
                            bCorrectFileFound = True
                            Exit For
                        End If
                    End If
                Next i
                oFile.Close()
                oFile = Nothing
                ' Returning here leaves the existing file untouched, since nothing has been copied
                ' or deleted yet.
                If Not bCorrectFileFound Then
                    MsgBox("The existing file is not an PBS-file")
                    WritePBSFile = False
                    Exit Function
                End If
                'Have to read the old file, close it - and then start all over again
                oFs.CopyFile(sFilenameOut, sNewFilename, True)
                oFs.DeleteFile(sFilenameOut)
                oFsT = oFs.OpenTextFile(sNewFilename, 1, False, 0)
                ' True overwrites and False writes ASCII; the old content is then copied back from
                ' the temporary file.
                oFile = oFs.CreateTextFile(sFilenameOut, True, False)
                Do While oFsT.Line <= iLineCorrection - 1
                    sLine = oFsT.ReadLine
                    oFile.WriteLine(sLine)
                Loop
                ' Reads the old trailer line, which is not copied; its counts start the file totals.
                sLine = oFsT.ReadLine
                ' Offsets follow the FI090 layout from Wr_PBSFileEnd090: record type and
                ' identifiers take 5 + 8 + 10 + 10 = 33 characters, which puts the FI020 count at
                ' position 34 and the three 11-digit totals at 45, 56 and 67.
                nType20 = Val(Mid(sLine, 34, 11))
                nTotalType30 = Val(Mid(sLine, 45, 11))
                nTotalType40 = Val(Mid(sLine, 56, 11))
                nTotalType41 = Val(Mid(sLine, 67, 11))
                oFsT.Close()
                oFsT = Nothing
                oFile.Close()
                oFile = Nothing
                ' Any line after the trailer in the old file is dropped along with the temporary
                ' copy.
                oFs.DeleteFile(sNewFilename)
            End If

            ' Starts True so the first qualifying batch opens its section with FI020.
            bSectionStartWritten = True
            ' Mode 8 appends and True creates the file if missing, so the same handle serves both
            ' a new file and one rebuilt above.
            oFile = oFs.OpenTextFile(sFilenameOut, 8, True, 0)
            'First we have to check if advices are to be written on the file or if
            ' bbwin should write a full PBS-file (it may already exist transferfiles from
            ' Visma Avendo)
            For	Each oBabelFile In oBabelFiles
                ' A BabelFile is taken if at least one payment matches the account filter (an
                ' empty sI_Account matches any) and either has no client number or has sClientNo;
                ' this test ignores format ID, export state and bMultiFiles.
                bExportoBabel = False
                For	Each oBatch In oBabelFile.Batches
                    For	Each oPayment In oBatch.Payments
                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                            If Len(oPayment.VB_ClientNo) > 0 Then
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bExportoBabel = True
                                End If
                            Else
                                bExportoBabel = True
                            End If
                        End If
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch
                If bExportoBabel Then
                    ' The FI010 header is written once per output, and never when appending to an
                    ' existing file.
                    If bAppendFile = False And bFileStartWritten = False Then
                        bFileStartWritten = True
                        'Write filestart
                        sTxt = Wr_PBSFileStart010(oBabelFile, sAdditionalID)
                        oFile.WriteLine(sTxt)
                    End If

                    iBatchCounter = 0
                    For	Each oBatch In oBabelFile.Batches
                        ' A batch opens a section only if one of its payments qualifies: matching
                        ' format ID, not yet exported and an OCR pay code, plus the same account
                        ' and client checks as above when bMultiFiles is set.
                        bBatchOK = False
                        For	Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False And IsOCR(oPayment.PayCode) Then
                                If bMultiFiles = False Then
                                    bBatchOK = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then '20.02.2019 added check on empty sI_Account
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bBatchOK = True
                                            End If
                                        Else
                                            bBatchOK = True
                                        End If
                                    End If
                                End If
                            Else
                                ' A payment that does not qualify ends with Exported True only if
                                ' its PayCode is 180, even if it was marked exported before; the
                                ' scan stops at the first qualifying payment, so later payments
                                ' are handled in the loop below.
                                If oPayment.PayCode = "180" Then
                                    oPayment.Exported = True
                                Else
                                    oPayment.Exported = False
                                End If
                            End If
                            If bBatchOK = True Then
                                Exit For
                            End If
                        Next oPayment
                        If bBatchOK Then
                            iBatchCounter = iBatchCounter + 1
                            ' Write sectionstart in TEXT-file
                            If bSectionStartWritten Then
                                sTxt = Wr_PBSSectionStart020(oBatch)

                                oFile.WriteLine(sTxt)
                            End If

                            ' Counts the FI030 advices written for this batch, which decides
                            ' whether the section is closed with FI080.
                            iInvoiceCounter = 0
                            For Each oPayment In oBatch.Payments
                                ' The same qualification test as the batch scan above, now applied
                                ' to each payment.
                                bFileSetupOK = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False And IsOCR(oPayment.PayCode) Then
                                    If bMultiFiles = False Then
                                        bFileSetupOK = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then '20.02.2019 added check on empty sI_Account
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bFileSetupOK = True
                                                End If
                                            Else
                                                bFileSetupOK = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bFileSetupOK Then
                                    ' Each invoice gives one FI030 advice line, followed by its
                                    ' optional FI040 and FI041 lines.
                                    For Each oInvoice In oPayment.Invoices
                                        sTxt = Wr_AdviceStart030(oPayment, oInvoice)
                                        oFile.WriteLine(sTxt)
                                        ' For Unique_Id prefix 73, up to four FI040 lines carry
                                        ' the name and address; empty fields are skipped without
                                        ' leaving gaps, so with E_Adr1 empty, the name, E_Adr2 and
                                        ' E_Adr3 lines are numbered 1, 2 and 3.
                                        If Left(oInvoice.Unique_Id, 2) = "73" Then
                                            iFreetextCounter = 0
                                            If Not EmptyString(oPayment.E_Name) Then
                                                iFreetextCounter = iFreetextCounter + 1
                                                sTxt = Wr_AdviceName040(oPayment, oInvoice, oPayment.E_Name, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            End If
                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                iFreetextCounter = iFreetextCounter + 1
                                                sTxt = Wr_AdviceName040(oPayment, oInvoice, oPayment.E_Adr1, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            End If
                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                iFreetextCounter = iFreetextCounter + 1
                                                sTxt = Wr_AdviceName040(oPayment, oInvoice, oPayment.E_Adr2, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            End If
                                            If Not EmptyString(oPayment.E_Adr3) Then
                                                iFreetextCounter = iFreetextCounter + 1
                                                sTxt = Wr_AdviceName040(oPayment, oInvoice, oPayment.E_Adr3, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            End If

                                        End If
                                        ' Prefixes 73 and 75 add one FI041 line per free text.
                                        If Left(oInvoice.Unique_Id, 2) = "73" Or Left(oInvoice.Unique_Id, 2) = "75" Then
                                            iFreetextCounter = 0
                                            For Each oFreeText In oInvoice.Freetexts
                                                iFreetextCounter = iFreetextCounter + 1
                                                ' The counter, starting at 1, is both the FI041
                                                ' record number and the index used to fetch the text
                                                ' from Freetexts.
                                                sTxt = Wr_AdviceMeddelelse041(oPayment, oInvoice, oInvoice.Freetexts.Item(iFreetextCounter).Text, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            Next oFreeText
                                        End If
                                        ' Set per invoice, so the payment is marked exported once
                                        ' any of its invoices is written.
                                        oPayment.Exported = True
                                        iInvoiceCounter = iInvoiceCounter + 1
                                    Next oInvoice

                                    ' A payment without invoices still yields one FI030 line,
                                    ' built from REF_Own and the payment amount; Wr_AdviceStart030
                                    ' reads oInvoice only when invoices exist, so whatever this
                                    ' variable still holds is not used for the fields.
                                    If oPayment.Invoices.Count = 0 Then
                                        sTxt = Wr_AdviceStart030(oPayment, oInvoice)
                                        oFile.WriteLine(sTxt)
                                        ' With REF_Own prefix 73, the name and address lines
                                        ' follow, but there are no FI041 lines because there are
                                        ' no invoices to carry free text.
                                        If Left(oPayment.REF_Own, 2) = "73" Then
                                            iFreetextCounter = 0
                                            If Not EmptyString(oPayment.E_Name) Then
                                                iFreetextCounter = iFreetextCounter + 1
                                                sTxt = Wr_AdviceName040(oPayment, oInvoice, oPayment.E_Name, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            End If
                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                iFreetextCounter = iFreetextCounter + 1
                                                sTxt = Wr_AdviceName040(oPayment, oInvoice, oPayment.E_Adr1, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            End If
                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                iFreetextCounter = iFreetextCounter + 1
                                                sTxt = Wr_AdviceName040(oPayment, oInvoice, oPayment.E_Adr2, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            End If
                                            If Not EmptyString(oPayment.E_Adr3) Then
                                                iFreetextCounter = iFreetextCounter + 1
                                                sTxt = Wr_AdviceName040(oPayment, oInvoice, oPayment.E_Adr3, iFreetextCounter)
                                                oFile.WriteLine(sTxt)
                                            End If

                                        End If
                                        oPayment.Exported = True
                                        iInvoiceCounter = iInvoiceCounter + 1
                                    End If

                                Else
                                    ' Payments that do not qualify get the same Exported rule as
                                    ' in the batch scan.
                                    If oPayment.PayCode = "180" Then
                                        oPayment.Exported = True
                                    Else
                                        oPayment.Exported = False
                                    End If
                                End If

                            Next oPayment
                            ' FI080 closes the section only when advices were written; otherwise
                            ' no FI080 is written and the flag is cleared, so the next qualifying
                            ' batch writes no FI020 of its own.
                            If iInvoiceCounter > 0 Then
                                sTxt = Wr_PBSSectionEnd080(oBatch)
                                oFile.WriteLine(sTxt)
                                bSectionStartWritten = True
                            Else
                                bSectionStartWritten = False
                            End If
                            If StringToDate(oBatch.DATE_Production) > dDateProduction Then
                                dDateProduction = StringToDate(oBatch.DATE_Production)
                            End If
                        End If
                    Next oBatch
                End If
            Next oBabelFile

            ' When the file holds no FI020 section and was not appended to, no FI090 is written
            ' and the output file is closed and deleted.
            If nType20 > 0 Or bAppendFile Then
                ' The trailer takes its identifiers from the first BabelFile in the collection,
                ' which need not be the one used for the FI010 header.
                sTxt = Wr_PBSFileEnd090(oBabelFiles.Item(1), sAdditionalID)
                oFile.WriteLine(sTxt)
                oFile.Close()
                oFile = Nothing
            Else
                oFile.Close()
                oFile = Nothing
                oFs.DeleteFile(sFilenameOut)
            End If

        Catch ex As Exception
            ' Closes the output so the handle is released before the error is rethrown with the
            ' payment last reached.
            If (oFile Is Nothing) = False Then
                oFile.Close()
                oFile = Nothing
            End If
            Throw New Payment.PaymentException("Function: WritePBSFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            If (oFs Is Nothing) = False Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when the Try block completes; the early exit for a non-PBS file has already
        ' returned False.
        WritePBSFile = True

    End Function
	''' <summary>
	''' Builds an FI030 advice line and counts it in nType30. With invoices, the reference and
	''' amount come from oInvoice; without them, they come from the payment's REF_Own and amount. In
	''' both cases the amount is added to the section sum that FI080 writes.
	''' </summary>
	Public Function Wr_AdviceStart030(ByRef oPayment As Payment, ByRef oInvoice As Invoice) As String
		Dim sLine As String
		Dim i As Double
		
		nType30 = nType30 + 1
		sLine = "FI030"
		sLine = sLine & oPayment.DATE_Value
		If oPayment.Invoices.Count > 0 Then
            sLine = sLine & Left(oInvoice.Unique_Id, 2)
            ' The reference is the two-character prefix, then the text from the third character of
            ' bb_utils.SplitFI's result, left-padded with zeros to 19.
            sLine = sLine & PadLeft(Mid(bb_utils.SplitFI(oInvoice.Unique_Id, 2), 3), 19, "0")
        Else
            sLine = sLine & Left(oPayment.REF_Own, 2)
            sLine = sLine & PadLeft(Mid(bb_utils.SplitFI(oPayment.REF_Own, 2), 3), 19, "0")
        End If
		sLine = sLine & PadRight(oPayment.REF_Bank1, 22, " ")
		sLine = sLine & oPayment.DATE_Payment
		If oPayment.Invoices.Count > 0 Then
			sLine = sLine & PadLeft(Str(oInvoice.MON_TransferredAmount), 15, "0")
			nSectionSumAmount = nSectionSumAmount + oInvoice.MON_TransferredAmount
		Else
			sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0")
			nSectionSumAmount = nSectionSumAmount + oPayment.MON_TransferredAmount
		End If
		sLine = sLine & PadRight(oPayment.REF_Bank2, 22, " ")
		sLine = sLine & "CC" 'Temporary valuta
		sLine = sLine & "000000000" 'Temporary exchangerate
		sLine = sLine & "N"
		sLine = sLine & Space(15) 'Filler
		
		Wr_AdviceStart030 = sLine
		
	End Function
	''' <summary>
	''' Builds an FI040 name or address line with type code 73 fixed in the record and counts it in
	''' nType40; nRecNo is zero-padded to two digits, so 3 becomes 03, and the text is space-padded
	''' to 35.
	''' </summary>
	Public Function Wr_AdviceName040(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sNameAdr As String, ByRef nRecNo As Short) As String
		Dim sLine As String
		
		sLine = "FI04073"
		nType40 = nType40 + 1
		sLine = sLine & PadLeft(Trim(Str(nRecNo)), 2, "0")
		sLine = sLine & PadRight(oPayment.REF_Bank1, 22, " ")
		sLine = sLine & PadRight(sNameAdr, 35, " ")
		sLine = sLine & Space(62) 'Filler
		
		Wr_AdviceName040 = sLine
		
	End Function
	''' <summary>
	''' Builds an FI041 message line counted in nType41; like FI030, it takes the two-character
	''' prefix from the invoice when the payment has invoices, and otherwise from REF_Own.
	''' </summary>
	Public Function Wr_AdviceMeddelelse041(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sText As String, ByRef nRecNo As Short) As String
		Dim sLine As String
		
		sLine = "FI041"
		nType41 = nType41 + 1
		If oPayment.Invoices.Count > 0 Then
			sLine = sLine & Left(oInvoice.Unique_Id, 2)
		Else
			sLine = sLine & Left(oPayment.REF_Own, 2)
		End If
		sLine = sLine & PadLeft(Trim(Str(nRecNo)), 2, "0")
		sLine = sLine & PadRight(oPayment.REF_Bank1, 22, " ")
		sLine = sLine & PadRight(sText, 35, " ")
		sLine = sLine & Space(62) 'Filler
		
		Wr_AdviceMeddelelse041 = sLine
		
	End Function
	''' <summary>
	''' Builds the FI010 file header; the Special value CYVENO swaps in fixed sender and receiver
	''' identifiers and a different alternative receiver field.
	''' </summary>
	Public Function Wr_PBSFileStart010(ByRef oBabelFile As BabelFile, ByRef sAdditionalID As String) As String
		Dim sLine As String
		Dim sTmpDate As String
		Dim i As Double
		
		sLine = "FI010"
        If UCase(oBabelFile.Special) = "CYVENO" Then
            sLine = sLine & "13522197"
        Else
            ' The sender ID is the first 8 characters of IDENT_Sender, right-padded with zeros, or
            ' eight zeros when it is empty.
            If Len(oBabelFile.IDENT_Sender) = 0 Then
                sLine = sLine & "00000000"
            Else
                sLine = sLine & PadRight(Mid(oBabelFile.IDENT_Sender, 1, 8), 8, "0")
            End If
        End If
		If UCase(oBabelFile.Special) = "CYVENO" Then
            sLine = sLine & "0026524857"
        Else
            'IF sAdditionalID is given, then this number should be used as my_id in field 7bg
            If sAdditionalID <> "" Then
                sLine = sLine & PadRight(sAdditionalID, 10, "0")
            Else
                sLine = sLine & PadRight(Mid(oBabelFile.IDENT_Receiver, 1, 8), 10, "0")
            End If
        End If
		' Month, day, hour, minute and second as MMDDHHMMSS, e.g. 0315143005; the CYVENO
		' branch keeps only the first five characters behind five spaces.
		sTmpDate = VB6.Format(Month(Now), "00") & VB6.Format(Day(Now), "00") & VB6.Format(Hour(Now), "00") & VB6.Format(Minute(Now), "00") & VB6.Format(Second(Now), "00")
		' For the file ID field, an empty File_id gives the timestamp, up to 10 characters are
		' space-padded, and 11 or more keep the last 10, so ABCDEFGHIJKL gives CDEFGHIJKL.
		If Len(oBabelFile.File_id) = 0 Then
            If UCase(oBabelFile.Special) = "CYVENO" Then
                sLine = sLine & Space(5) & Left(sTmpDate, 5)
            Else
                sLine = sLine & PadRight(sTmpDate, 10, " ")
            End If
        ElseIf Len(oBabelFile.File_id) < 11 Then
			sLine = sLine & PadRight(Mid(oBabelFile.File_id, 1, 10), 10, " ")
		Else
			sLine = sLine & Right(oBabelFile.File_id, 10)
		End If
        ' The alternative receiver field is ten zeros, except for CYVENO.
        If UCase(oBabelFile.Special) = "CYVENO" Then
            sLine = sLine & Space(5) & Left(sTmpDate, 5)
        Else
            sLine = sLine & "0000000000" 'Alternative mottakerid
        End If
        ' Creation date and time of the header, taken from the clock at the moment of the call.
        sLine = sLine & VB6.Format(Now, "YYYYMMDD")
		sLine = sLine & VB6.Format(Now, "HHMM")
		sLine = sLine & "01" 'Versionnr
		sLine = sLine & "P" 'Prodtest-indikator
		sLine = sLine & Space(70) 'Filler
		
		Wr_PBSFileStart010 = sLine
		
	End Function
	''' <summary>
	''' Builds the FI090 trailer with the same identifier fields as FI010, followed by the file
	''' counts; its layout must stay in step with the offsets WritePBSFile reads when appending.
	''' </summary>
	Public Function Wr_PBSFileEnd090(ByRef oBabelFile As BabelFile, ByRef sAdditionalID As String) As String
		Dim sLine As String
		Dim sTmpDate As String
		
		sLine = "FI090"
        If UCase(oBabelFile.Special) = "CYVENO" Then
            sLine = sLine & "13522197"
        Else
            If Len(oBabelFile.IDENT_Sender) = 0 Then
                sLine = sLine & "00000000"
            Else
                sLine = sLine & PadRight(Mid(oBabelFile.IDENT_Sender, 1, 8), 8, "0")
            End If
        End If
		If UCase(oBabelFile.Special) = "CYVENO" Then
            sLine = sLine & "0026524857"
        Else
            'IF sAdditionalID is given, then this number should be used as my_id in field 7bg
            If sAdditionalID <> "" Then
                sLine = sLine & PadRight(sAdditionalID, 10, "0")
            Else
                sLine = sLine & PadRight(Mid(oBabelFile.IDENT_Receiver, 1, 8), 10, "0")
            End If
        End If
		If Len(oBabelFile.File_id) = 0 Then
			' The timestamp is read again here, so it can differ from the one in FI010.
			sTmpDate = VB6.Format(Month(Now), "00") & VB6.Format(Day(Now), "00") & VB6.Format(Hour(Now), "00") & VB6.Format(Minute(Now), "00") & VB6.Format(Second(Now), "00")
            If UCase(oBabelFile.Special) = "CYVENO" Then
                sLine = sLine & Space(5) & Left(sTmpDate, 5)
            Else
                sLine = sLine & PadRight(sTmpDate, 10, " ")
            End If
        ElseIf Len(oBabelFile.File_id) < 11 Then
			sLine = sLine & PadRight(Mid(oBabelFile.File_id, 1, 10), 10, " ")
		Else
			sLine = sLine & Right(oBabelFile.File_id, 10)
		End If
		' The FI020 count and the FI030, FI040 and FI041 totals, each left-padded with zeros to
		' 11.
		sLine = sLine & PadLeft(Str(nType20), 11, "0")
		sLine = sLine & PadLeft(Str(nTotalType30), 11, "0")
		sLine = sLine & PadLeft(Str(nTotalType40), 11, "0")
		sLine = sLine & PadLeft(Str(nTotalType41), 11, "0")
		sLine = sLine & Space(51) 'Filler
		
		Wr_PBSFileEnd090 = sLine
		
	End Function
	''' <summary>
	''' Opens a section: resets the amount sum and per-section counts, counts the section in nType20
	''' and builds the FI020 line.
	''' </summary>
	Public Function Wr_PBSSectionStart020(ByRef oBatch As Batch) As String
		Dim sLine As String
        Dim sName As String

        ' Uses the module-level i to take the I_Name of the first payment with a non-empty name;
        ' if none is found, sName holds the last payment's name.
        For i = 1 To oBatch.Payments.Count
            sName = oBatch.Payments.Item(i).I_Name
            If Not EmptyString(sName) Then
                Exit For
            End If
        Next i

        nSectionSumAmount = 0

		nType20 = nType20 + 1
		nType30 = 0
		nType40 = 0
		nType41 = 0
		
		sLine = "FI020"
		' The name is right-padded with zeros to 8, and the account comes from the first payment
		' only, or is 14 zeros for an empty batch.
		sLine = sLine & PadRight(sName, 8, "0")
		If oBatch.Payments.Count > 0 Then
			sLine = sLine & PadRight(oBatch.Payments.Item(1).I_Account, 14, "0")
		Else
			sLine = sLine & PadRight("", 14, "0")
        End If
        sLine = sLine & PadRight("", 14, "0")
        sLine = sLine & PadRight("", 10, "0")
        sLine = sLine & VB6.Format(Now, "YYYYMMDD")
		sLine = sLine & VB6.Format(Now, "HHMM")
		sLine = sLine & "02" 'Versionnr
		sLine = sLine & "0000" 'Filler
		sLine = sLine & "000" 'Filler
		sLine = sLine & Space(56) 'Filler
		
		Wr_PBSSectionStart020 = sLine
		
	End Function
	''' <summary>
	''' Closes a section by adding its counts to the file totals, so it must run once per section,
	''' after that section's advice lines and before the next FI020 resets the counts.
	''' </summary>
	Public Function Wr_PBSSectionEnd080(ByRef oBatch As Batch) As String
		Dim sLine As String
		Dim sName As String
		
		nTotalType30 = nTotalType30 + nType30
		nTotalType40 = nTotalType40 + nType40
		nTotalType41 = nTotalType41 + nType41

        ' The name is taken from the first payment, unlike FI020, which searches for a non-empty
        ' one, and it is padded with spaces rather than zeros.
        sName = oBatch.Payments.Item(1).I_Name

		sLine = "FI080"
		sLine = sLine & PadRight(sName, 8, " ")
		sLine = sLine & PadLeft(Str(nType30), 11, "0")
		' Sum of the amounts added by the FI030 lines of this section.
		sLine = sLine & PadLeft(Str(nSectionSumAmount), 15, "0")
		sLine = sLine & PadLeft("0", 15, "0") 'Feil, må reklameres
		sLine = sLine & PadLeft(Str(nType40), 11, "0")
		sLine = sLine & PadLeft(Str(nType41), 11, "0")
		sLine = sLine & Space(52) 'Filler
		
		Wr_PBSSectionEnd080 = sLine
		
	End Function
End Module
