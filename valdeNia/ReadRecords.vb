' Turns the lines of many payment and bank file layouts into one record per call, with one reader
' per layout that an importer calls repeatedly on an open Scripting.TextStream or an Excel
' worksheet. Most readers skip blank lines, stop at a line starting with character 26 (^Z) and
' check the leading record-type characters. A rejected line is dropped silently, passed to
' BabelImportError, or raised with Err.Raise. Several readers pad lines to a fixed width. The
' module fields and Static locals keep their values between calls, and the MT940 and INN/TOT
' readers depend on that. Option Compare Text makes the string = and <> tests case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Scripting

Module ReadRecords
	''' <summary>
	''' Loop counter shared by the line-counting readers; each one that uses it sets it to 1 first.
	''' The single-line readers use i &lt; 2 to mean one line has been taken, and set i to 0 before
	''' the increment to force another read.
	''' </summary>
	Private i As Short
	''' <summary>
	''' sImportLineBuffer holds the physical line just read and sImportRecord the record being
	''' built. Both outlive a call: the MT940 reader keeps its look-ahead tag in sImportRecord and
	''' the INN/TOT reader keeps its next line in sImportLineBuffer. A reader that does not clear
	''' them on entry can therefore return what an earlier call left behind.
	''' </summary>
	Private sImportLineBuffer, sImportRecord As String
	
	' XNET - 22.12.2010
	' FIX: Added next lines
    Public Function ReadTelepayRecord(ByRef oFile As Scripting.TextStream, Optional ByRef bBreakOn80 As Boolean = False) As String
        ' Set when the first line of a record is empty, so blank lines between records are passed
        ' over without counting toward the four lines.
        Dim bEmptyLine As Boolean 'XNET - 29.08.2013

        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        ' Example: an AH line followed by three data lines runs i from 1 to 4, each line padded to
        ' 80, giving a 320-character result.
        Do While Not oFile.AtEndOfStream And i < 5
            bEmptyLine = False ' XNET - 29.08.2013, set to false before each readline
            If bBreakOn80 Then
                ' Read(80) can return fewer than 80 characters at the end of the stream; the
                ' padding further down brings such a chunk back to 80.
                sImportLineBuffer = oFile.Read(80)
            Else
                sImportLineBuffer = oFile.ReadLine()
                ' 26.09.2018 - Remove UTF-8 byte order mark
                If InStr(sImportLineBuffer, "ï»¿", vbTextCompare) > 0 Then
                    ' Replace removes the marker wherever it appears in the line, not only at its
                    ' start.
                    sImportLineBuffer = Replace(sImportLineBuffer, "ï»¿", "", , , vbTextCompare)
                End If
                ' 12.06.2015: Ignore FMS01 line
                If sImportLineBuffer.Length > 4 Then
                    ' Only one FMS01 line is skipped. The line read in its place is not tested
                    ' again and does not pass through the marker removal above, but its CR and LF
                    ' are still stripped next.
                    If sImportLineBuffer.Substring(0, 5) = "FMS01" Then
                        sImportLineBuffer = oFile.ReadLine()
                    End If
                End If
                ' ReadLine already drops the terminator; this also removes any CR or LF left
                ' inside the text so they do not count toward the 80-character width.
                sImportLineBuffer = Replace(Replace(sImportLineBuffer, vbCr, ""), vbLf, "")
            End If
            ' 28.11.2013
            ' Must handle empty lines
            If Len(sImportLineBuffer) = 0 Then
                ' An empty later line keeps its 80-character slot so the following lines keep
                ' their positions; for example, an empty third line makes characters 161-240 of
                ' the record blank.
                If i = 1 Then
                    ' Allow empty line between multiple records
                    bEmptyLine = True
                Else
                    ' Fill up to 80, and then read on
                    sImportLineBuffer = Space(80)
                End If

            End If
            ' XNET - 29.08.2013
            ' Must handle empty lines which is skipped in the next part!
            If bEmptyLine Then
                ' i stays at 1, so the next iteration reads another candidate first line. If the
                ' stream ends here the record is still empty, and the final check below is skipped
                ' because the buffer is empty.
                sImportLineBuffer = ""
            Else
                ' Asc never receives an empty string here: empty later lines were padded to 80
                ' blanks and an empty first line was handled by the branch above.
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' Only the first line of a record is checked for the AH record type.
                    If i = 1 Then
                        ' First line of a record must be AH
                        If Mid$(sImportLineBuffer, 1, 2) <> "AH" Then
                            ' If BabelImportError returns, execution falls through, and this line
                            ' is still padded and appended, so the record starts with it.
                            sImportRecord = ""
                            If Not oFile.AtEndOfStream Then
                                BabelImportError(BabelFiles.FileType.Telepay2, FilenameImported, sImportLineBuffer, "10012")
                            End If
                        End If

                        ' A first line of exactly 320 characters is taken as a whole record
                        ' already joined on one line. It is returned without padding or further
                        ' reads.
                        If Len(sImportLineBuffer) = 320 Then
                            sImportRecord = sImportLineBuffer
                            Exit Do
                        End If
                    End If
                    ' 16.07.2014 - Added test
                    ' Not all lines follow the 80 char count
                    If Len(sImportLineBuffer) < 80 Then
                        ' Example: a 65-character line gets 15 trailing blanks so the next line
                        ' starts at the right offset.
                        sImportLineBuffer = Mid(sImportLineBuffer & Space(80), 1, 80)
                    Else
                        ' 30.11.2016
                        ' Files from mainframe may have extra blanks on the line. Added next IF/End If
                        If Len(sImportLineBuffer) = 128 And Trim(Mid(sImportLineBuffer, 81, 48)) = "" Then
                            ' A 128-character line whose characters 81-128 are all blank is cut
                            ' back to 80. A 128-character line with data after position 80, or a
                            ' line of any other length over 80, is appended unchanged and shifts
                            ' the lines after it.
                            sImportLineBuffer = Mid(sImportLineBuffer, 1, 80)
                        End If
                    End If

                    sImportRecord = sImportRecord & sImportLineBuffer

                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end
        ' 29.01.2018 - Enhanced next If to ensure to skip ^Z
        If Len(sImportLineBuffer) > 0 Then
            ' After the loop the buffer holds the last line handled; the check is skipped when
            ' that line is empty. A record ended by ^Z gets no check, and what was collected
            ' before the ^Z is returned.
            If Asc(Mid((sImportLineBuffer), 1, 1)) = 26 Then

            Else
                '12.04.2018
                If Mid(sImportRecord, 41, 6) = "BETFOR" Then
                    'OK - do nothing...
                ElseIf Not oFile.AtEndOfStream Then
                    ' A record whose characters 41-46 are not BETFOR is reported with code 10011
                    ' unless the stream is exhausted. In both cases the record collected so far is
                    ' still returned.
                    BabelImportError(BabelFiles.FileType.Telepay, FilenameImported, sImportRecord, "10011")
                End If
            End If
        End If

        ReadTelepayRecord = sImportRecord


    End Function
    ' XNET 28.04.2011
    ' Each line is cut to 80 characters
    Public Function ReadTelepayRalnotixRecord(ByVal oFile As Scripting.TextStream, Optional ByVal bBreakOn80 As Boolean = False) As String

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        ' Joins up to four physical lines, each cut to its first 80 characters. Unlike the reader
        ' above, short lines are not padded, blank lines are not skipped and ^Z is not detected. A
        ' 60-character second line therefore makes the third line start at character 141 instead
        ' of 161.
        sImportLineBuffer = Nothing
        sImportRecord = Nothing
        ' Four ReadLine calls are made unless the stream ends first.
        Do While Not oFile.AtEndOfStream And i < 5
            sImportLineBuffer = oFile.ReadLine
            sImportLineBuffer = Left$(sImportLineBuffer, 80)
            If i = 1 Then
                If Mid$(sImportLineBuffer, 1, 2) <> "AH" Then
                    sImportRecord = Nothing
                    If Not oFile.AtEndOfStream Then
                        BabelImportError(BabelFiles.FileType.Telepay2, FilenameImported, sImportLineBuffer, "10012")
                    End If
                End If

            End If
            ' Concatenating Nothing with a string yields the string, so the Nothing set on entry
            ' needs no separate first-line case.
            sImportRecord = sImportRecord & sImportLineBuffer
            i = i + 1
        Loop 'Bulk loop end
        ReadTelepayRalnotixRecord = sImportRecord
    End Function


    ' XNET 06.03.2012 2.1.3 standard Telepay +
    Public Function ReadTelepayPlusRecord(ByVal oFile As Scripting.TextStream) As String
        ' Number of 80-character lines in the whole record, header included, as read from the
        ' header.
        Dim iLoopRecord As Integer ' 08.03.2012 - changed to integer

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        ' Reads the header first, takes the line count from its characters 39-40 and then reads
        ' the remaining lines, padding each to 80. Example: 05 in positions 39-40 gives the header
        ' plus four more lines, 400 characters in all.
        sImportLineBuffer = ""
        sImportRecord = ""
        ' 05.09.2013 FIX!
        sImportLineBuffer = oFile.ReadLine ' For at ny record skal settes igang ==> Read next line!!

        ' Must know the length of total record before we shall read!
        ' But - check first for BETYPE = "AH"
        If Mid$(sImportLineBuffer, 1, 2) <> "AH" And Mid$(sImportLineBuffer, 6, 2) <> "TK" Then
            ' The header is rejected only when it has neither AH at positions 1-2 nor TK at 6-7;
            ' either marker alone lets it through. No report is made when the header is the last
            ' line of the stream.
            sImportRecord = ""
            If Not oFile.AtEndOfStream Then
                BabelImportError(BabelFiles.FileType.TelepayPlus, FilenameImported, sImportLineBuffer, "10012")
            End If
        End If

        ' Telepay+ = Number of lines in the record is kept in position 39-40 of the header
        iLoopRecord = Val(Mid$(sImportLineBuffer, 39, 2))
        ' Loop for each "80 char row"
        Do While Not oFile.AtEndOfStream And i < iLoopRecord + 1
            If i > 1 Then
                sImportLineBuffer = oFile.ReadLine
            End If
            ' Short lines are padded so that line n always starts at character (n-1)*80+1; longer
            ' lines are appended unchanged.
            If Len(sImportLineBuffer) < 80 Then
                sImportLineBuffer = Mid(sImportLineBuffer & Space(80), 1, 80)
            End If

            sImportRecord = sImportRecord & sImportLineBuffer
            i = i + 1
        Loop 'Bulk loop end

        ReadTelepayPlusRecord = sImportRecord

    End Function

    ''' <summary>
    ''' Returns one data line padded to 80 characters. There is no As clause, so with Option Strict
    ''' Off the result is an Object holding a String. Empty lines reset i to 1 and are read past,
    ''' and ^Z or end of stream before a data line gives "".
    ''' </summary>
    Public Function ReadDirremRecord(ByRef oFile As Scripting.TextStream)

        ' XNET - 16.04.2013
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    '03.12.2016
                    If Mid(sImportLineBuffer, 1, 4) <> "NY00" And Mid(sImportLineBuffer, 1, 4) <> "NY04" Then
                        ' Accepted record types are NY00, NY04, NY21 and NY01; any other start is
                        ' reported with code 10012.
                        If Mid(sImportLineBuffer, 1, 4) <> "NY21" And Mid(sImportLineBuffer, 1, 4) <> "NY01" Then
                            sImportRecord = ""
                            BabelImportError(BabelFiles.FileType.Dirrem, FilenameImported, sImportLineBuffer, "10012")
                        End If
                    End If
                    ' Padding gives callers a full 80 characters from which to take fields by
                    ' position, even from a short line.
                    If Len(sImportLineBuffer) < 80 Then
                        sImportLineBuffer = Mid(sImportLineBuffer & Space(80), 1, 80)
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end

        ReadDirremRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Returns the first non-empty line, padded to 60 characters, after checking that it starts
    ''' with record type 11, 13, 15, 17 or 19. ^Z or end of stream gives "". No counter is needed,
    ''' because the Exit Do after one accepted line ends the call.
    ''' </summary>
    Public Function ReadBOLSRecord(ByRef oFile As Scripting.TextStream)

        sImportRecord = ""
        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                ' A line with any other first two characters, such as 12, is reported with code
                ' 10012 and is still returned if the call returns.
                If Mid(sImportLineBuffer, 1, 2) <> "11" And Mid(sImportLineBuffer, 1, 2) <> "13" And Mid(sImportLineBuffer, 1, 2) <> "15" And Mid(sImportLineBuffer, 1, 2) <> "17" And Mid(sImportLineBuffer, 1, 2) <> "19" Then
                    sImportRecord = ""
                    BabelImportError(BabelFiles.FileType.BOLS, FilenameImported, sImportLineBuffer, "10012")
                End If
                ' Example: a 45-character line gets 15 trailing blanks.
                If Len(sImportLineBuffer) < 60 Then
                    sImportLineBuffer = Mid(sImportLineBuffer & Space(60), 1, 60)
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop

        ReadBOLSRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Returns the first non-empty line that starts with BOLS; or BOLSTOTAL;. The loop has no
    ''' end-of-stream test and calls ReadLine at once, so the caller must know that lines remain.
    ''' sImportRecord is not cleared on entry, so a ^Z line returns whatever an earlier call left in
    ''' it.
    ''' </summary>
    Public Function ReadQUANERIA_BOLSRecord(ByRef oFile As Scripting.TextStream)

        Do
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                ' BOLSTOTAL; does not start with BOLS; because the fifth characters differ, so it
                ' needs its own test.
                If Mid(sImportLineBuffer, 1, 5) <> "BOLS;" And Mid(sImportLineBuffer, 1, 10) <> "BOLSTOTAL;" Then
                    sImportRecord = ""
                    BabelImportError(BabelFiles.FileType.QUANERIABOLS, FilenameImported, sImportLineBuffer, "10012")
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop

        ReadQUANERIA_BOLSRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Builds a logical line character by character. A line ends only at CR followed by LF, or at
    ''' end of stream, so a lone CR or LF inside the data is kept and then dropped. Example:
    ''' OCR;a&lt;LF&gt;b&lt;CR&gt;&lt;LF&gt; becomes OCR;ab. Blank lines are read past, and the
    ''' first real line must start with OCR;, OTHER; or OCRTOTAL;.
    ''' </summary>
    Public Function ReadSGClientReportingRecord(ByRef oFile As Scripting.TextStream)

        ' This one is linefeed-sensitive (standard)
        ' One "row" might extend the crlf

        sImportLineBuffer = ""
        Do
            ' Read line-by-line
            ' and verify/inspect each line before continue
            Do
                ' Stops without reading when nothing is left; the buffer then keeps whatever was
                ' gathered so far.
                If oFile.AtEndOfStream Then
                    Exit Do
                End If

                ' Reading one character at a time lets the CR-LF pair be seen before the line is
                ' cut.
                sImportLineBuffer = sImportLineBuffer & oFile.Read(1)
                ' At end of stream the last line is closed even without a trailing CR-LF.
                If Right(sImportLineBuffer, 2) = vbCrLf Or oFile.AtEndOfStream Then
                    ' 13.12.2018
                    sImportLineBuffer = Replace(Replace(sImportLineBuffer, vbCr, ""), vbLf, "")
                    Exit Do
                End If
            Loop


            ' Reaching end of stream with nothing gathered ends the call with "". An empty line
            ' with more data after it just lets the outer loop gather the next line.
            If Len(sImportLineBuffer) = 0 Then
                If oFile.AtEndOfStream Then
                    sImportRecord = ""
                    Exit Do
                End If

            Else
                ' On ^Z, sImportRecord is not set in this call, so the caller gets the value left
                ' by the previous call.
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                ' OCRTOTAL; is tested separately because its fourth character is T, not the
                ' semicolon that OCR; requires.
                If Not (Mid(sImportLineBuffer, 1, 4) = "OCR;") And Not (Mid(sImportLineBuffer, 1, 6) = "OTHER;") _
                    And Not (Mid(sImportLineBuffer, 1, 9) = "OCRTOTAL;") Then

                    sImportRecord = ""
                    BabelImportError(BabelFiles.FileType.SG_ClientReporting, FilenameImported, sImportLineBuffer, "10012")
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop


        ReadSGClientReportingRecord = sImportRecord

    End Function
    ' XNET - 28.05.2015
    Public Function ReadPeriodiskaBetalningarFinlandRecord(ByRef oFile As Scripting.TextStream) As String

        ' Returns the first non-empty line that passes the record check; ^Z or end of stream ends
        ' the call. A line is accepted if it starts with 1 or 9, or if it is exactly 80 characters
        ' long. Example: a 79-character line starting with 5 is rejected, while an 80-character
        ' line starting with 5 passes.
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream

            ' Read line-by-line
            ' and verify/inspect each line before continue
            sImportLineBuffer = oFile.ReadLine
            ' 26.02.2018 - Covering empty lines!
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                ' A rejected line that is not the last one is reported with code 10012 and still
                ' returned if the call returns. A rejected last line becomes "" without a report.
                If Not Mid(sImportLineBuffer, 1, 1) = "1" And Not Mid(sImportLineBuffer, 1, 1) = "9" And Not Len(sImportLineBuffer) = 80 Then
                    sImportRecord = ""
                    If Not oFile.AtEndOfStream Then
                        BabelImportError(BabelFiles.FileType.Periodiska_Betalningar, FilenameImported, sImportLineBuffer, "10012")
                    Else
                        sImportLineBuffer = ""
                    End If
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop

        ReadPeriodiskaBetalningarFinlandRecord = sImportRecord


    End Function
    ''' <summary>
    ''' Returns the first non-empty line and checks that it starts with LM02 or LM03. A rejected
    ''' line before the last is reported with code 10012 and still returned if the call returns; a
    ''' rejected last line becomes "" without a report. The As Object declaration means callers
    ''' receive the String as an Object.
    ''' </summary>
    Public Function ReadLM_Domestic_FinlandRecord(ByRef oFile As Scripting.TextStream, Optional ByRef sSpecial As String = "") As Object

        ' 2 part file
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream


            sImportLineBuffer = oFile.ReadLine
            ' 26.02.2018 - Covering empty lines!
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                If Mid(sImportLineBuffer, 1, 4) <> "LM02" And Mid(sImportLineBuffer, 1, 4) <> "LM03" Then
                    sImportRecord = ""
                    If Not oFile.AtEndOfStream Then
                        BabelImportError(BabelFiles.FileType.LM_Domestic_Finland, FilenameImported, sImportLineBuffer, "10012")
                    Else
                        sImportLineBuffer = ""
                    End If
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop


        ReadLM_Domestic_FinlandRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Returns the next non-empty record. Records are read as lines, except for the VALROREN_DK,
    ''' KRAFT_DK and NOCRLF variants, which read fixed blocks of iNoOfChars characters. Empty
    ''' results are read past, and ^Z gives "" because both fields were cleared on entry.
    ''' </summary>
    Public Function ReadErhvervsgiroRecord(ByRef oFile As Scripting.TextStream, Optional ByRef sSpecial As String = "", Optional ByRef iNoOfChars As Short = 0) As Object

        ' Some special variants have no line breaks and are read with a fixed number of characters
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream
            'XNET 01.07.2011 - Added next IF and Else
            If sSpecial = "VALROREN_DK" Or sSpecial = "KRAFT_DK" Or sSpecial = "NOCRLF" Then
                ' For these variants, iNoOfChars must be the record width. Line breaks inside a
                ' block stay in it, since only ReadLine drops terminators.
                sImportLineBuffer = oFile.Read(iNoOfChars)
            Else
                sImportLineBuffer = oFile.ReadLine
            End If
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                ' A line is accepted when it starts "000" and is longer than 20 characters. A bad
                ' last line becomes "" without a report.
                ' The position-8 test stays a no-op: record types 10, 20, 30 and 41x carry 1-4 there.
                If Not (Mid(sImportLineBuffer, 1, 3) = "000" And InStr(Mid(sImportLineBuffer, 8, 1), "12345") = 0 And Len(sImportLineBuffer) > 20) Then
                    sImportRecord = ""
                    If Not oFile.AtEndOfStream Then
                        BabelImportError(BabelFiles.FileType.ErhvervsGiro_Udbetaling, FilenameImported, sImportLineBuffer, "10012")
                    Else
                        sImportLineBuffer = ""
                    End If
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop


        ReadErhvervsgiroRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Returns the first non-empty line and reports it with code 10012 unless it starts with LUM2.
    ''' Unlike the LM reader, the check also runs on the last line of the stream, and the line is
    ''' still returned if BabelImportError returns. ^Z or end of stream gives "".
    ''' </summary>
    Public Function ReadLUM_International_FinlandRecord(ByRef oFile As Scripting.TextStream) As Object

        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream


            sImportLineBuffer = oFile.ReadLine
            ' 26.02.2018 - Covering empty lines!
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                If Mid(sImportLineBuffer, 1, 4) <> "LUM2" Then
                    sImportRecord = ""
                    BabelImportError(BabelFiles.FileType.LUM_International_Finland, FilenameImported, sImportLineBuffer, "10012")
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop

        ReadLUM_International_FinlandRecord = sImportRecord

    End Function

    ''' <summary>
    ''' Returns one 80-character record per call. Accepted types are NY00, NY01, NY02, NY09 and
    ''' NY21; others are reported with code 10012. Empty lines reset i to 1 and are read past, ^Z or
    ''' end of stream gives "", and short lines are padded to 80 with blanks.
    ''' </summary>
    Public Function ReadAutogiroRecord(ByRef oFile As Scripting.TextStream) As Object

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Mid(sImportLineBuffer, 1, 4) <> "NY00" And Mid(sImportLineBuffer, 1, 4) <> "NY01" And Mid(sImportLineBuffer, 1, 4) <> "NY02" And Mid(sImportLineBuffer, 1, 4) <> "NY09" And Mid(sImportLineBuffer, 1, 4) <> "NY21" Then
                        sImportRecord = ""
                        BabelImportError(BabelFiles.FileType.AutoGiro, FilenameImported, sImportLineBuffer, "10012")

                    End If
                    If Len(sImportLineBuffer) < 80 Then
                        sImportLineBuffer = Mid(sImportLineBuffer & Space(80), 1, 80)
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end

        ReadAutogiroRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Follows the same single-line pattern with extra skips. Empty lines and FMS01 lines carrying
    ''' NOKRE101 at positions 18-25 leave i at 1 and are read past. A line containing the no-return
    ''' text ends the call with "", since sImportRecord is still empty.
    ''' </summary>
    Public Function ReadOCRRecord(ByRef oFile As Scripting.TextStream) As Object

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
                ' 24.10.2013 - added next elseif
                ' Some OCR files start with an FMS01 line
            ElseIf Left$(sImportLineBuffer, 5) = "FMS01" And Mid$(sImportLineBuffer, 18, 8) = "NOKRE101" Then
                ' skip this line
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                ElseIf InStr(1, sImportLineBuffer, "INGEN RETUR FOR ANGITTE PARAMETERE", vbTextCompare) <> 0 Then
                    ' 25.04.2013
                    ' "INGEN RETUR..." may also be the last line in a file
                    Exit Do
                Else
                    ' XNET 09.04.2015
                    ' Rewrote next if.
                    If Mid(sImportLineBuffer, 1, 4) <> "NY00" And Mid(sImportLineBuffer, 1, 4) <> "NY09" _
                        And Mid(sImportLineBuffer, 1, 4) <> "NY21" And Mid(sImportLineBuffer, 1, 4) <> "NY02" _
                        And Mid(sImportLineBuffer, 1, 4) <> "NY01" Then
                        sImportRecord = ""
                        ' NY04 sets i to 0; after the increment below, i is 1 again, so the loop
                        ' reads the next line, which replaces this one without a report. If NY04
                        ' is the last line of the stream, the loop ends and that padded NY04 line
                        ' is returned.
                        If Mid(sImportLineBuffer, 1, 4) = "NY04" Then
                            i = 0
                        Else
                            BabelImportError(BabelFiles.FileType.OCR, FilenameImported, sImportLineBuffer, "10012")
                        End If

                    End If
                    If Len(sImportLineBuffer) < 80 Then
                        sImportLineBuffer = Mid(sImportLineBuffer & Space(80), 1, 80)
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end

        ReadOCRRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Returns sImportLineBuffer: the first line starting FI0 other than FI04. FI04 lines are read
    ''' past silently, and lines not starting FI0 are reported with code 10011 and read past. A line
    ''' shorter than 5 characters at end of stream gives "". If the stream ends on an FI04 line or a
    ''' rejected line, that line is returned.
    ''' </summary>
    Public Function ReadSEK2Record(ByRef oFile As Scripting.TextStream) As Object

        ' Can run from several files - must check record type
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            ' AndAlso keeps Asc from seeing an empty string; an empty line that is not the last
            ' then fails the FI0 test and is reported.
            If Len(sImportLineBuffer) > 0 AndAlso Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                Exit Do
            End If
            If Len(sImportLineBuffer) < 5 And oFile.AtEndOfStream Then
                sImportLineBuffer = ""
                Exit Do
            End If
            If Not Mid(sImportLineBuffer, 1, 3) = "FI0" Then
                sImportRecord = ""
                BabelImportError(BabelFiles.FileType.SEK2, FilenameImported, sImportLineBuffer, "10011")
            Else
                If Mid(sImportLineBuffer, 1, 4) = "FI04" Then
                    ' Continue reading
                Else
                    Exit Do
                End If
            End If
        Loop 'Bulk loop end

        ReadSEK2Record = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Single-line reader for 559-character records that must start with PX. Blank lines are read
    ''' past, ^Z or end of stream gives "", and short lines are padded to 559 so positions near the
    ''' end can be read.
    ''' </summary>
    Public Function ReadCodaRecord(ByRef oFile As Scripting.TextStream) As Object

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Mid(sImportLineBuffer, 1, 2) <> "PX" Then
                        sImportRecord = ""
                        BabelImportError("CODA", FilenameImported, sImportLineBuffer, "10012")
                    End If
                    ' Example: a 540-character line gets 19 trailing blanks.
                    If Len(sImportLineBuffer) < 559 Then
                        sImportLineBuffer = Mid(sImportLineBuffer & Space(559), 1, 559)
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end

        ReadCodaRecord = sImportRecord

    End Function

    ''' <summary>
    ''' Returns the first line starting with PX or PM. Every other non-empty line is reported with
    ''' code 10011, cleared and read past, and blank lines are skipped. If the stream ends without a
    ''' match, "" is returned.
    ''' </summary>
    Public Function ReadVALMELORRecord(ByRef oFile As Scripting.TextStream) As Object

        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                ' XNET 22.12.2010
                ' FIX: Added readline for recordpointer
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Mid(sImportLineBuffer, 1, 2) <> "PX" And Mid(sImportLineBuffer, 1, 2) <> "PM" Then
                        BabelImportError("VALMELOR", FilenameImported, sImportLineBuffer, "10011")
                        sImportLineBuffer = ""
                    Else
                        Exit Do
                    End If
                End If
            End If
        Loop

        ReadVALMELORRecord = sImportLineBuffer

    End Function
    ''' <summary>
    ''' As Object, so the String comes back boxed; the tests below skip every unwanted line without
    ''' any report.
    ''' </summary>
    Public Function ReadISS_LonnsTrekkRecord(ByRef oFile As Scripting.TextStream) As Object

        ' Each line goes through the tests in this order: empty, ^Z, layout, amount, length. The
        ' first test that fails decides, and the loop moves on to the next line.
        sImportLineBuffer = ""
        sImportRecord = ""

        ' The file structure is fixed length 200 char,
        ' but lines are not filled up, so they may be shorter.
        ' A valid line has a numeric first char, a "0" as
        ' char 13 and a numeric char 14.

        Do While Not oFile.AtEndOfStream


            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                ' Val reads characters 83-91 as a number and ignores blanks. An all-zero or
                ' all-blank field counts as 0, and so does a line too short to reach position 83
                ' that passed the layout test.
                If Not IsNumeric(Left$(sImportLineBuffer, 1)) Or Not Mid$(sImportLineBuffer, 13, 1) = "0" Or Not IsNumeric(Mid$(sImportLineBuffer, 14, 1)) Then
                    ' Skip line
                    sImportRecord = ""
                    ' changed 17.08.2015 from IsNumeric to Val
                ElseIf Val(Mid(sImportLineBuffer, 83, 9)) = 0 Then
                    ' XNET 09.11.2011 - Skip lines where the amount is 0
                    sImportRecord = ""
                Else
                    ' Only a valid line longer than 200 characters is returned. Valid lines of 200
                    ' or fewer are passed over without a report, and at end of stream "" is
                    ' returned.
                    ' The 200 stays: Payment.ReadISS_LonnsTrekk takes the receiver's account from 210-220.
                    If Len(sImportLineBuffer) > 200 Then
                        sImportRecord = sImportLineBuffer
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadISS_LonnsTrekkRecord = sImportRecord

    End Function
    ' XNET 09.08.2012
    Public Function ReadSRI_AccessRecord(ByRef oFile As Scripting.TextStream) As Object

        ' Returns the first line starting with a double quote followed by a digit, such as
        ' "12";"Name";... . Blank lines, lines starting with a semicolon and all other lines are
        ' read past; ^Z, or running out of lines, gives "".
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream


            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                ' If first char is ";" , then remove
                ' - First column is ID (recordnumber)
                ' - next ones header (first line) or content (next lines)
                ' - last one(s?) is user-defined. Which may contain value or not
                If Mid(sImportLineBuffer, 1, 1) = ";" Then
                    sImportLineBuffer = ""
                End If
                If Left(sImportLineBuffer, 1) = """" And IsNumeric(Mid(sImportLineBuffer, 2, 1)) Then
                    sImportRecord = sImportLineBuffer
                    Exit Do
                Else
                    sImportLineBuffer = ""
                End If
            End If

        Loop


        ReadSRI_AccessRecord = sImportRecord


    End Function
    Public Function ReadMitavioMediaExcelRecord(ByRef oFile As Scripting.TextStream) As Object

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        ' Returns one accepted line per call; i < 2 means a line has been taken. A line starting
        ' with a semicolon, or for which xDelim(line, ";", 11) starts with J or j, is blanked and
        ' i is set to 0, so the increment leaves it at 1 and the loop reads on. If that line was
        ' the last one, "" is returned.
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream And i < 2
            ' Skip first line - heading - 13.07.2018
            If oFile.Line = 1 Then
                ' Line is 1 only before anything has been read from this stream, so the heading is
                ' skipped once per opened file, on the first call.
                oFile.SkipLine()
            End If
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else

                    If Mid(sImportLineBuffer, 1, 1) = ";" Then
                        ' 29.12.2015 - added i = 0
                        sImportLineBuffer = ""
                        i = 0
                    End If
                    ' 05.08.2015 Skip record if column 11 starts with J
                    Select Case UCase(Left(xDelim(sImportLineBuffer, ";", 11), 1))
                        Case "J"
                            sImportLineBuffer = ""
                            i = 0
                    End Select
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If

        Loop 'Bulk loop end


        ReadMitavioMediaExcelRecord = sImportRecord

    End Function
    Public Function ReadCaltetiaRecord(ByRef oFile As Scripting.TextStream) As Object

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        ' Returns the first line that is not blank and does not start with a comma. Comma lines
        ' are blanked and i is reset to 0 so the loop reads again; ^Z or end of stream gives "".
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else

                    If Mid(sImportLineBuffer, 1, 1) = "," Then
                        sImportLineBuffer = ""
                        i = 0
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If

        Loop 'Bulk loop end

        ReadCaltetiaRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Scans lines until one marks the start of a block, then returns that line after character
    ''' replacement. Unlike most readers here, a blank line ends the scan and is returned. At end of
    ''' stream the last line read is returned even if it matched nothing. Lines matching none of the
    ''' tests are read past.
    ''' </summary>
    Public Function ReadBECRecord(ByRef oFile As Scripting.TextStream) As Object

        ' XNET 11.11.2011
        ' New version - written due to problems with reading from Miderel Denmark

        sImportRecord = ""

        Do While Not oFile.AtEndOfStream
            sImportRecord = oFile.ReadLine

            ' Read until a header line, the first line starts with ":FI351" or ":241" or ":"
            ' or "AH100" as first value
            If Len(Trim(sImportRecord)) = 0 Then
                ' The blank line, spaces included, is what the caller receives.
                Exit Do
            Else
                If Asc(Mid(sImportRecord, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                ElseIf Mid(sImportRecord, 1, 3) = "351" Or Mid(sImportRecord, 1, 3) = "355" Or Mid(sImportRecord, 1, 3) = "356" _
                    Or Mid(sImportRecord, 1, 3) = "357" Or Mid(sImportRecord, 1, 3) = "358" Or (Left(sImportRecord, 2) = "20" And Len(sImportRecord) < 26) Then
                    '23.04.2013
                    Exit Do
                ElseIf Mid(sImportRecord, 1, 6) = ":FI351" Or Mid(sImportRecord, 1, 6) = ":UD355" Or Mid(sImportRecord, 1, 6) = ":UD356" Or _
                    Mid(sImportRecord, 1, 6) = ":FI357" Or Mid(sImportRecord, 1, 6) = ":UD358" Or _
                    (Left(sImportRecord, 5) = "AH100" And Len(Trim(sImportRecord)) < 72) Or _
                    Mid(sImportRecord, 1, 8) = ":ACCOUNT" Or Mid(sImportRecord, 1, 5) = ":DATE" Then
                    ' Headers accepted here are :FI351, :UD355, :UD356, :FI357, :UD358, :ACCOUNT,
                    ' :DATE, and AH100 lines whose trimmed length is under 72. The unprefixed 351
                    ' and 355-358 lines, and lines starting 20 that are shorter than 26
                    ' characters, are caught by the previous test.
                    Exit Do
                End If
            End If

        Loop

        ' XNET 09.01.2013
        ' Must replace "$}\{@#" with Norwegian characters due to some Danish banks
        If InStr(sImportRecord, "$", vbTextCompare) > 0 Then sImportRecord = Replace(sImportRecord, "$", "Å")
        If InStr(sImportRecord, "}", vbTextCompare) > 0 Then sImportRecord = Replace(sImportRecord, "}", "å")
        If InStr(sImportRecord, "Ý", vbTextCompare) > 0 Then sImportRecord = Replace(sImportRecord, "Ý", "ø") ' 17.09.2015 - changed from ý to Ý
        If InStr(sImportRecord, "\", vbTextCompare) > 0 Then sImportRecord = Replace(sImportRecord, "\", "Ø")
        If InStr(sImportRecord, "@", vbTextCompare) > 0 Then sImportRecord = Replace(sImportRecord, "@", "Ø")
        If InStr(sImportRecord, "{", vbTextCompare) > 0 Then sImportRecord = Replace(sImportRecord, "{", "æ")
        If InStr(sImportRecord, "#", vbTextCompare) > 0 Then sImportRecord = Replace(sImportRecord, "#", "Æ")

        ReadBECRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Returns the first non-blank line that is not the column heading; ^Z or end of stream gives
    ''' "". oFile has no type, so with Option Strict Off its members are bound at run time. The
    ''' heading is found from its first nine characters with quotes removed: both "BACHNUMB";... and
    ''' BACHNUMBER;... reduce to BACHNUMB.
    ''' </summary>
    Public Function ReadWelteRixRecord(ByRef oFile) As Object

        sImportLineBuffer = ""
        sImportRecord = ""

        Do While oFile.AtEndOfStream = False
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                ElseIf Left(Replace(Mid$(sImportLineBuffer, 1, 9), """", ""), 8) = "BACHNUMB" Then
                    ' Skip the heading line
                    sImportLineBuffer = ""
                Else
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If

        Loop


        ReadWelteRixRecord = sImportRecord

    End Function
    ' XNET - 12.12.2014 added sSpecial
    ' Default: ----------- Stops at empty line
    ' TELRIRO_LB - - - - - Will not stop at empty lines, but at the footer line.
    Public Function ReadLeverantorsbetalningarRecord(ByRef oFile As Scripting.TextStream, Optional ByRef sSpecial As String = "") As String

        ' Returns the first line whose first character is a digit, after NUL characters and the
        ' two-character prefix tested below are removed; blank and non-numeric lines are read
        ' past. sImportRecord is not cleared on entry, so when no line qualifies, the value from
        ' an earlier call is returned.
        sImportLineBuffer = ""
        ' XNET 06.06.2012 - ÿþ seems to be a part of the txt-file for Leverantorsbetalningar

        Do While Not oFile.AtEndOfStream


            sImportLineBuffer = oFile.ReadLine
            ' 06.03.2013
            sImportLineBuffer = Replace(sImportLineBuffer, Chr(0), "")
            ' Only a leading occurrence is removed; the same characters later in a line are kept.
            If Left$(sImportLineBuffer, 2) = "ÿþ" Then
                sImportLineBuffer = Mid$(sImportLineBuffer, 3)
            End If
            If Len(Trim(sImportLineBuffer)) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' XNET 12.12.2014
                    ' 23.09.2021 - added vbCr, some files end with vbCrLf
                    If sSpecial = "TELRIRO_LB" Then sImportLineBuffer = sImportLineBuffer.Trim.Replace(vbCr, "")
                    ' All lines that not begin with a numeric first char are removed
                    If Not IsNumeric(Left(sImportLineBuffer, 1)) Then
                        ' Only a line with a digit first is returned. For TELRIRO_LB it was
                        ' trimmed first, so leading blanks do not hide the digit.
                        sImportLineBuffer = ""
                    Else
                        sImportRecord = sImportLineBuffer
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadLeverantorsbetalningarRecord = sImportRecord

    End Function
    Public Function ReadExcelRecord(ByRef oFile As Scripting.TextStream) As Object


        ' Returns the first non-blank line that does not start with a semicolon. Such lines are
        ' blanked and i is set to 0, so the increment sends the loop round again; ^Z or end of
        ' stream gives "".
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else

                    If Mid(sImportLineBuffer, 1, 1) = ";" Then
                        ' Error!!
                        sImportLineBuffer = ""
                        i = 0
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If

        Loop 'Bulk loop end

        ReadExcelRecord = sImportRecord

    End Function
    Public Function ReadDanskeBankTeleServiceRecord(ByRef oFile As Scripting.TextStream) As String

        ' Returns the first non-blank line starting with CMM, quoted ("CMM") or not. Other lines
        ' are cleared and read past, so end of stream without a match gives "".
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 5) = """CMM""" Or Left(sImportLineBuffer, 3) = "CMM") Then
                        sImportLineBuffer = ""
                    Else
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadDanskeBankTeleServiceRecord = sImportLineBuffer

    End Function
    Public Function ReadDanskeBankLokaleDanskeRecord(ByRef oFile As Scripting.TextStream) As String

        ' Returns the first non-blank line starting with one of the quoted record names CMBO,
        ' CMUO, CMUONO, CMUOSE, CMNI or CMSI; everything else is cleared and read past.
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 6) = """CMBO""" Or Left(sImportLineBuffer, 6) = """CMUO""" _
                            Or Left(sImportLineBuffer, 8) = """CMUONO""" Or Left(sImportLineBuffer, 8) = """CMUOSE""" _
                            Or Left(sImportLineBuffer, 6) = """CMNI""" Or Left(sImportLineBuffer, 6) = """CMSI""") Then
                        ' The six-character tests include the closing quote, so "CMUONO" does not
                        ' match "CMUO" (its sixth character is N, not a quote) and needs its own
                        ' eight-character test.
                        sImportLineBuffer = ""
                    Else
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadDanskeBankLokaleDanskeRecord = sImportLineBuffer

    End Function
    Public Function ReadSydbankDanskeRecord(ByRef oFile As Scripting.TextStream) As String

        ' XNET 29.08.2013
        sImportLineBuffer = ""

        ' Reads past every non-blank line until one starts with a quote followed by IB0, such as
        ' "IB030...; end of stream without a match returns "".
        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 4) = """IB0") Then
                        sImportLineBuffer = ""
                    Else
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadSydbankDanskeRecord = sImportLineBuffer

    End Function
    Public Function ReadFentaNorRecord(ByRef oFile As Scripting.TextStream) As String

        ' XNET 24.10.2013
        sImportLineBuffer = ""

        ' Accepts 003 unquoted at the start, or the quoted codes "008" and "009". A quoted "003"
        ' line does not match and is read past.
        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 3) = "003" Or Left(sImportLineBuffer, 5) = """008""" Or Left(sImportLineBuffer, 5) = """009""") Then
                        sImportLineBuffer = ""
                    Else
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadFentaNorRecord = sImportLineBuffer

    End Function
    ' XNET 21.07.2018
    Public Function ReadNSARecord(ByRef oFile As Scripting.TextStream) As String

        sImportLineBuffer = ""

        ' Only lines starting with the quoted code "010" are returned; an unquoted 010 line is
        ' read past.
        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 5) = """010""") Then
                        sImportLineBuffer = ""
                    Else
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadNSARecord = sImportLineBuffer

    End Function
    ' XNET 30.03.2016
    Public Function ReadMiderelDK_EDIRecord(ByRef oFile As Scripting.TextStream) As String

        sImportLineBuffer = ""

        ' Reads past every line until one starts with UBT, in any case under Option Compare Text.
        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 3) = "UBT") Then
                        sImportLineBuffer = ""
                    Else
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadMiderelDK_EDIRecord = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Uses the same logic as the BACHNUMB-heading reader above: it returns the first non-blank,
    ''' non-heading line from a late-bound oFile, and ^Z or end of stream gives "".
    ''' </summary>
    Public Function ReadBACSforTBIRecord(ByRef oFile) As Object

        sImportLineBuffer = ""
        sImportRecord = ""

        Do While oFile.AtEndOfStream = False
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                ElseIf Left(Replace(Mid$(sImportLineBuffer, 1, 9), """", ""), 8) = "BACHNUMB" Then
                    sImportLineBuffer = ""
                Else
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If
        Loop

        ReadBACSforTBIRecord = sImportRecord

    End Function
    ''' <summary>
    ''' Returns the next line with at least two non-blank characters. A shorter line before the end
    ''' either ends the call and is returned as read (the default) or, with
    ''' bContinueToReadWhenEmptyLine, is read past; at end of stream it becomes "". A ^Z line makes
    ''' the reader consume the rest of the stream and return "", so later calls find the stream at
    ''' its end.
    ''' </summary>
    Public Function ReadGenericRecord(ByRef oFile As Scripting.TextStream, Optional ByRef bContinueToReadWhenEmptyLine As Boolean = False) As String

        'Use for general reading of records
        ' Will return the first row
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream
            ' XNET 01.10.2013
            ' Continue to read loop if length = 0 (empty record)
            sImportLineBuffer = oFile.ReadLine
            ' Example: a line holding just X, or blanks around a single semicolon, has a trimmed
            ' length of 1 and counts as empty.
            If Len(Trim(sImportLineBuffer)) < 2 Then
                If Not oFile.AtEndOfStream Then
                    If bContinueToReadWhenEmptyLine Then

                    Else
                        Exit Do
                    End If
                Else
                    sImportLineBuffer = ""
                End If
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    ' XNET 22.01.2013 - added next loop to cover for empty lines after ^Z
                    Do While Not oFile.AtEndOfStream
                        sImportLineBuffer = oFile.ReadLine
                    Loop
                    sImportLineBuffer = ""
                End If
                Exit Do
            End If
        Loop

        ReadGenericRecord = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Works like the generic reader, but a data line that does not end in an amount with two
    ''' decimals is joined with up to two following lines. Example: A;B;Text is joined to the next
    ''' line, while A;B;100.00 is complete because its third-last character is a dot and its last
    ''' two are digits. Lines starting INVOICES are never joined.
    ''' </summary>
    Public Function ReadAlnetroRecord(oFile As TextStream, Optional ByVal bContinueToReadWhenEmptyLine As Boolean = False) As String

        'Use for general reading of records
        ' Will return the first row
        sImportLineBuffer = Nothing

        Do While Not oFile.AtEndOfStream
            ' XNET 01.10.2013
            ' Continue to read loop if length = 0 (empty record)
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) < 2 Then
                If Not oFile.AtEndOfStream Then
                    If bContinueToReadWhenEmptyLine Then

                    Else
                        Exit Do
                    End If
                Else
                    sImportLineBuffer = Nothing
                End If
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    ' XNET 22.01.2013 - added next loop to cover for empty lines after ^Z
                    Do While Not oFile.AtEndOfStream
                        sImportLineBuffer = oFile.ReadLine
                    Loop
                    sImportLineBuffer = ""
                    Exit Do
                End If
                ' A complete line ends with an amount with two decimals
                If (Mid(sImportLineBuffer, Len(sImportLineBuffer) - 2, 1) <> "." Or Not vbIsNumeric(Right$(sImportLineBuffer, 2))) And Left$(sImportLineBuffer, 8) <> "INVOICES" Then
                    ' Line continues on the next line
                    sImportLineBuffer = sImportLineBuffer & oFile.ReadLine
                    ' After one join, the same test runs on the joined text, and a third line is
                    ' appended at most once. A record therefore spans no more than three physical
                    ' lines.
                    If (Mid(sImportLineBuffer, Len(sImportLineBuffer) - 2, 1) <> "." Or Not vbIsNumeric(Right$(sImportLineBuffer, 2))) And Left(sImportLineBuffer, 8) <> "INVOICES" Then
                        ' Read one more line
                        ' 13.01.2020 - added Left$(sImportLineBuffer, 8) <> "INVOICES" to avoid one more read
                        sImportLineBuffer = sImportLineBuffer & oFile.ReadLine
                    End If
                End If
                Exit Do
            End If
        Loop

        Return sImportLineBuffer


    End Function
    ''' <summary>
    ''' The ByRef parameter sImportLineBuffer hides the module field of that name, so the caller's
    ''' own buffer is topped up and returned, and the caller takes records from its front. While
    ''' fewer than 1000 characters are held, 2000 more are read and all CR and LF removed. Example:
    ''' with 900 held and enough text left, the buffer grows to 2900 characters minus line breaks.
    ''' </summary>
    Public Function ReadDTAUSRecord(ByRef oFile As Scripting.TextStream, ByRef sImportLineBuffer As String) As String

        ' Keep at least 1000 characters in the buffer
        If Len(sImportLineBuffer) < 1000 Then
            If Not oFile.AtEndOfStream Then
                sImportLineBuffer = sImportLineBuffer & oFile.Read(2000)
                'XNET 25.02.2020
                'Remove line breaks from the read buffer
                sImportLineBuffer = Replace(Replace(sImportLineBuffer, vbCr, ""), vbLf, "")
            Else
                ' The 128-character minimum applies only once the stream is exhausted: a shorter
                ' remainder is passed to PadRight with 128.
                If Len(sImportLineBuffer) < 128 Then
                    sImportLineBuffer = PadRight(sImportLineBuffer, 128)
                End If
            End If
        End If

        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Returns the first non-blank line without any validation. If the stream ends first, the last
    ''' line read is returned even when it is blank.
    ''' </summary>
    Public Function ReadMiderelUnitelRecord(ByRef oFile As Scripting.TextStream) As String

        sImportLineBuffer = ""
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then

            Else
                Exit Do
            End If

        Loop

        ReadMiderelUnitelRecord = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Returns the first line holding at least 64 semicolons, counted as the length lost when they
    ''' are removed. Example: a 300-character line that shrinks to 234 has 66 and is accepted. Lines
    ''' with fewer are cleared and read past; a final blank line is returned as read.
    ''' </summary>
    Public Function ReadShipNetRecord(ByRef oFile As Scripting.TextStream) As String

        ' Have to find the first record with at least 64 ";"

        sImportLineBuffer = ""
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then

            ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) < 64 Then ' Skip all with count(";") < 64
                sImportLineBuffer = ""
            Else
                Exit Do
            End If

        Loop

        ReadShipNetRecord = sImportLineBuffer

    End Function
    ' Added 28.03.2013
    Public Function ReadCitiDirectUSFlatFileRecord(ByRef oFile As Scripting.TextStream) As String

        ' Reads exactly one line per call and returns it, or THE_END when the stream is already
        ' exhausted, so callers can tell end of file from an empty line. The checks below report a
        ' bad line but still return it if BabelImportError returns.
        sImportLineBuffer = ""
        sImportLineBuffer = ""

        If oFile.AtEndOfStream Then
            sImportLineBuffer = "THE_END"
        Else
            sImportLineBuffer = oFile.ReadLine
            ' XNET 02.09.2019
            ' Test if US as second field
            If xDelim(sImportLineBuffer, "#", 2) <> "US" Then
                ' Runs when xDelim(line, "#", 2) is anything other than US; the report uses code
                ' 10020-022.
                BabelImportError("CitiDirect US Flat File", FilenameImported, sImportLineBuffer, "10020-022")
            End If
            '*** Test for Empty record
            If Len(Trim(sImportLineBuffer)) = 0 Then
                ' The empty test comes after the US test, so an empty line can be reported by
                ' both. A valid record has exactly 86 # separators, that is, 87 fields.
                BabelImportError("CitiDirect US Flat File", FilenameImported, sImportLineBuffer, "10034")
            ElseIf Not Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, "#", "")) = 86 Then
                ' Each record must contain exactly 86 separators
                BabelImportError("CitiDirect US Flat File", FilenameImported, sImportLineBuffer, "10034")
            Else
                ' OK
            End If
        End If

        Return sImportLineBuffer

    End Function
    ' XNET 22.05.2014
    Public Function ReadFirst_Union_ACHRecord(ByRef oFile As Scripting.TextStream) As String
        ' Keeps the expected line width between calls. It is set from characters 35-37 of a header
        ' line starting with 1 (094 gives 94), and it is reused for every later line until another
        ' header appears, even across files.
        Static iNoOfChars As Integer

        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine
            ' The header is checked against the width it has just set, so it passes when its own
            ' length matches the value it carries.
            If Left(sImportLineBuffer, 1) = "1" Then
                ' Header record
                ' Get line length from position 35,3
                iNoOfChars = Val(Mid(sImportLineBuffer, 35, 3))
            End If
            ' A line of the wrong width becomes ERROR, or "" when it is the last line; an empty
            ' line before the end is therefore returned as ERROR.
            If Not Len(sImportLineBuffer) = iNoOfChars Then
                If Not oFile.AtEndOfStream Then
                    sImportLineBuffer = "ERROR"
                Else
                    sImportLineBuffer = ""
                End If
            End If
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                Do While Not oFile.AtEndOfStream
                    sImportLineBuffer = oFile.ReadLine
                Loop
                sImportLineBuffer = ""
            End If
            ' The loop body runs at most once, so each call reads one line and returns it, ERROR
            ' or "".
            Exit Do
        Loop

        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Returns one INN or TOT line, read past any lines before it. The line is joined with the next
    ''' line when it is 80 or more characters long after trailing blanks are removed and the next
    ''' line is not itself INN, TOT or ^Z. Example: an 85-character INN line followed by a
    ''' 20-character continuation gives one 105-character result.
    ''' </summary>
    Public Function ReadZenmeTroNattsafeRecordOld(ByRef oFile As Scripting.TextStream) As String
        ' XNET 16.09.2014
        Dim finishLoop As Boolean
        Dim bFirstrecord As Boolean
        Dim sReturn As String

        bFirstrecord = True

        Do While Not oFile.AtEndOfStream

            finishLoop = False
            ' bFirstrecord is a local set True on entry, so every call begins with a fresh
            ' ReadLine, and lines before the first INN or TOT are read past by the outer loop.
            If bFirstrecord Then
                sImportLineBuffer = oFile.ReadLine
            End If
            If (Left(sImportLineBuffer, 3) = "INN") Or (Left(sImportLineBuffer, 3) = "TOT") Then

                ' Lines are not fixed length
                ' Found an "INN8288..."
                ' All following are concatenated until an "^Z"
                sReturn = sImportLineBuffer
                Do While Not oFile.AtEndOfStream
                    ' ^Z inside the scan drains the stream; sReturn keeps what was collected and
                    ' is returned once the outer loop sees the end.
                    If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                        ' Can't read with AtEndOfStream, reads last line
                        Do While Not oFile.AtEndOfStream
                            sImportLineBuffer = oFile.ReadLine
                        Loop
                        sImportLineBuffer = ""
                        Exit Do
                    ElseIf (Left(sImportLineBuffer, 3) = "INN") Or (Left(sImportLineBuffer, 3) = "TOT") Then
                        ' It is a shorter line than 80, due to file from processing-system
                        bFirstrecord = False
                        ' RTrim keeps padding blanks from counting, so an INN line of 70
                        ' characters plus 15 trailing blanks is complete on its own.
                        If Len(RTrim(sImportLineBuffer)) < 80 Then
                            finishLoop = True
                            Exit Do
                        Else
                            sImportLineBuffer = oFile.ReadLine
                        End If
                    Else
                        sReturn = sReturn & sImportLineBuffer
                        finishLoop = True
                        Exit Do
                    End If
                Loop
            End If
            If finishLoop Then
                Exit Do
            End If
        Loop

        Return sReturn

    End Function
    ''' <summary>
    ''' A record is an INN or TOT line, plus the next line appended when that line is neither. The
    ''' line read after the record stays in the module field sImportLineBuffer. When that line is
    ''' INN or TOT it starts the next call's record without a new read, so no other reader may
    ''' change the field between calls of this one.
    ''' </summary>
    Public Function ReadZenmeTroNattsafeRecord(ByRef oFile As Scripting.TextStream) As String
        ' XNET 16.09.2014
        Dim bIsINNOrTOT As Boolean
        Dim sReturn As String


        ' File is NOT fixed length 80
        ' If the buffer already holds an INN or TOT line, start with it
        If Left(sImportLineBuffer, 3) = "INN" Or Left(sImportLineBuffer, 3) = "TOT" Then
            ' bIsINNOrTOT False means the buffer already holds the start of a record, so the first
            ' iteration must not read. It is set True once a non-record line has been handled, so
            ' that later iterations read.
            bIsINNOrTOT = False
        Else
            bIsINNOrTOT = True
        End If
        Do While Not oFile.AtEndOfStream

            ' 29.11.2018 - Covering empty lines
            If bIsINNOrTOT Then sImportLineBuffer = oFile.ReadLine
            If (Left(sImportLineBuffer, 3) = "INN") Or (Left(sImportLineBuffer, 3) = "TOT") Then
                ' catch first line
                sReturn = sImportLineBuffer
                ' Always reads the following line, which is either appended or, if it is INN or
                ' TOT, left in the buffer for the next call.
                sImportLineBuffer = oFile.ReadLine ' read the next
                ' XNET 6.01.2015
                If Left(sImportLineBuffer, 3) = "INN" Or Left(sImportLineBuffer, 3) = "TOT" Then
                    Exit Do
                Else
                    sReturn = sReturn & sImportLineBuffer
                    Exit Do
                End If
            Else
                bIsINNOrTOT = True
            End If
        Loop

        ReadZenmeTroNattsafeRecord = sReturn ' 29.11.2018

    End Function
    ''' <summary>
    ''' Returns the first line that starts with neither Posenr nor Sum, reading past heading and sum
    ''' lines. bFirstrecord never changes here, so every iteration reads a fresh line. A ^Z line
    ''' drains the stream and gives "", and so does running out of lines after a heading or sum
    ''' line.
    ''' </summary>
    Public Function ReadSecuritasNattsafeRecord(ByRef oFile As Scripting.TextStream) As String
        ' XNET 16.09.2014
        Dim bFirstrecord As Boolean
        Dim sReturn As String

        bFirstrecord = True

        Do While Not oFile.AtEndOfStream

            If bFirstrecord Then sReturn = oFile.ReadLine
            If Left(sReturn, 6) <> "Posenr" And Left(sReturn, 3) <> "Sum" Then
                If Asc(Mid(sReturn, 1, 1)) = 26 Then '^Z - End of File
                    ' Can't read with AtEndOfStream, reads last line
                    Do While Not oFile.AtEndOfStream
                        sReturn = oFile.ReadLine
                    Loop
                    sReturn = ""
                    Exit Do
                Else
                    Exit Do
                End If

            Else
                sReturn = ""
            End If
        Loop

        Return sReturn

    End Function
    ' XNET 31.10.2014
    Public Function ReadMT940Record(ByRef oFile As Scripting.TextStream, Optional ByRef bResetImportRecord As Boolean = False) As String

        ' Reset
        ' XNET - 02.06.2015
        If bResetImportRecord Then sImportRecord = ""
        ' Returns one tag's text per call and keeps the start of the next tag in sImportRecord as
        ' a look-ahead between calls; pass bResetImportRecord True for a new file. Every line read
        ' is trimmed and given one trailing blank. The first call returns the first line, or the
        ' second when the first is blank, and reads the following line as the look-ahead.
        sImportLineBuffer = ""
        ' Length of the collected text before the latest line was added; the text is split at this
        ' point. As a Short it limits that length to 32,767 characters.
        Dim lNextStartPos As Short

        ' An empty look-ahead means either a new file or a reset.
        If Len(sImportRecord) = 0 Then
            ' Start of at new record
            ' XNET 21.01.2015
            ' Handles wide range of input
            sImportLineBuffer = Trim(oFile.ReadLine()) + " " ' XNET 30.03.2015 - added a trim
            If sImportLineBuffer.Trim = "" Then
                sImportLineBuffer = Trim(oFile.ReadLine()) + " "
            End If
            ' XNET 12.06.2019
            ' Some files can end with "-"
            If sImportRecord = "-" Then
                sImportRecord = ""
                If Not oFile.AtEndOfStream Then sImportRecord = Trim(oFile.ReadLine()) + " "
            End If
            sImportRecord = Trim(oFile.ReadLine()) + " "

            ' XNET 05.08.2019
            If sImportRecord = "-" Then
                sImportRecord = "-"
            End If
        Else
            ' XNET - 02.06.2015
            ' Different banks format the file structure differently
            If Left(sImportRecord, 4) = ":86:" Then
                ' Narrative tags starting :86: may span many lines. Each follow-on line is joined
                ' after a # so the line breaks stay visible. Only a joined line starting :6 or :2
                ' ends the narrative; lines starting with any other colon tag, or with -}{5:, are
                ' joined as well.
                Do While Not oFile.AtEndOfStream
                    lNextStartPos = Len(sImportRecord)
                    sImportRecord = sImportRecord & "#" & Trim(oFile.ReadLine()) + " " '23.07
                    ' XNET 12.06.2019
                    ' Some files can end with "-"
                    If sImportRecord = "-" Then
                        sImportRecord = ""
                        If Not oFile.AtEndOfStream Then sImportRecord = Trim(oFile.ReadLine()) + " "
                    End If
                    ' Example: the look-ahead :86:ABC (8 characters with its blank) plus DEF gives
                    ' :86:ABC #DEF with position 10 holding D, so reading goes on. Adding :61:X
                    ' with lNextStartPos at 13 puts :6 at position 15, so the loop stops.
                    If Mid(sImportRecord, lNextStartPos + 2, 1) = ":" Or Mid(sImportRecord, lNextStartPos + 2, 5) = "-}{5:" Then
                        ' Found line-beginning on next record
                        If Mid$(sImportRecord, lNextStartPos + 2, 2) <> ":6" And Mid$(sImportRecord, lNextStartPos + 2, 2) <> ":2" Then
                            ' Continue reading
                        Else
                            ' Next tag found, don't read any more
                            Exit Do
                        End If
                    End If
                    ' AtEndOfLine is True when the stream sits right before a line break, so an
                    ' empty line after the narrative also ends it.
                    If oFile.AtEndOfLine Then
                        Exit Do
                    End If
                Loop

                ' Splits at lNextStartPos. The caller gets everything up to the last joined line,
                ' and the tag that stopped the loop, without its leading #, becomes the new
                ' look-ahead. In the example the result is ":86:ABC #DEF " and the look-ahead
                ' ":61:X ".
                sImportLineBuffer = Left$(sImportRecord, lNextStartPos)
                sImportRecord = Mid$(sImportRecord, lNextStartPos + 2)

                sImportLineBuffer = Replace(sImportLineBuffer, vbCrLf, "")
                sImportRecord = Replace(sImportRecord, vbCrLf, "")

            ElseIf Left(sImportRecord, 6) = "-}{5:}" Then
                ' XNET 23.07.2020
                sImportLineBuffer = sImportRecord
                ' After a -}{5:} trailer, the whole look-ahead is returned and the next raw,
                ' untrimmed line becomes the look-ahead; a lone - line is stepped over.
                sImportRecord = oFile.ReadLine
                If sImportRecord = "-" Then
                    sImportRecord = ""
                    If Not oFile.AtEndOfStream Then sImportRecord = Trim(oFile.ReadLine()) + " "
                End If

            Else
                ' For other tags, continuation lines are joined directly, without a #, until a
                ' line starting with a colon or -}{5: is read. Example: :20:REF followed by
                ' :25:123 stops at once, returning ":20:REF " and keeping ":25:123 ". A text line
                ' ABC in between would give ":20:REF ABC ".
                Do While Not oFile.AtEndOfStream
                    lNextStartPos = Len(sImportRecord)
                    sImportLineBuffer = Trim(oFile.ReadLine()) + " "
                    If Trim(sImportLineBuffer) = "-" Then ' XNET 05.08.2019 - Some files end with "-"
                        sImportLineBuffer = ""
                        If Not oFile.AtEndOfStream Then sImportLineBuffer = Trim(oFile.ReadLine()) + " "
                    End If
                    sImportRecord = sImportRecord & sImportLineBuffer

                    ' XNET 02.06.2015
                    If Mid(sImportRecord, lNextStartPos + 1, 1) = ":" Or Mid(sImportRecord, lNextStartPos + 1, 5) = "-}{5:" Then
                        Exit Do
                    End If
                Loop

                ' If the stream ends before a new tag, the last line read becomes the look-ahead
                ' and the rest is returned. If nothing was read, lNextStartPos is still 0, so ""
                ' is returned and the look-ahead is unchanged.
                sImportLineBuffer = Left$(sImportRecord, lNextStartPos)
                sImportRecord = Mid$(sImportRecord, lNextStartPos + 1)
                sImportLineBuffer = Replace(sImportLineBuffer, vbCrLf, "")
                sImportRecord = Replace(sImportRecord, vbCrLf, "")
            End If
        End If
        ' XNET 16.02.2016 - added next IF
        If InStr(sImportLineBuffer, "END OF JES SPOOL FILE", vbTextCompare) > 0 Then
            ' A line containing the spool-end text becomes "", the same value returned at end of
            ' file.
            sImportLineBuffer = ""
        End If

        Return sImportLineBuffer

    End Function
    ' XNET 04.11.2014
    Public Function ReadDnBTBUKIncomingRecord(ByRef oFile) As Object

        ' Returns one 940SWI record: its first line plus one following line, or two for subtype
        ' 02. The AH100TBUK header, blank lines and every other line are read past, and ^Z gives
        ' "". Example: a 940SWI02 line followed by lines L2 and L3 returns all three joined
        ' without separators.
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While oFile.AtEndOfStream = False
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    sImportRecord = ""
                    Exit Do
                ElseIf Left(sImportLineBuffer, 9) = "AH100TBUK" Then
                    ' Header line, read on
                Else
                    If Left(sImportLineBuffer, 6) = "940SWI" Then
                        ' Subtypes other than 01, 02, 04 and 05 fall through the Select and are
                        ' read past like any other line.
                        Select Case Left(sImportLineBuffer, 8)
                            Case "940SWI01"
                                sImportRecord = sImportLineBuffer
                                ' The following line is read without an end-of-stream test and
                                ' appended raw, whether blank or not.
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do
                            Case "940SWI02"
                                sImportRecord = sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do
                            Case "940SWI04"
                                sImportRecord = sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do
                            Case "940SWI05"
                                sImportRecord = sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do

                        End Select
                    Else
                        ' Have to continue to read
                    End If
                End If
            End If
        Loop

        ReadDnBTBUKIncomingRecord = sImportRecord

    End Function
    ' XNET 04.11.2014
    Public Function ReadDnBTBWKRecord(ByRef oFile) As Object

        ' Uses the same scheme as the reader above, with the AH100TBWK header. Subtypes 01, 03, 05
        ' and 07 take one extra line and 02 takes two; the empty Case Else lets any other 940SWI
        ' line be read past.
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While oFile.AtEndOfStream = False
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    sImportRecord = ""
                    Exit Do
                ElseIf Left(sImportLineBuffer, 9) = "AH100TBWK" Then
                    ' Header line, read on
                Else
                    If Left(sImportLineBuffer, 6) = "940SWI" Then
                        Select Case Left(sImportLineBuffer, 8)
                            Case "940SWI01"
                                sImportRecord = sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do
                            Case "940SWI02"
                                sImportRecord = sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do
                            Case "940SWI03"
                                sImportRecord = sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do
                            Case "940SWI05"
                                sImportRecord = sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do
                            Case "940SWI07"
                                sImportRecord = sImportLineBuffer
                                sImportLineBuffer = oFile.ReadLine
                                sImportRecord = sImportRecord & sImportLineBuffer
                                Exit Do
                            Case Else
                        End Select
                    Else
                        ' Have to continue to read
                    End If
                End If
            End If
        Loop

        ReadDnBTBWKRecord = sImportRecord

    End Function
    Public Function ReadValvoro_DK_DomesticRecord(ByRef oFile As Scripting.TextStream) As String

        ' Returns the first non-blank line starting with a quote followed by ERH; all other lines
        ' are cleared and read past.
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 4) = """ERH") Then
                        sImportLineBuffer = ""
                    Else
                        Exit Do
                    End If
                End If
            End If

        Loop

        ReadValvoro_DK_DomesticRecord = sImportLineBuffer

    End Function
    ' Excel export of a report
    Public Function ReadLineFromLansalia(ByRef oExcelSheet As Excel.Worksheet, ByRef lNoOfCols As Integer, Optional ByRef lNoOfRows As Integer = 99999999) As String
        ' Row pointer kept between calls. lNoOfRows = -1 resets it for a new sheet, and each later
        ' call moves to the next row. It is separate from the pointer in ReadLineFromExcel, so
        ' each reader must be reset on its own.
        Static lRowNo As Integer
        Dim i As Integer
        Dim sExcelLine As String = ""
        Dim sTmp As String

        ' A reset call reads nothing and returns "".
        If lNoOfRows = -1 Then
            ' new file
            lRowNo = 0
        Else
            lRowNo = lRowNo + 1
            ' Rows past lNoOfRows return "", the same value as an empty row, so callers tell the
            ' two apart by counting rows.
            If lRowNo > lNoOfRows Then
                sExcelLine = "" ' EOF
            Else

                ' A row with nothing in column 2 is returned as the text of column 1 alone,
                ' without any separators.
                If oExcelSheet.Cells(lRowNo, 2).Value Is Nothing Then
                    sExcelLine = oExcelSheet.Cells(lRowNo, 1).Value
                Else
                    For i = 1 To lNoOfCols
                        ' Semicolons inside cell values become commas so they cannot be taken as
                        ' field separators; an empty cell leaves an empty field.
                        sTmp = Replace(oExcelSheet.Cells(lRowNo, i).Value, ";", ",", , , CompareMethod.Text)
                        ' Scientific numbers
                        If InStr(sTmp, "E+", vbTextCompare) > 0 Then
                            If IsNumeric(Right(sTmp, 2)) Then
                                ' Applies only to values such as 1,23E+15 or 1.23E+15, where the
                                ' second character is a separator and the last two are digits.
                                ' These are formatted with a 99-character # pattern to drop the
                                ' exponent form.
                                If Mid(sTmp, 2, 1) = "," Or Mid(sTmp, 2, 1) = "." Then sTmp = Format(sTmp, StrDup(99, "#"))
                            End If

                        End If
                        sExcelLine = sExcelLine & ";" & sTmp
                    Next
                End If
                ' Empty rows are skipped
                If Len(Replace(sExcelLine, ";", "")) = 0 Then
                    ' A row made only of separators, such as ;;;; from four empty cells, is
                    ' returned as "".
                    sExcelLine = ""
                Else
                    ' Skip first ";"
                    If Left(sExcelLine, 1) = ";" Then sExcelLine = Mid(sExcelLine, 2)
                End If
            End If
        End If

        ReadLineFromLansalia = sExcelLine

    End Function
    Public Function ReadLineFromExcel(ByRef oExcelSheet As Excel.Worksheet, ByRef lNoOfCols As Integer, Optional ByRef lNoOfRows As Integer = 99999999) As String
        ' Has its own row pointer, kept between calls and reset with lNoOfRows = -1 exactly as in
        ' the reader above.
        Static lRowNo As Integer
        Dim i As Integer
        Dim sExcelLine As String
        Dim sTmp As String

        If lNoOfRows = -1 Then
            ' new file
            lRowNo = 0
        Else
            lRowNo = lRowNo + 1
            If lRowNo > lNoOfRows Then
                sExcelLine = "" ' EOF
            Else

                ' Every column from 1 to lNoOfCols is added after a semicolon, and the leading one
                ' is removed below; an empty cell gives an empty field.
                For i = 1 To lNoOfCols
                    sTmp = Replace(oExcelSheet.Cells(lRowNo, i).Value, ";", ",", , , CompareMethod.Text)
                    ' XNET 31.01.2018 - scientific numbers
                    If InStr(sTmp, "E+", vbTextCompare) > 0 Then
                        If IsNumeric(Right(sTmp, 2)) Then
                            If Mid(sTmp, 2, 1) = "," Or Mid(sTmp, 2, 1) = "." Then sTmp = Format(Convert.ToDouble(sTmp), "########################")
                        End If

                    End If
                    sExcelLine = sExcelLine & ";" & sTmp
                Next
                ' Empty rows are skipped
                If Len(Replace(sExcelLine, ";", "")) = 0 Then
                    sExcelLine = ""
                Else
                    ' Drops the semicolon added in front of column 1.
                    sExcelLine = Mid(sExcelLine, 2)
                End If
            End If
        End If

        ReadLineFromExcel = sExcelLine

    End Function
    ''' <summary>
    ''' Returns one cell's Value as a String. With Option Strict Off, a number or date is converted
    ''' implicitly, and an empty cell gives Nothing.
    ''' </summary>
    Public Function ReadCellFromExcel(ByRef oExcelSheet As Excel.Worksheet, ByRef lRow As Integer, ByRef lCol As Integer) As String

        Dim sValue As String

        sValue = oExcelSheet.Cells(lRow, lCol).Value
        ReadCellFromExcel = sValue

    End Function
    Public Function ReadZalneniaFactoringRecord(ByRef oFile As Scripting.TextStream) As String

        ' Returns the first non-empty line, reported with code 10012 unless it starts with H; or
        ' S; or F;. The line is still returned if the call returns, and ^Z or end of stream gives
        ' "".
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream


            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' 02.10.2017
                    If Left(sImportLineBuffer, 2) <> "H;" And Left(sImportLineBuffer, 2) <> "S;" And Left(sImportLineBuffer, 2) <> "F;" Then
                        sImportRecord = ""
                        BabelImportError(1067, FilenameImported, sImportLineBuffer, "10012")
                    End If
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If

        Loop

        Return sImportRecord

    End Function
    ' XNET 27.09.2012
    Public Function ReadZalneniaCustomerRecord(ByRef oFile As Scripting.TextStream) As String

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = "" ' XNET 11.06.2012
        sImportRecord = "" ' XNET 04.10.2012
        ' Returns one line per call; i < 2 means a line has been taken. A line is accepted when
        ' its first character is H or S, in either case, or when it begins with the fixed
        ' ten-character prefix tested below. Other lines are reported with code 10012 and still
        ' returned if the call returns.
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' XNET 27.09.2012
                    If InStr("HS", Left(sImportLineBuffer, 1), vbTextCompare) = 0 And Mid(sImportLineBuffer, 1, 10) <> "981161408;" Then
                        sImportRecord = ""
                        BabelImportError(1067, FilenameImported, sImportLineBuffer, "10012")
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end

        ReadZalneniaCustomerRecord = sImportRecord

    End Function
    ' XNET 17.01.2013
    Public Function Read_0000778_TalviRaRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, ByRef bResetLineCounter As Boolean) As String
        ' Counts calls for error messages; it is set to 1 when bResetLineCounter is True and
        ' incremented otherwise. It counts records returned, not physical lines, since blank lines
        ' read past inside one call add nothing.
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' A line must start with 01, 03 or 80 and be exactly 302 characters long; a
                    ' 301-character 01 line fails. Err.Raise then throws with a message built from
                    ' LRS values, the client number, the file name, the counter and the first 60
                    ' characters of the line.
                    If Not ((Left(sImportLineBuffer, 2) = "01" Or Left(sImportLineBuffer, 2) = "03" Or Left(sImportLineBuffer, 2) = "80") And Len(sImportLineBuffer) = 302) Then
                        sImportRecord = ""
                        Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_0000778_TalviRaRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & vbTab & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                    End If

                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end

        Read_0000778_TalviRaRecord = sImportRecord
    End Function
    Public Function ReadQuaneRiaFactoringRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, ByRef bResetLineCounter As Boolean, Optional ByRef iBuffLen As Short = 0) As String
        ' Call counter, kept and reset exactly as in the reader above.
        Static lLineCounter As Integer
        ' Once a line longer than 128 characters has been read in line mode, this stays True; no
        ' line in this module clears it, so later calls use ReadLine even when iBuffLen is given.
        Static bWrongFormat As Boolean

        ' 12.03.2015 - added check for length=0, not correct lengths

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream
            ' With iBuffLen set, each record is a fixed block of that many characters, read with
            ' Read instead of ReadLine.
            If iBuffLen > 0 And Not bWrongFormat Then
                sImportLineBuffer = oFile.Read(iBuffLen)
                ' 12.03.2015 - added next lines to catch wrong formatted records
            Else
                sImportLineBuffer = oFile.ReadLine
                If Len(sImportLineBuffer) > 128 Then
                    ' Wrong format detected
                    bWrongFormat = True
                End If
            End If
            ' 12.03.2015 - Added Len() = 0 test
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' XNET 30.11.2017 - accepted files without left starting "K"
                    ' Added Test on firstchar,
                    If InStr("12789", Left(sImportLineBuffer, 1), vbTextCompare) = 0 Then
                        ' Lines starting with 1, 2, 7, 8 or 9 pass at once. Other lines must start
                        ' with K9409, or with K, any character, then 9409 at positions 3-6, such
                        ' as K;9409;... . And binds tighter than Or here. Any other line raises
                        ' the error below with the call counter.
                        If Left(sImportLineBuffer, 5) = "K9409" Or Left(sImportLineBuffer, 1) = "K" And Mid(sImportLineBuffer, 3, 4) = "9409" Then
                        Else
                            sImportRecord = ""
                            Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "ReadQuaneRiaFakturaRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & " " & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                        End If
                    End If
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If
        Loop 'Bulk loop end


        ReadQuaneRiaFactoringRecord = sImportRecord
    End Function
    Public Function ReadQuaneRiaCustomerRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, ByRef bResetLineCounter As Boolean) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        ' Returns one line per call; i < 2 means a line has been taken. Accepted lines start with
        ' K9409 or K?9409, have a quoted K with 9409 at positions 5-8 such as "K";9409;..., start
        ' with 1, 7, 8 or 9, or start with an empty quoted field and a comma. No error is raised
        ' here.
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' XNET 16.04.2014 - Skip lines with only ";;;;;;;;" ==> skip if line < 10 chars
                    If Not (Left(sImportLineBuffer, 5) = "K9409" Or Left(sImportLineBuffer, 1) = "K" And Mid(sImportLineBuffer, 3, 4) = "9409" Or Mid(sImportLineBuffer, 2, 1) = "K" And Mid(sImportLineBuffer, 5, 4) = "9409") Then
                        ' 04.02.2020
                        If InStr("1789", Left(sImportLineBuffer, 1), vbTextCompare) = 0 Then
                            If Not (Left(sImportLineBuffer, 3) = """"",") Then ' 04.02.2020
                                ' An unrecognised line with more than 10 characters once
                                ' semicolons are removed sets i to 0. After the increment the loop
                                ' reads the next line, which replaces it, unless it was the last
                                ' line. A shorter line, such as ten semicolons or ABC;;;, is
                                ' blanked with i left at 1, so this call returns "".
                                If Len(Replace(sImportLineBuffer, ";", "")) > 10 Then
                                    sImportRecord = ""
                                    i = 0
                                Else
                                    sImportLineBuffer = ""
                                End If

                            End If
                        End If
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end


        ReadQuaneRiaCustomerRecord = sImportRecord

    End Function
    Public Function Read_0000127_MelnoVexFactoringRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, ByRef bResetLineCounter As Boolean) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        sImportLineBuffer = ""
        ' Returns the first non-empty line; a line not starting with 0127 raises the error with
        ' the call counter. ^Z or end of stream gives "".
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 4) = "0127") Then
                        sImportRecord = ""
                        Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_0000127_MelnoVexFactoringRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & " " & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                    End If
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If
        Loop 'Bulk loop end


        Read_0000127_MelnoVexFactoringRecord = sImportRecord

    End Function
    Public Function Read_0000127_MelnoVexCustomerRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, ByRef bResetLineCounter As Boolean) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' XNET 20.02.2015
                    ' If the first position of the record is not "0" and position 7 and 8 is not " ", then ===>  error!
                    If Not (Left(sImportLineBuffer, 1) = "0" And Mid(sImportLineBuffer, 7, 2) = "  " And Len(sImportLineBuffer) = 185) Then
                        ' Besides the leading 0 and the blank positions 7-8, the line must be
                        ' exactly 185 characters long; a 184-character line raises the error.
                        sImportRecord = ""
                        Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_0000127_MelnoVexCustomerRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & vbTab & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end


        Read_0000127_MelnoVexCustomerRecord = sImportRecord
    End Function
    Public Function Read_0001471_DalrorelFactoringRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, ByRef bResetLineCounter As Boolean) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' The line must be tab-separated and start with 1, a tab, then 1471, as in
                    ' 1<TAB>1471<TAB>...; a semicolon-separated line fails.
                    If Not (Left(sImportLineBuffer, 1) = "1" And Mid(sImportLineBuffer, 2, 1) = vbTab And Mid(sImportLineBuffer, 3, 4) = "1471") Then
                        sImportRecord = ""
                        Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_0001471_DalrorelFactoringRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & " " & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                    End If
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If
        Loop 'Bulk loop end


        Read_0001471_DalrorelFactoringRecord = sImportRecord
    End Function

    Public Function Read_0001471_DalrorelCustomerRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, ByRef bResetLineCounter As Boolean) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' The expected start is K, tab, 9401, tab, 1471, checked piece by piece, as in
                    ' K<TAB>9401<TAB>1471<TAB>... .
                    If Not (Left(sImportLineBuffer, 1) = "K" And Mid(sImportLineBuffer, 2, 1) = vbTab And Mid(sImportLineBuffer, 3, 4) = "9401" And Mid(sImportLineBuffer, 7, 1) = vbTab And Mid(sImportLineBuffer, 8, 4) = "1471") Then
                        sImportRecord = ""
                        Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_0001471_DalrorelCustomerRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & " " & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                    End If
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If
        Loop 'Bulk loop end


        Read_0001471_DalrorelCustomerRecord = sImportRecord
    End Function

    Public Function Read_SG_ZenvaLia_FactoringRecord(ByRef oFile As Scripting.TextStream, ByRef bResetLineCounter As Boolean) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' 01.02.2017
                    If Not IsNumeric(Left$(sImportLineBuffer, 34)) Then
                        ' Raised when the first 34 characters are not numeric as IsNumeric sees
                        ' them; a shorter line is judged on what it has. This reader takes no
                        ' client number, so that part of the message stays blank.
                        sImportRecord = ""
                        Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_SG_ZenvaLiaFactoringRecord" & vbCrLf & LRS(20004) & " " & vbCrLf & LRS(64003) & " " & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                    End If
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If
        Loop 'Bulk loop end


        Read_SG_ZenvaLia_FactoringRecord = sImportRecord

    End Function
    Public Function Read_0004889_ValmevelCustomerRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, Optional ByRef bResetLineCounter As Boolean = False) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' The expected start is a quote, five characters, then quote, blank, quote at
                    ' positions 7-9, as in "12345" "... ; anything else raises the error.
                    If Not (Left(sImportLineBuffer, 1) = """" And Mid(sImportLineBuffer, 7, 3) = """ """) Then
                        ' Format not as expected - avoid breaking the program!!
                        sImportRecord = ""
                        Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_0004889_ValmevelCustomerRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & vbTab & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end


        Read_0004889_ValmevelCustomerRecord = sImportRecord
    End Function
    Public Function Read_0004193_PeldeRoCustomerRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, Optional ByRef bResetLineCounter As Boolean = False) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' Only lines that do not start with a quote and have a digit at position 2 are
                    ' checked. They need at least 5 semicolons, so A1;2;3 with 2 raises the error.
                    ' Quoted lines and all others pass unchecked.
                    If Left(sImportLineBuffer, 1) <> """" And IsNumeric(Mid(sImportLineBuffer, 2, 1)) Then
                        ' Lines with too few fields are not accepted
                        If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) < 5 Then
                            ' Format not as expected - avoid breaking the program!!
                            sImportRecord = ""
                            Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_0004193_PeldeRoRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & vbTab & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                        End If
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end


        Read_0004193_PeldeRoCustomerRecord = sImportRecord
    End Function
    Public Function Read_0001327_PelleVexFakturaRecord(ByRef oFile As Scripting.TextStream, ByRef sClientNo As String, ByRef bResetLineCounter As Boolean) As String
        Static lLineCounter As Integer

        'bResetLineCounter should be set to True on the first call for the import file
        If bResetLineCounter Then
            lLineCounter = 1
        Else
            lLineCounter = lLineCounter + 1
        End If

        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' Accepted prefixes are 327 and 217; any other non-empty line raises the error
                    ' with the call counter.
                    If Not (Left(sImportLineBuffer, 3) = "327" Or Left(sImportLineBuffer, 3) = "217") Then
                        sImportRecord = ""
                        Err.Raise(-2147211494, , LRS(10010) & vbCrLf & LRS(64002) & vbTab & "Read_0001327_PelleVexFactoringRecord" & vbCrLf & LRS(20004) & " " & sClientNo & vbCrLf & LRS(64003) & " " & FilenameImported & vbCrLf & LRS(64004) & Str(lLineCounter) & vbCrLf & Left(sImportLineBuffer, 60))
                    End If
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If
        Loop 'Bulk loop end


        Read_0001327_PelleVexFakturaRecord = sImportRecord

    End Function
    Public Function Read_DnBNORUS_ACH_IncomingRecord(ByVal oFile As Scripting.TextStream, ByVal oCargo As Cargo) As String
        Dim sNextline As String

        ' Returns the next line whose first character is F, A, a colon, or any digit except 0 and
        ' 3, after the character corrections below. Lines with another first character are
        ' reported with code 10010 and read past, and a line with the spool-end text is cleared
        ' and reading goes on. When oCargo.REF starts with ACH, a line not starting with A is
        ' joined with the next non-empty line.
        sImportLineBuffer = Nothing

        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim(sImportLineBuffer)) = 0 Then
                ' Only one blank line is stepped over here; a further blank line goes through the
                ' steps below as the candidate.
                sImportLineBuffer = oFile.ReadLine
            End If
            sNextline = vbNullString
            sImportLineBuffer = sImportLineBuffer & Trim$(sNextline)
            ' XNET 09.05.2017
            ' Read one row more IF first record is ACH
            ' and second record is not header
            If Left$(oCargo.REF, 3) = "ACH" Then
                ' The join is skipped at end of stream. One empty line between the two parts is
                ' stepped over, and the second part is trimmed before it is appended.
                If Left$(sImportLineBuffer, 1) <> "A" And Not oFile.AtEndOfStream Then
                    sNextline = oFile.ReadLine
                    ' Skip one empty line
                    If Len(Trim$(sNextline)) = 0 Then sNextline = oFile.ReadLine
                    sImportLineBuffer = sImportLineBuffer & Trim$(sNextline)
                End If
            End If
            '***************************************************************************
            ' Added because some chars will be read wrong due to incorrect charset!!
            ' XNET 01.07.2013
            sImportLineBuffer = Replace(sImportLineBuffer, "ü", "\") '252
            sImportLineBuffer = Replace(sImportLineBuffer, "~", "\")
            sImportLineBuffer = Replace(sImportLineBuffer, "Ï", "*") '207
            sImportLineBuffer = Replace(sImportLineBuffer, "¤", "*") '164
            sImportLineBuffer = Replace(sImportLineBuffer, "#", "?")
            '***************************************************************************
            ' Have also to check if the jes-spool has end before "^Z"!

            If Len(Trim$(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If InStr(sImportLineBuffer, "END OF JES SPOOL FILE", vbTextCompare) > 0 Then
                        sImportLineBuffer = vbNullString
                    Else
                        ' vbTextCompare lets lowercase f and a pass as well.
                        If InStr("FA45678129:", Left$(sImportLineBuffer, 1), vbTextCompare) = 0 Then
                            ' Not allowed start char in first position
                            ' Only accepted start chars are:
                            ' FA45678129:
                            ' The line is skipped and reading continues

                            sImportLineBuffer = vbNullString
                            BabelImportError("DnBUS_ACH_Incoming", FilenameImported, sImportLineBuffer, "10010", "", "", "", oFile.Line)
                        Else
                            Exit Do
                        End If
                    End If
                End If
            End If

        Loop


        Read_DnBNORUS_ACH_IncomingRecord = sImportLineBuffer


    End Function
    Public Function ReadBankOfAmerica_UKRecord(ByRef oFile As Scripting.TextStream) As Object

        ' Returns the first non-empty line and checks its type: SIGNON, CRF, or P20, P40, P41,
        ' P42, P50, P53, P55, P56, P70 or P80. Other lines are reported with code 10010 and still
        ' returned if the call returns. ^Z leaves the loop before the assignment, so it gives "".
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream


            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' XNET 03.12.2015 - added SIGNON and CRF
                    If Mid(sImportLineBuffer, 1, 6) <> "SIGNON" And Mid(sImportLineBuffer, 1, 3) <> "CRF" _
                        And Mid(sImportLineBuffer, 1, 3) <> "P20" And Mid(sImportLineBuffer, 1, 3) <> "P40" _
                        And Mid(sImportLineBuffer, 1, 3) <> "P41" And Mid(sImportLineBuffer, 1, 3) <> "P42" _
                        And Mid(sImportLineBuffer, 1, 3) <> "P50" And Mid(sImportLineBuffer, 1, 3) <> "P53" _
                        And Mid(sImportLineBuffer, 1, 3) <> "P55" And Mid(sImportLineBuffer, 1, 3) <> "P56" _
                        And Mid(sImportLineBuffer, 1, 3) <> "P70" And Mid(sImportLineBuffer, 1, 3) <> "P80" Then
                        sImportRecord = ""
                        BabelImportError("BankOfAmerica_UK", FilenameImported, sImportLineBuffer, "10010")
                    End If
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop

        ReadBankOfAmerica_UKRecord = sImportRecord

    End Function
    ' 15.05.2018
    Public Function ReadValrobex_S2000_PAYMULRecord(ByRef oFile As Scripting.TextStream) As Object


        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        ' Returns one line per call; i < 2 means a line has been taken. Accepted three-digit types
        ' are 000, 001, 010, 020, 021, 030, 040, 044, 045, 050, 060, 061, 062, 070, 071, 072, 078,
        ' 080 and 084.
        sImportLineBuffer = ""
        sImportRecord = ""
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Mid(sImportLineBuffer, 1, 3) <> "000" And Mid(sImportLineBuffer, 1, 3) <> "001" _
                        And Mid(sImportLineBuffer, 1, 3) <> "010" And Mid(sImportLineBuffer, 1, 3) <> "020" _
                        And Mid(sImportLineBuffer, 1, 3) <> "021" And Mid(sImportLineBuffer, 1, 3) <> "030" _
                        And Mid(sImportLineBuffer, 1, 3) <> "040" And Mid(sImportLineBuffer, 1, 3) <> "044" _
                        And Mid(sImportLineBuffer, 1, 3) <> "045" And Mid(sImportLineBuffer, 1, 3) <> "050" _
                        And Mid(sImportLineBuffer, 1, 3) <> "060" And Mid(sImportLineBuffer, 1, 3) <> "061" _
                        And Mid(sImportLineBuffer, 1, 3) <> "070" And Mid(sImportLineBuffer, 1, 3) <> "062" _
                        And Mid(sImportLineBuffer, 1, 3) <> "071" And Mid(sImportLineBuffer, 1, 3) <> "072" _
                        And Mid(sImportLineBuffer, 1, 3) <> "078" And Mid(sImportLineBuffer, 1, 3) <> "080" _
                        And Mid(sImportLineBuffer, 1, 3) <> "084" Then

                            sImportRecord = ""
                            BabelImportError(BabelFiles.FileType.Valrobex_S2000_PAYMUL, FilenameImported, sImportLineBuffer, "10012", "", "", "", oFile.Line - 1)
                    End If
                    sImportRecord = sImportLineBuffer
                    i = i + 1
                End If
            End If
        Loop 'Bulk loop end

        ReadValrobex_S2000_PAYMULRecord = sImportRecord

    End Function
    Public Function ReadDnBNOR_US_PentaRecord(ByRef oFile As Scripting.TextStream) As Object

        ' Returns the first non-empty line. A line starting with A, C, W, I, L, H, D or F passes.
        ' Any other line passes only if it is exactly 85 characters long; otherwise it is reported
        ' with code 10010 and still returned if the call returns.
        sImportLineBuffer = ""
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream


            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else

                    If Mid(sImportLineBuffer, 1, 1) <> "A" And Mid(sImportLineBuffer, 1, 1) <> "C" _
                        And Mid(sImportLineBuffer, 1, 1) <> "W" And Mid(sImportLineBuffer, 1, 1) <> "I" _
                        And Mid(sImportLineBuffer, 1, 1) <> "L" And Mid(sImportLineBuffer, 1, 1) <> "H" _
                        And Mid(sImportLineBuffer, 1, 1) <> "D" And Mid(sImportLineBuffer, 1, 1) <> "F" Then

                        If Not Len(sImportLineBuffer) = 85 Then

                            sImportRecord = ""
                            BabelImportError("DnBNOR_US_Penta", FilenameImported, sImportLineBuffer, "10010")
                        End If
                    End If
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If

        Loop

        ReadDnBNOR_US_PentaRecord = sImportRecord

    End Function
    ' XNET 31.07.2012 - NEW
    '
    Public Function Read_MelveNix_UK_SageRecord(ByRef oFile As Scripting.TextStream, Optional ByRef iNoOfChars As Short = 0)

        ' Er fast lengde, men uten CrLF
        ' XNET 11.12.2014
        ' Vanlig read, men testing på LineFeed-only, LineFeed/CarriegeReturn og Uten

        sImportLineBuffer = ""
        ' Reads fixed blocks of iNoOfChars characters from text that may or may not contain line
        ' breaks. A block holding LF loses it and gains the next character, and the same is done
        ' for CR, keeping the block at its width. Example, width 10 with CR-LF endings:
        ' ABCDEFGH<CR><LF> loses LF and gains X, then loses CR and gains Y, giving ABCDEFGHXY.
        sImportRecord = ""

        Do While Not oFile.AtEndOfStream
            sImportLineBuffer = oFile.Read(iNoOfChars)
            ' Only one extra character is read for each kind of break, so a block containing two
            ' LFs comes back one character short.
            If InStr(sImportLineBuffer, vbLf, vbTextCompare) > 0 Then
                sImportLineBuffer = Replace(sImportLineBuffer, vbLf, "") & oFile.Read(1)
            End If
            If InStr(sImportLineBuffer, vbCr, vbTextCompare) > 0 Then
                sImportLineBuffer = Replace(sImportLineBuffer, vbCr, "") & oFile.Read(1)
            End If
            If Len(sImportLineBuffer) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                End If
                ' A block with the fixed 18-character text at positions 47-64 is kept as a header.
                ' A block that starts with that same text followed by OF1A pulls in the rest of
                ' the stream one character at a time and returns it all.
                If Mid(sImportLineBuffer, 47, 18) = "DET NORSKE VERITAS" Then
                    ' Header line
                ElseIf Mid(sImportLineBuffer, 1, 22) = "DET NORSKE VERITASOF1A" Then
                    Do While Not oFile.AtEndOfStream
                        sImportLineBuffer = sImportLineBuffer & oFile.Read(1)
                    Loop
                Else
                    ' XNET 05.09.2014 - Removed test for K and/or m in position 21
                    sImportRecord = ""
                    If Not oFile.AtEndOfStream Then
                        BabelImportError(BabelFiles.FileType.MelveNix_UK_Sage, FilenameImported, sImportLineBuffer, "10011")
                    Else
                        sImportLineBuffer = ""
                    End If
                End If
                sImportRecord = sImportLineBuffer
                Exit Do
            End If

        Loop

        Read_MelveNix_UK_SageRecord = sImportRecord

    End Function
    Public Function ReadABNAmroBTL91Record(ByRef oFile As Scripting.TextStream) As String
        ' Only record type 11, 21, 22, 23, 24, 31, 41
        ' Structure:
        '[11...]
        '[21...]
        '[22...]
        '[23...]
        '[24...]
        '[31...]
        '[41...]
        sImportLineBuffer = ""

        ' Reads one line with no blank or ^Z handling and returns it whether or not it passed, if
        ' BabelImportError returns. Only a failing line clears sImportRecord before the report.
        sImportLineBuffer = oFile.ReadLine
        If Mid(sImportLineBuffer, 1, 2) <> "11" And Mid(sImportLineBuffer, 1, 2) <> "21" _
            And Mid(sImportLineBuffer, 1, 2) <> "22" And Mid(sImportLineBuffer, 1, 2) <> "23" _
            And Mid(sImportLineBuffer, 1, 2) <> "24" And Mid(sImportLineBuffer, 1, 2) <> "31" _
            And Mid(sImportLineBuffer, 1, 2) <> "41" Then
            sImportRecord = ""
            BabelImportError(BabelFiles.FileType.ABNAmro_BTL91, FilenameImported, sImportLineBuffer, "10012")
        End If
        ReadABNAmroBTL91Record = sImportLineBuffer
    End Function
    Public Function ReadValvoro_BankavstemmingRecord(ByRef oFile As Scripting.TextStream) As String
        ' Starts with any of S-, VS, T-, VT, HH
        sImportLineBuffer = ""

        ' Makes a single ReadLine and returns the line even when its first two characters are not
        ' among the allowed ones, if the report returns.
        sImportLineBuffer = oFile.ReadLine
        If Mid(sImportLineBuffer, 1, 2) <> "S-" And Mid(sImportLineBuffer, 1, 2) <> "VS" _
            And Mid(sImportLineBuffer, 1, 2) <> "T-" And Mid(sImportLineBuffer, 1, 2) <> "VT" _
            And Mid(sImportLineBuffer, 1, 2) <> "HH" Then
            sImportRecord = ""
            BabelImportError(BabelFiles.FileType.ABNAmro_BTL91, FilenameImported, sImportLineBuffer, "10012")
        End If
        ReadValvoro_BankavstemmingRecord = sImportLineBuffer
    End Function
    Public Function ReadABA_AustraliaRecord(ByRef oFile As Scripting.TextStream) As String
        ' Starts with 0, 1 or 7:
        sImportLineBuffer = ""

        ' Reads one line per call; an empty line fails the first-character test and is reported
        ' with code 10012.
        sImportLineBuffer = oFile.ReadLine
        If Left(sImportLineBuffer, 1) <> "0" And Left(sImportLineBuffer, 1) <> "1" _
            And Left(sImportLineBuffer, 1) <> "7" Then
            sImportRecord = ""
            BabelImportError(BabelFiles.FileType.ABA_Australia, FilenameImported, sImportLineBuffer, "10012")
        End If
        ReadABA_AustraliaRecord = sImportLineBuffer
    End Function
    Public Function ReadSolrotixCanadaSalaryRecord(ByRef oFile As Scripting.TextStream) As String
        ' Starts with "$" or "0"
        sImportLineBuffer = ""

        ' Makes the same single-line check, for a first character of 0 or $.
        sImportLineBuffer = oFile.ReadLine
        If Left(sImportLineBuffer, 1) <> "0" _
           And Left(sImportLineBuffer, 1) <> "$" Then

            sImportRecord = ""
            BabelImportError(BabelFiles.FileType.SolrotixCanadaSalary, FilenameImported, sImportLineBuffer, "10012")
        End If
        ReadSolrotixCanadaSalaryRecord = sImportLineBuffer
    End Function
    Public Function ReadGiroDirektRecord(oFile As Scripting.TextStream)
        ' GiroDirekt = PFU
        ' XNET 01.06.2017
        sImportLineBuffer = ""

        ' Reads one line per call and returns it, or "" when it is a ^Z line, longer than 80
        ' characters, or of an unlisted four-character type. A blank line is returned as read,
        ' spaces included; no report is made in any case.
        sImportLineBuffer = oFile.ReadLine
        ' NUL characters are removed before any test, so lengths and prefixes count only the
        ' remaining characters.
        sImportLineBuffer = Replace(sImportLineBuffer, Chr(0), "")
        If Len(Trim$(sImportLineBuffer)) = 0 Then
        ElseIf Asc(Mid$(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
            sImportLineBuffer = ""
        ElseIf Len(sImportLineBuffer) > 80 Then
            ' line too long
            sImportLineBuffer = ""
        Else
            Select Case Left$(sImportLineBuffer, 4)
                Case "MH00", "MT00", "PI00", "BA00", "BA01", "BA02", "BA03", "BE01", "BE02", "BE03", "BM99", "CNDB", "CNKR"
                    ' OK
                Case Else
                    sImportLineBuffer = ""
            End Select
        End If

        Return sImportLineBuffer

    End Function
    ' XNET  29.04.2020
    Public Function ReadISABEL_APS130_ForeignRecord(oFile As Scripting.TextStream)
        ' ISABEL = APS130
        sImportLineBuffer = ""

        ' Reads one line per call, with NUL characters removed first. Lengths of 93 and of 125 or
        ' more pass the length test (124 fails, 130 passes). The first character must then be 0, 1
        ' or 9. Failing lines become "" without a report.
        sImportLineBuffer = oFile.ReadLine
        sImportLineBuffer = Replace(sImportLineBuffer, Chr(0), "")
        If Len(Trim$(sImportLineBuffer)) = 0 Then
        ElseIf Asc(Mid$(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
            sImportLineBuffer = ""
        ElseIf Len(sImportLineBuffer) < 125 And Len(sImportLineBuffer) <> 93 Then
            ' Version 8 of the standard
            sImportLineBuffer = ""
        Else
            Select Case Left$(sImportLineBuffer, 1)
                Case "0", "1", "9"
                    ' OK
                Case Else
                    sImportLineBuffer = ""
            End Select
        End If

        Return sImportLineBuffer
    End Function
    Public Function Read_NachaUS_Record(oFile As Scripting.TextStream) As String
        ' Nacha = US NACHA format
        ' Linelength = 94
        sImportLineBuffer = Nothing

        ' Reads one line per call, with NUL characters removed. Only lines of exactly 94
        ' characters whose first character is 1, 5, 6, 7, 8 or 9 are returned. Other non-blank
        ' lines become "", and blank lines come back as read.
        sImportLineBuffer = oFile.ReadLine
        sImportLineBuffer = Replace(sImportLineBuffer, Chr(0), Nothing)
        If Len(Trim$(sImportLineBuffer)) = 0 Then
        ElseIf Asc(Mid$(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
            sImportLineBuffer = ""
        ElseIf Not Len(sImportLineBuffer) = 94 Then

            ' Wrong line length
            sImportLineBuffer = ""
        Else
            Select Case Left$(sImportLineBuffer, 1)
                Case "1", "5", "6", "7", "8", "9"
                    ' OK
                Case Else
                    sImportLineBuffer = ""
            End Select
        End If

        Return sImportLineBuffer
    End Function
    ' XNET 28.11.2017
    Public Function Read_ValrobexJDE_Basware_Record(oFile As Scripting.TextStream) As String
        ' Valid lines start with A and have LE01-LE04 in position 3-6
        sImportLineBuffer = Nothing

        ' XNET 14.04.2016
        If oFile.AtEndOfStream Then
            sImportLineBuffer = Nothing
        Else
            ' LE01 lines must start with A to survive the Select, but LE02 to LE04 lines keep any
            ' first character. The check after the Select then reports every kept line whose first
            ' character is not A with code 10009, while still returning it.
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim$(sImportLineBuffer)) = 0 Then
                ' It is legal to have empty lines in the batch - No action
            ElseIf Asc(Mid$(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                sImportLineBuffer = Nothing
            Else
                Select Case Mid$(sImportLineBuffer, 3, 4)
                    Case "LE01"
                        If Left$(sImportLineBuffer, 1) = "A" Then
                            ' OK
                        Else
                            sImportLineBuffer = Nothing
                        End If
                    Case "LE02"
                        ' OK
                    Case "LE03"
                        ' OK
                    Case "LE04"
                        ' OK
                    Case Else
                        sImportLineBuffer = Nothing

                End Select
            End If

            ' This check runs on every line read here. A line cleared to Nothing above has an
            ' empty Left$ and is reported too. oFile.Line is one past the line just read.
            If Not (Left$(sImportLineBuffer, 1) = "A" And Mid$(sImportLineBuffer, 3, 3) = "LE0") Then
                BabelImportError(BabelFiles.FileType.ValrobexJDE_Basware, FilenameImported, sImportLineBuffer, "10009", , , , oFile.Line)
            End If

        End If

        Return sImportLineBuffer
    End Function
    Public Function Read_ValrobexJDE_FileNet_Record(oFile As Scripting.TextStream) As String
        ' Valid lines start with 05ML01, 05LE01 or 05LE02
        sImportLineBuffer = Nothing

        ' XNET 14.04.2016
        If oFile.AtEndOfStream Then
            sImportLineBuffer = Nothing
        Else
            ' Reads one line per call. A blank line is returned as read, ^Z gives Nothing, and
            ' only the types 05ML01, 05LE01 and 05LE02 survive the Select. Lines cleared by the
            ' Select, and blank lines, then fail the 05 test and are reported with code 10009.
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim$(sImportLineBuffer)) = 0 Then
                ' It is legal to have empty lines in the batch - No action
            ElseIf Asc(Mid$(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                sImportLineBuffer = Nothing
            Else
                Select Case Left$(sImportLineBuffer, 6)
                    Case "05ML01"
                        ' OK
                    Case "05LE01"
                        ' OK
                    Case "05LE02"
                        ' OK
                    Case Else
                        sImportLineBuffer = Nothing

                End Select
            End If

            If Not Left$(sImportLineBuffer, 2) = "05" Then
                BabelImportError(BabelFiles.FileType.ValrobexJDE_FileNet_XLedger, FilenameImported, sImportLineBuffer, "10009", , , , oFile.Line)
            End If

        End If

        Return sImportLineBuffer
    End Function
    Public Function Read_ValrobexJDE_P2000_XLedger_Record(oFile As Scripting.TextStream) As String
        ' Linelength = 144
        sImportLineBuffer = Nothing

        ' XNET 14.04.2016
        If oFile.AtEndOfStream Then
            sImportLineBuffer = Nothing
        Else
            ' Uses the same scheme with the prefix 22 and the types 22ML01 and 22LE01 to 22LE03.
            sImportLineBuffer = oFile.ReadLine
            If Len(Trim$(sImportLineBuffer)) = 0 Then
                ' It is legal to have empty lines in the batch - No action
            ElseIf Asc(Mid$(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                sImportLineBuffer = Nothing
            Else
                Select Case Left$(sImportLineBuffer, 6)
                    Case "22ML01"
                        ' OK
                    Case "22LE01"
                        ' OK
                    Case "22LE02"
                        ' OK
                    Case "22LE03"
                        ' OK
                    Case Else
                        sImportLineBuffer = Nothing

                End Select
            End If

            If Not Left$(sImportLineBuffer, 2) = "22" Then
                BabelImportError(BabelFiles.FileType.ValrobexJDE_P2000_XLedger, FilenameImported, sImportLineBuffer, "10009", , , , oFile.Line)
            End If

        End If

        Return sImportLineBuffer
    End Function
    ' XNET 17.04.2018
    Public Function Read_ValrobexJDE_HB01_Record(oFile As Scripting.TextStream) As String
        ' Linelength = 144
        sImportLineBuffer = Nothing

        If oFile.AtEndOfStream Then
            sImportLineBuffer = Nothing
        Else
            ' Reads one line per call. A line without HB01 at positions 3-6 is returned as "" and
            ' reported with code 10009; end of stream gives Nothing.
            sImportLineBuffer = oFile.ReadLine
            If Mid$(sImportLineBuffer, 3, 4) <> "HB01" Then
                sImportLineBuffer = ""
                BabelImportError("ValrobexJDE_HB01", FilenameImported, sImportLineBuffer, "10009", , , , oFile.Line)
            End If

        End If

        Return sImportLineBuffer

    End Function
    ' XNET 16.05.2018
    Public Function Read_ValrobexJDE_F2100_Record(oFile As Scripting.TextStream) As String
        ' Linelength = 144
        sImportLineBuffer = Nothing

        If oFile.AtEndOfStream Then
            sImportLineBuffer = Nothing
        Else
            ' Makes the same single-line check, with the prefix 0060 at positions 1-4.
            sImportLineBuffer = oFile.ReadLine
            If Left$(sImportLineBuffer, 4) <> "0060" Then
                sImportLineBuffer = ""
                BabelImportError("ValrobexJDE_F2100", FilenameImported, sImportLineBuffer, "10009", , , , oFile.Line)
            End If

        End If

        Return sImportLineBuffer

    End Function
    Public Function Read_ValrobexJDE_HB01_H1_Record(oFile As Scripting.TextStream) As String
        ' Linelength = 144
        sImportLineBuffer = Nothing

        If oFile.AtEndOfStream Then
            sImportLineBuffer = Nothing
        Else
            ' Makes the same test as the HB01 reader, reported under its own file-type value.
            sImportLineBuffer = oFile.ReadLine
            If Mid$(sImportLineBuffer, 3, 4) <> "HB01" Then
                sImportLineBuffer = ""
                BabelImportError(BabelFiles.FileType.ValrobexJDE_HB01_H1, FilenameImported, sImportLineBuffer, "10009", , , , oFile.Line)
            End If

        End If

        Return sImportLineBuffer

    End Function
    ' 01.08.2018 DTAZV - same as DTAUS but special chars are in another codepage (437, not 850)
    '
    Public Function ReadDTAZVRecord(oFile As Scripting.TextStream, sImportLineBuffer As String) As String

        ' Uses the same top-up logic as the DTAUS reader, but sImportLineBuffer is passed ByVal
        ' here. The caller's own variable is not changed, and only the returned string carries the
        ' added text.
        If Len(sImportLineBuffer) < 1000 Then
            If Not oFile.AtEndOfStream Then
                sImportLineBuffer = sImportLineBuffer & oFile.Read(2000)
                'XNET 25.02.2020
                'Remove line breaks from the read buffer
                sImportLineBuffer = Replace(Replace(sImportLineBuffer, vbCr, vbNullString), vbLf, vbNullString)
            Else
                If Len(sImportLineBuffer) < 128 Then
                    sImportLineBuffer = PadRight(sImportLineBuffer, 128)
                End If
            End If
        End If

        Return sImportLineBuffer

    End Function

    ' 08.02.2019 - Danske Bank collection file
    Public Function ReadDanskeBankCollectionRecord(oFile As Scripting.TextStream) As String

        ' Returns the first non-blank line starting with the quoted word COLLECTION, 12 characters
        ' with its quotes. Other lines are set to Nothing and read past, so end of stream without
        ' a match gives Nothing.
        sImportLineBuffer = Nothing

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) > 0 Then
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 12) = """COLLECTION""") Then
                        sImportLineBuffer = Nothing
                    Else
                        Exit Do
                    End If
                End If
            End If

        Loop

        Return sImportLineBuffer

    End Function
    ' 05.03.2019
    Public Function ReadAvtalegiroRecord(oFile As Scripting.TextStream) As String

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        ' Returns one line per call; i < 2 means a line has been taken. Types NY21 and NY00 pass;
        ' others are reported with code 10012 and, if the call returns, still returned padded to
        ' 80. Empty lines reset i to 1 and are read past.
        sImportLineBuffer = Nothing
        sImportRecord = Nothing
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' 05.03.2019
                    If Mid(sImportLineBuffer, 1, 4) <> "NY21" And Mid(sImportLineBuffer, 1, 4) <> "NY00" Then
                        sImportRecord = Nothing
                        BabelImportError(BabelFiles.FileType.Avtalegiro, FilenameImported, sImportLineBuffer, "10012")
                    End If

                End If
                If Len(sImportLineBuffer) < 80 Then
                    sImportLineBuffer = Mid(sImportLineBuffer & Space(80), 1, 80)
                End If
                sImportRecord = sImportLineBuffer
                i = i + 1
            End If
        Loop 'Bulk loop end

        Return sImportRecord

    End Function
    Public Function ReadReadMiderel_SE_FakturabetalningService(oFile As Scripting.TextStream)

        ' XNET 22.12.2010
        ' FIX: Added readline for recordpointer
        i = 1
        ' Accepted lines start with a digit from 0 to 8 and are exactly 80 characters long. A line
        ' starting with 9, or a 79-character line, is reported with code 10012 and still returned
        ' if the call returns.
        sImportLineBuffer = Nothing
        sImportRecord = Nothing
        Do While Not oFile.AtEndOfStream And i < 2
            sImportLineBuffer = oFile.ReadLine
            If Len(sImportLineBuffer) = 0 Then
                i = 1
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    ' 02.12.2022
                    If InStr("012345678", Mid(sImportLineBuffer, 1, 1), vbTextCompare) = 0 Or Not Len(sImportLineBuffer) = 80 Then
                        sImportRecord = Nothing
                        BabelImportError(BabelFiles.FileType.Miderel_SE_Plusgirot_FakturabetalningService, FilenameImported, sImportLineBuffer, "10012")
                    End If

                End If
                sImportRecord = sImportLineBuffer
                i = i + 1
            End If
        Loop 'Bulk loop end

        Return sImportRecord

    End Function
    Public Function ReadSEBSisuRecord(oFile As Scripting.TextStream)
        Dim bRecordFound As Boolean = False

        ' Returns the first non-blank line whose first character is 0, 1, 2 to 6, D or R, in any
        ' case, and which is at most 85 characters long. Other lines are set to Nothing and read
        ' past. ^Z ends the loop with nothing found.
        sImportLineBuffer = Nothing

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) = 0 Then
                ' We shall also read empty lines, but ^Z is escape-command
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If InStr("01D23456R", Left(sImportLineBuffer, 1), vbTextCompare) = 0 Then
                        sImportLineBuffer = Nothing
                    ElseIf Not Len(sImportLineBuffer) <= 85 Then
                        sImportLineBuffer = Nothing
                    Else
                        sImportRecord = sImportLineBuffer
                        bRecordFound = True
                        Exit Do
                    End If
                End If
            End If
            ' EmptyString is given sImportRecord, which this loop sets only on a match, so after a
            ' skipped line the test looks at the value left from before this call.
            If EmptyString(sImportRecord) Then
                BabelImportError(BabelFiles.FileType.SEB_Sisu, FilenameImported, sImportLineBuffer, "10010")
            End If
        Loop

        ' Without a record taken in this call, the previous one is not returned again
        If Not bRecordFound Then sImportRecord = Nothing
        Return sImportRecord


    End Function
    Public Function ReadSwedbankSUSRecord(oFile As Scripting.TextStream)

        ' Returns the first non-blank line with no check of its content; ^Z or end of stream gives
        ' Nothing.
        sImportLineBuffer = Nothing
        sImportRecord = Nothing

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) = 0 Then
                ' Empty lines are skipped
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    sImportRecord = sImportLineBuffer
                    Exit Do
                End If
            End If

        Loop

        Return sImportRecord

    End Function
    Public Function ReadCorporateFilePayments_Record(oFile As Scripting.TextStream)

        ' Returns the first non-blank line of at most 85 characters; longer lines are cleared and
        ' read past. sImportRecord is not reset on entry, so when no line is taken it still holds
        ' its earlier value.
        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(Trim(sImportLineBuffer)) = 0 Then
                ' We shall also read empty lines, but ^Z is escape-command
            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Len(sImportLineBuffer) > 85 Then
                        sImportLineBuffer = vbNullString
                    Else
                        sImportRecord = sImportLineBuffer
                        Exit Do
                    End If
                End If
            End If
            If EmptyString(sImportRecord) Then
                BabelImportError(BabelFiles.FileType.MiderelCorporateFilePayments, FilenameImported, sImportLineBuffer, "10010")
            End If
        Loop

        Return sImportRecord
    End Function

    Public Function ReadSwedbank_CardReconciliationRecord(ByRef oFile As Scripting.TextStream, Optional ByRef sSpecial As String = "") As String

        ' Returns the first non-blank line starting with F; others are cleared and read past.
        ' sImportRecord is not reset on entry, so on ^Z, or at end of stream without a match, it
        ' still holds its earlier value.
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            ' 29.11.2018 - Covering empty lines
            If Len(Trim$(sImportLineBuffer)) = 0 Then

            Else
                If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                    Exit Do
                Else
                    If Not (Left(sImportLineBuffer, 1) = "F") Then
                        sImportLineBuffer = ""
                    Else
                        sImportRecord = sImportLineBuffer
                        Exit Do
                    End If
                End If
            End If

        Loop

        Return sImportRecord

    End Function
    Public Function ReadKTLRecord(ByRef oFile As Scripting.TextStream) As String

        ' Returns sImportLineBuffer: the first line of 90 or 91 characters whose first character
        ' is 0, 3, 5 or 9. Other lines are reported with code 10011 and read past. A line under 5
        ' characters at end of stream gives "", and a failing last line of any other length is
        ' returned after its report.
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Len(sImportLineBuffer) > 0 AndAlso Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                Exit Do
            Else
                If Len(sImportLineBuffer) < 5 And oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                    Exit Do
                End If
                If Not Len(sImportLineBuffer) = 90 And Not Len(sImportLineBuffer) = 91 Then
                    sImportRecord = ""
                    BabelImportError(BabelFiles.FileType.KTL, FilenameImported, sImportLineBuffer, "10011")
                ElseIf "0359".IndexOf(Left(sImportLineBuffer, 1)) = -1 Then
                    sImportRecord = ""
                    BabelImportError(BabelFiles.FileType.KTL, FilenameImported, sImportLineBuffer, "10011")
                Else
                    Exit Do
                End If
            End If

        Loop

        Return sImportLineBuffer

    End Function
    ' XNET 20.01.2021
    Public Function ReadTITORecord(ByRef oFile As Scripting.TextStream) As String

        ' Returns the first line whose first three characters are T00, T10, T11, T40, T50 or T70.
        ' Other lines are reported with code 10011 and read past, and a line under 5 characters at
        ' end of stream gives "".
        sImportLineBuffer = ""

        Do While Not oFile.AtEndOfStream

            sImportLineBuffer = oFile.ReadLine

            If Asc(Mid(sImportLineBuffer, 1, 1)) = 26 Then '^Z - End of File
                Exit Do
            Else
                If Len(sImportLineBuffer) < 5 And oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                    Exit Do
                End If
                Select Case Left(sImportLineBuffer, 3)
                    Case "T00", "T10", "T11", "T40", "T50"
                        ' OK
                        Exit Do
                    Case "T70"
                        ' Returned, OK
                        Exit Do
                    Case Else
                        sImportRecord = ""
                        BabelImportError(BabelFiles.FileType.TITO, FilenameImported, sImportLineBuffer, "10011")
                End Select
            End If

        Loop

        Return sImportLineBuffer

    End Function

End Module
