' Checks a chosen flat file before it is imported. The file is read character by character through
' code page 1252, and characters outside the accepted ranges are recorded. Line breaks and the
' length of each line are then checked against an expected length. For files detected as Telepay,
' or whose first line starts with "AH", AnalyzeTelepay also checks records and their order. Every
' finding goes through addToErrorArray into aErrArray and listError, and each pass stops once
' iNoOfErrors exceeds iMaxNoOfErrors. Set FileName, or pick a file with cmdFileOpen, before
' calling Analyze; the list, ASCII box, View and Mail handlers read the state Analyze leaves
' behind.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Class frmPreProcess
    Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Set only through FormatExpected; nothing shown here reads it.
	''' </summary>
	Private fFormatExpected As valdeNia.BabelFiles.FileType
	Private nLineLenExpected As Long
	''' <summary>
	''' Filled by FindFileFormat. It chooses the Telepay branch in Analyze and is the import format
	''' cmdView_Click hands to BabelFile.
	''' </summary>
	Private fFormatDetected As valdeNia.BabelFiles.FileType
	''' <summary>
	''' Holds the length of the most recent line whose length differed from nLineLenExpected, not a
	''' value taken over the whole file.
	''' </summary>
	Private nLineLenDetected As Long
	Private nNoOfLinesFound As Long
	''' <summary>
	''' Rows 0, 1 and 2 hold message, sample text and line number, with one column per error. It
	''' starts with a single empty column, which the first error fills.
	''' </summary>
	Private aErrArray(2, 0) As String
	''' <summary>
	''' Double. In the character pass of Analyze it is an estimated line number worked out from the
	''' character count. In the ReadLine pass it is the real line count, and AnalyzeTelepay reuses
	''' it for physical lines.
	''' </summary>
	Private nNoOfLinesSoFar As Double
	Private nNoOfCharsSoFar As Double
	Private sPreviousLine As String
	Private sCurrentLine As String
	Private sPreviousRecord As String
    Private sCurrentRecord As String

    Private sLinePaddingChar As String
    Private sFileName As String
    Private sErrString As String = ""
    ''' <summary>
    ''' Analyze sets it to 5000. Every loop stops only once the count is above it, so one more error
    ''' plus the stop message can be logged.
    ''' </summary>
    Private iMaxNoOfErrors As Integer = 0
    Private iNoOfErrors As Integer = 0
    Private frmPre As frmPreProcess
    ''' <summary>
    ''' Cleared whenever a bad character is found or the analysis is cut short. cmdView.Enabled is
    ''' changed alongside it.
    ''' </summary>
    Private bCanView As Boolean = False
    ''' <summary>
    ''' Lines with their separators removed, collected by the line-break checks in Analyze. Nothing
    ''' means no line was split out. listFileContent and both ASCII displays index into it.
    ''' </summary>
    Private aLines() As String
    ''' <summary>
    ''' False while Analyze runs, so selecting an error during the run does not move the content
    ''' list.
    ''' </summary>
    Dim bErrorCheckingComplete As Boolean = False
    ''' <summary>
    ''' Applies the form styling and captions, then hides the result controls until Analyze makes
    ''' them visible.
    ''' </summary>
    Private Sub frmPreProcess_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load


        vb_Utils.FormvbStyle(Me, "dollar.jpg", 500, 60)
        vb_Utils.FormLRSCaptions(Me)

        cmdView.Enabled = False
        cmdMail.Enabled = False
        cmdMail.Enabled = False
        lblEMail.Visible = False
        lblErrorsFound.Visible = False
        lblFunction.Visible = False
        lblProgress.Visible = False
        ProgressBar1.Visible = False
        listError.Visible = False
        listFileContent.Visible = True
        lblAscii.Visible = True
        txtAscii.Visible = True
        txtEMailReceiver.Visible = False

    End Sub
	
	''' <summary>
	''' The start button runs the whole check; Analyze rethrows any failure from here.
	''' </summary>
	Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
		Call Analyze()
	End Sub
	
	
	''' <summary>
	''' Stored only; Analyze replaces the expected length by itself and never reads this format.
	''' </summary>
	Public Property FormatExpected() As valdeNia.BabelFiles.FileType
		Get
			FormatExpected = fFormatExpected
		End Get
		Set(ByVal Value As valdeNia.BabelFiles.FileType)
			fFormatExpected = Value
		End Set
	End Property
	
	Public Property LineLenExpected() As Long
		Get
			LineLenExpected = nLineLenExpected
		End Get
		Set(ByVal Value As Long)
			nLineLenExpected = Value
		End Set
	End Property
	Public ReadOnly Property LineLenDetected() As Long
		Get
			LineLenDetected = nLineLenDetected
		End Get
	End Property
	Public Property FileName() As String
		Get
			FileName = sFileName
		End Get
		Set(ByVal Value As String)
            sFileName = Value
        End Set
    End Property
    ''' <summary>
    ''' Asks bb_utils.DetectFileFormat for the format and keeps it in fFormatDetected. Returns -1
    ''' when a format matched, which counts as True under Option Strict Off, and returns NoMatch
    ''' otherwise.
    ''' </summary>
    Private Function FindFileFormat() As valdeNia.BabelFiles.FileType
        ' Find selected format and compare to expected

        fFormatDetected = bb_utils.DetectFileFormat(sFileName, False, "")
        If fFormatDetected <> valdeNia.BabelFiles.FileType.NoMatch Then
            FindFileFormat = -1
        Else
            FindFileFormat = valdeNia.BabelFiles.FileType.NoMatch
        End If

    End Function
	
	Public Function SelectFileFormat() As valdeNia.BabelFiles.FileType
	End Function
	Public Function CompareToSelectedFileFormat() As valdeNia.BabelFiles.FileType
	End Function
	''' <summary>
	''' Runs the passes in order: reset, character scan, line-break check (a CR/LF-only branch or a
	''' CRLF branch), ReadLine length check, format checks, and filling listFileContent. bContinue
	''' carries an early stop from one pass to the next. sErrString names the current step so that
	''' the rethrown exception says where it failed.
	''' </summary>
	Public Sub Analyze()
		
        ' Check proposed file
        ' Check linelenght
        Dim oStream As System.IO.StreamReader
        Dim sTmp As String
        Dim sCurrentChar As String

        Dim iNoOfLines As Integer
        Dim nNoOfChars As Double
        Dim iAscii As Integer
        Dim nNoSpace As Double
        Dim bContinue As Boolean = False
        Dim nNoFF As Double
        Dim lRecIndex As Integer = 0
        ' Reset first so that clicks in listError are ignored until this run finishes.
        bErrorCheckingComplete = False

        Try
            ' First reset all grids and counters:
            iMaxNoOfErrors = 5000
            listError.Items.Clear()
            listFileContent.Items.Clear()
            aLines = Nothing
            ' A fresh one-column array, so the empty-first-column test in addToErrorArray starts
            ' over.
            aErrArray = New String(2, 0) {}
            iNoOfErrors = 0
            lblErrorsFound.Text = LRS(60333, Nothing, Nothing, Nothing) & " 0" ' Errors found
            ProgressBar1.Value = 0

            ' Open file for viewing / reading lines
            If EmptyString(sFileName) Then
                ' With no file chosen, this runs the file-open handler so the user can pick one;
                ' the sender text is not used there.
                cmdFileOpen_Click("cmdView", Nothing)
            End If

            lblEMail.Visible = True
            lblErrorsFound.Visible = True
            lblFunction.Visible = True
            lblFunction.ForeColor = System.Drawing.Color.Black
            lblProgress.Visible = True
            ProgressBar1.Visible = True
            listError.Visible = True

            listFileContent.Visible = True
            lblAscii.Visible = False
            txtAscii.Visible = True
            txtEMailReceiver.Visible = True

            sErrString = "FindFileFormat"
            ' Not applies to the -1 or NoMatch returned by FindFileFormat, not to a Boolean.
            If Not FindFileFormat() Then
                ' Sikre aa sette en default for fileformatexpected, hvis ikke finnes fra fr !
                SelectFileFormat()
            End If
            ' format expected is set in BabelExport, or by board;
            ' Format detected is set automatically, length detected nLineLenDetected
            bCanView = True
            cmdView.Enabled = True
            cmdMail.Enabled = True

            ' Both branches give 80, so every format is measured against 80-character lines.
            Select Case fFormatDetected
                Case valdeNia.BabelFiles.FileType.Telepay2
                    nLineLenExpected = 80
                Case Else
                    nLineLenExpected = 80
            End Select

            sErrString = "File.OpenText1"
            ' Through code page 1252, most bytes 128-159 decode to characters above 255, for
            ' example 0x80 to U+20AC. The few that stay below 160 are caught by the 128-159
            ' branch.
            oStream = New System.IO.StreamReader(sFileName, System.Text.Encoding.GetEncoding(1252))

            lblFunction.Text = LRS(60337, Nothing, Nothing, Nothing) ' Checking file format
            Call Pause(0.2)
            ProgressBar1.Value = 10

            ' Check linelength and file for other errors
            '*******************************************
            sErrString = "oStream.Read"
            sTmp = ""
            lRecIndex = 0
            Do
                lRecIndex = lRecIndex + 1
                nNoOfLinesSoFar = (Int((Len(sTmp) - nNoFF - nNoSpace) / nLineLenExpected)) + 1
                If nNoOfLinesSoFar = 7 Then
                    iAscii = iAscii
                End If
                ' On an empty file the first Read returns -1. That value reaches the final Else
                ' and is logged as a bad character.
                iAscii = oStream.Read
                ' Codes 32-126 and CR/LF are kept as they are. Codes 160-255 become spaces without
                ' an error. Codes 128-159, codes above 255 and other control codes are logged,
                ' replaced by a space, counted in nNoSpace, and disable View.
                If iAscii > 31 And iAscii < 97 Then
                    ' Valid btw "Space" And "a" if lower_case = false
                    sCurrentChar = Convert.ToChar(iAscii)
                ElseIf iAscii = 13 Or iAscii = 10 Then
                    ' LineBreaks
                    sCurrentChar = Convert.ToChar(iAscii)
                ElseIf iAscii > 159 And iAscii < 256 Then
                    sCurrentChar = " "
                ElseIf iAscii > 127 And iAscii < 160 Then
                    addToErrorArray(LRS(60308, Nothing, Nothing, Nothing) & iAscii.ToString & LRS(60309, Nothing, Nothing, Nothing) & CStr(Len(sTmp)) & LRS(60310, Nothing, Nothing, Nothing) & CStr(Len(sTmp) - nNoFF - nNoSpace - ((nNoOfLinesSoFar - 1) * nLineLenExpected)), , CStr(nNoOfLinesSoFar))
                    sCurrentChar = " "
                    nNoSpace = nNoSpace + 1
                    bCanView = False
                    cmdView.Enabled = False
                ElseIf iAscii > 255 Then
                    addToErrorArray(LRS(60308, Nothing, Nothing, Nothing) & iAscii.ToString & LRS(60309, Nothing, Nothing, Nothing) & CStr(Len(sTmp)) & LRS(60310, Nothing, Nothing, Nothing) & CStr(Len(sTmp) - nNoFF - nNoSpace - ((nNoOfLinesSoFar - 1) * nLineLenExpected)), , CStr(nNoOfLinesSoFar))
                    sCurrentChar = " "
                    nNoSpace = nNoSpace + 1
                    bCanView = False
                    cmdView.Enabled = False
                ElseIf iAscii > 96 And iAscii < 127 Then
                    sCurrentChar = Convert.ToChar(iAscii)
                Else
                    addToErrorArray(LRS(60308, Nothing, Nothing, Nothing) & iAscii.ToString & LRS(60309, Nothing, Nothing, Nothing) & CStr(Len(sTmp)) & LRS(60310, Nothing, Nothing, Nothing) & CStr(Len(sTmp) - nNoFF - nNoSpace - ((nNoOfLinesSoFar - 1) * nLineLenExpected)), , CStr(nNoOfLinesSoFar))
                    sCurrentChar = " "
                    nNoSpace = nNoSpace + 1
                    bCanView = False
                    cmdView.Enabled = False
                End If

                sTmp = sTmp & sCurrentChar

                ' Stops at end of stream or once more than 5,000,000 characters are held, so the
                ' later checks see only that prefix.
                If oStream.EndOfStream Or Len(sTmp) > 5000000 Then
                    Exit Do
                End If ' End File

                ' Once over the cap, the later passes are skipped and the red "streams of errors"
                ' result is shown at the end.
                If iNoOfErrors > iMaxNoOfErrors Then
                    ' We've got enough errors
                    ProgressBar1.Value = 100
                    addToErrorArray(LRS(60340, Nothing, Nothing, Nothing), , CStr(nNoOfLinesSoFar))
                    lblFunction.Text = LRS(60340, Nothing, Nothing, Nothing)
                    bContinue = True
                    ' Jump out of the loop
                    Exit Do
                End If

                ' Check for endofline ?
                If sCurrentChar = vbCr Or sCurrentChar = vbLf Then
                    ' CR and LF are counted separately, so each CRLF adds 2 to nNoFF.
                    nNoFF = nNoFF + 1
                End If

            Loop

            oStream.Close()

            lblFunction.Text = LRS(60406, Nothing, Nothing, Nothing) 'Checking for necessary linebreaks
            Call Pause(0.2)
            ProgressBar1.Value = 20

            sErrString = "Check for CRLF"
            ' InStr is 1-based and returns 0 when there is no match. Without any CRLF pair, only
            ' the first CR and the first LF are checked.
            If InStr(sTmp, vbCrLf) = 0 Then
                ' No CRLF at all !
                sErrString = "Check for CR"
                ' For a correct first line of 80 characters, the first CR sits at position 81.
                iAscii = InStr(sTmp, vbCr) 'Legger feil nr
                ' Any other position means a wrong first-line length; position 81 gets the 60313
                ' message with the position.
                If iAscii <> nLineLenExpected + 1 And iAscii > 0 Then
                    ' no closing crlf found
                    addToErrorArray(LRS(60311, Nothing, Nothing, Nothing) & nLineLenExpected.ToString & ". " & LRS(60312, Nothing, Nothing, Nothing) & iAscii.ToString, sTmp.Substring(0, iAscii))
                ElseIf iAscii > 0 Then
                    addToErrorArray(LRS(60313, Nothing, Nothing, Nothing) & iAscii.ToString, sTmp.Substring(0, iAscii))
                End If
                sErrString = "Check for LF"
                ' The first LF is measured against position 81 in the same way.
                iAscii = InStr(sTmp, vbLf) 'Might give error message...
                If iAscii <> nLineLenExpected + 1 Then
                    ' no closing crlf found
                    addToErrorArray(LRS(60314, Nothing, Nothing, Nothing) & nLineLenExpected.ToString & ". " & LRS(60312, Nothing, Nothing, Nothing) & iAscii.ToString, sTmp.Substring(0, iAscii))
                ElseIf iAscii > 0 Then
                    addToErrorArray(LRS(60315, Nothing, Nothing, Nothing) & iAscii.ToString, sTmp.Substring(0, iAscii))

                End If
                ' Add each line to an arraý....
                If Not bContinue Then
                    ' Only the first line is stored in this branch. With an LF at 81, characters
                    ' 0-79 are kept.
                    If iAscii > 1 Then
                        If aLines Is Nothing Then
                            ' first
                            ReDim aLines(0)
                            aLines(0) = sTmp.Substring(0, iAscii - 1) ' Exclude LineSeparator
                        Else
                            ReDim Preserve aLines(aLines.GetUpperBound(0) + 1)
                            aLines(aLines.GetUpperBound(0)) = sTmp.Substring(0, iAscii - 1) ' Exclude LineSeparator
                        End If
                    End If
                End If

                ' Under Option Strict Off a non-zero InStr result counts as True, so this means
                ' "CR present but no LF". The sample is at most the first 320 characters of sTmp.
                If InStr(sTmp, vbLf) = 0 And InStr(sTmp, vbCr) Then
                    ' Inverterte == ...
                    addToErrorArray(LRS(60316, Nothing, Nothing, Nothing), sTmp.Substring(0, Math.Min(320, sTmp.Length)))
                    ' Blocks the ReadLine pass and the format checks.
                    bContinue = True ' Get out of loop

                End If
            Else
                ' CRLF
                '::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::::
                sErrString = "Check for CRLF, position"
                ' Takes the first CRLF in the remaining text and checks its position. The line is
                ' stored without the CRLF, then cut from sTmp together with the CRLF. This repeats
                ' until no CRLF is left.
                iAscii = 0
                ' The number of the line now being cut; it goes with each error as its line
                ' number.
                nNoOfLinesFound = 1
                Do
                    iAscii = InStr(sTmp, vbCrLf)
                    If iAscii = 0 Then
                        Exit Do 'No more crlf's left
                    End If
                    ' Each line must end exactly at position 81, meaning 80 characters before the
                    ' CRLF.
                    If iAscii <> nLineLenExpected + 1 Then
                        ' no closing crlf found
                        addToErrorArray(LRS(60317, Nothing, Nothing, Nothing) & nLineLenExpected.ToString & ". " & LRS(60312, Nothing, Nothing, Nothing) & iAscii.ToString, sTmp.Substring(0, iAscii), nNoOfLinesFound.ToString)
                    End If
                    ' A lone CR is searched for in characters 1 to just before the CRLF, so a
                    ' break at the line's first character or on a line of one character is not
                    ' seen.
                    If iAscii > 2 Then
                        If InStr(sTmp.Substring(1, iAscii - 2), vbCr) > 0 Then
                            ' Crlf inside line
                            addToErrorArray(LRS(60318, Nothing, Nothing, Nothing) & " " & LRS(60312, Nothing, Nothing, Nothing) & " " & InStr(sTmp.Substring(1, iAscii - 1), vbCr).ToString, sTmp.Substring(0, iAscii), nNoOfLinesFound.ToString)
                            ' A lone break stops the splitting and blocks every later pass.
                            bContinue = True
                            Exit Do
                        ElseIf InStr(sTmp.Substring(1, iAscii - 1), vbLf) > 0 Then
                            addToErrorArray(LRS(60319, Nothing, Nothing, Nothing) & " " & LRS(60312, Nothing, Nothing, Nothing) & " " & InStr(sTmp.Substring(1, iAscii - 1), vbLf).ToString, sTmp.Substring(0, iAscii), nNoOfLinesFound.ToString)
                            bContinue = True
                            Exit Do
                        End If
                    End If
                    If Not bContinue Then
                        ' Add each line to an arraý....
                        If aLines Is Nothing Then
                            ' first
                            ReDim aLines(0)
                            aLines(0) = sTmp.Substring(0, iAscii - 1) ' Exclude LineSeparator
                        Else
                            ReDim Preserve aLines(aLines.GetUpperBound(0) + 1)
                            aLines(aLines.GetUpperBound(0)) = sTmp.Substring(0, iAscii - 1) ' Exclude LineSeparator
                        End If
                    End If

                    ' With the CRLF at 81, the CR is at index 80 and the LF at 81, so the rest
                    ' starts at 82. Text after the last CRLF is never stored in aLines.
                    sTmp = sTmp.Substring(iAscii + 1)
                    nNoOfLinesFound = nNoOfLinesFound + 1

                    ' Same cap as in the character pass; the stop message carries nNoOfLinesSoFar
                    ' from that pass.
                    If iNoOfErrors > iMaxNoOfErrors Then
                        ' We've got enough errors
                        ProgressBar1.Value = 100
                        addToErrorArray(LRS(60340, Nothing, Nothing, Nothing), , CStr(nNoOfLinesSoFar))
                        lblFunction.Text = LRS(60340, Nothing, Nothing, Nothing)
                        bContinue = True
                        Exit Do
                    End If

                Loop
            End If
            ' No matter if file uses CR,LF or CRLF...

            If Not bContinue Then

                sErrString = "File.OpenText1"
                ' Reopened from the start. ReadLine accepts CR, LF or CRLF, so lengths are checked
                ' line by line whatever the separator.
                oStream = New System.IO.StreamReader(sFileName, System.Text.Encoding.GetEncoding(1252))

                lblFunction.Text = LRS(60407, Nothing, Nothing, Nothing) 'Checking for necessary linebreaks
                Call Pause(0.2)
                ' Reset so the counters hold real line and character totals for this pass.
                nNoOfLinesSoFar = 0
                nNoOfCharsSoFar = 0

                Do
                    sErrString = "oStream.ReadLine"
                    sTmp = oStream.ReadLine
                    nNoOfLinesSoFar = nNoOfLinesSoFar + 1
                    nNoOfCharsSoFar = nNoOfCharsSoFar + Len(sTmp)
                    ' The progress bar stays at 25 for the whole pass.
                    ProgressBar1.Value = 25

                    If Len(sTmp) <> nLineLenExpected Then
                        nLineLenDetected = Len(sTmp)

                        ' Each line whose length is not nLineLenExpected is logged with its real
                        ' line number and its text as the sample.
                        addToErrorArray(LRS(60320, Nothing, Nothing, Nothing) & Str(nLineLenDetected) & ". " & LRS(60321, Nothing, Nothing, Nothing) & CStr(nLineLenExpected), sTmp, nNoOfLinesSoFar.ToString)
                    End If
                    sPreviousLine = sTmp

                    ' A trailing line break adds no extra empty line, since EndOfStream is already
                    ' True after the last text line.
                    If oStream.EndOfStream Then
                        Exit Do
                    End If ' End File

                    If iNoOfErrors > iMaxNoOfErrors Then
                        ' We've got enough errors
                        ProgressBar1.Value = 100
                        addToErrorArray(LRS(60340, Nothing, Nothing, Nothing), , CStr(nNoOfLinesSoFar))
                        lblFunction.Text = LRS(60340, Nothing, Nothing, Nothing)
                        bContinue = True
                        ' Jump out of the loop
                        Exit Do
                    End If
                Loop
                oStream.Close()
                oStream = Nothing

                ' Without any stored line, the format checks would have nothing to test against.
                If aLines Is Nothing Then
                    ' Other errors will often lead to errors, stop here!
                    bContinue = True
                End If

                If Not bContinue Then
                    ' Additional checking
                    Select Case fFormatDetected
                        Case valdeNia.BabelFiles.FileType.Telepay2
                            sErrString = "Analysing Telepay"
                            Call AnalyzeTelepay()
                        Case Else
                            ' A first stored line shorter than 2 characters does not match.
                            If aLines(0).StartsWith("AH", StringComparison.Ordinal) Then
                                'First two positions correpond to Norwegian Telepay
                                sErrString = "Analysing Telepay"
                                Call AnalyzeTelepay()
                            End If
                    End Select
                    ProgressBar1.Value = 100
                    ' The success text is shown whenever the run was not stopped, even if earlier
                    ' passes logged errors.
                    lblFunction.Text = LRS(60338, Nothing, Nothing, Nothing) 'File is successfully analysed
                End If
            Else
                'Have to ned analysis
                bCanView = False 'Is also set in Analyze, not tested
                cmdView.Enabled = False
                ProgressBar1.Value = 100
                lblFunction.Text = LRS(60339, Nothing, Nothing, Nothing) 'File analysed, with streams of errors
                lblFunction.ForeColor = System.Drawing.Color.Red
                ' Logged as an error too, so the mailed list ends with the result.
                addToErrorArray(LRS(60339, Nothing, Nothing, Nothing))
            End If
            bErrorCheckingComplete = True
            ' Numbers are not padded by "####", so entries read "12:text".
            ' listFileContent_SelectedIndexChanged strips through the colon.
            If Not aLines Is Nothing Then
                For iAscii = 0 To aLines.GetUpperBound(0)
                    listFileContent.Items.Add(Format(iAscii + 1, "####") & ":" & aLines(iAscii))
                Next iAscii
            End If

        Catch exCrap As Exception

            ' Only the message text of the caught exception is kept in the new one, together with
            ' the step from sErrString.
            Dim sMessage As String = ""
            sMessage &= "(BB) Source: oPayment.ReadPelnoVikMappingOut." & vbCrLf
            sMessage &= "ErrorNo: " & Err.Number & vbCrLf
            sMessage &= "ErrorInfo: " & sErrString & vbCrLf
            sMessage &= "ErrorMsgEx: " & exCrap.Message & vbCrLf
            sMessage &= "Callstack:" & Environment.StackTrace

            Throw New Exception(sMessage)

        End Try
	End Sub
	
	
	''' <summary>
	''' Builds each record from one physical line plus up to three more; four lines of 80 characters
	''' give the 320 the final check wants. For each record it checks the type at 1-based 41-48, the
	''' order of types against the previous record, the 8-character prefix, and the serial at
	''' 1-based 71-74 within a batch. The file must end on a 320-character BETFOR99.
	''' </summary>
	Public Sub AnalyzeTelepay()
        Dim oStream As System.IO.StreamReader
        Dim sReadLine As String
        Dim sTotalReadLine As String = ""
        Dim sPrevTotalReadLine As String
        Dim sPrevBatchID As String
        Dim sBETFOR As String = ""
        Dim sPrevBETFOR As String = ""
        Dim lRecIndex As Long
        Dim lTmp As Long
        Dim iAscii As Integer
        Dim nNoOfCRLF As Double
        Dim nNoSpace As Double
        Dim sCurrentChar As String
        Dim bContinue As Boolean = False
        Dim nNoFF As Double
        Dim lRecIDNo As Long = 0
        Dim lPrevRecIDNo As Long = 0
        Dim sAH200 As String = ""
        Dim bValidSequence As Boolean = True

        nNoOfLinesSoFar = 0
        sErrString = "File.OpenText"
        ' Opened outside the Try and closed in Finally, so every exit path closes it.
        oStream = New System.IO.StreamReader(sFileName, System.Text.Encoding.GetEncoding(1252))
        Try
        lblFunction.Text = LRS(60341, Nothing, Nothing, Nothing) 'Analysing Telepay
        Call Pause(0.2)
        ProgressBar1.Value = 50

        Do
            sErrString = "Read and check records"
            ' At end of stream before a new record can start, the last record is logged again and
            ' the loop ends at the bContinue check.
            If Not oStream.EndOfStream Then
                sTotalReadLine = oStream.ReadLine
                nNoOfLinesSoFar = nNoOfLinesSoFar + 1
            Else
                addToErrorArray(LRS(60322, Nothing, Nothing, Nothing), sTotalReadLine, nNoOfLinesSoFar.ToString)
                bContinue = True
            End If
            'First check if linelength is correct, and if next line is also header
            For lTmp = 1 To 3
                If Not oStream.EndOfStream Then
                    ' If the stream runs out before three more lines are read, the record stays
                    ' short and the next loop check ends the run.
                    sReadLine = oStream.ReadLine
                    sTotalReadLine = sTotalReadLine & sReadLine
                    nNoOfLinesSoFar = nNoOfLinesSoFar + 1
                Else
                    addToErrorArray(LRS(60322, Nothing, Nothing, Nothing), sTotalReadLine, nNoOfLinesSoFar.ToString)
                    Exit For
                End If
                If sReadLine.Length > 4 Then
                    ' A continuation line starting with AH200 ends the analysis at the bContinue
                    ' check.
                    If sReadLine.Substring(0, 5) = "AH200" Then
                        addToErrorArray(LRS(60322, Nothing, Nothing, Nothing), sTotalReadLine, nNoOfLinesSoFar.ToString)
                        bContinue = True
                        Exit For
                    End If
                End If
            Next lTmp
            sErrString = "Read and check records. " & sTotalReadLine

            If sTotalReadLine.Length > 7 Then
                ' The record type sits at 0-based 40 to 47, which needs at least 48 characters.
                ' Mid returns what is there, so a shorter record gives a short or empty type.
                sBETFOR = VB.Mid(sTotalReadLine, 41, 8)
                If Not TelepayValidBetfor(sBETFOR) Then
                    If EmptyString(sBETFOR) Then
                        addToErrorArray(LRS(60323, Nothing, Nothing, Nothing), sTotalReadLine, CStr(nNoOfLinesSoFar))
                    Else
                        addToErrorArray(LRS(60324, Nothing, Nothing, Nothing) & sBETFOR, sTotalReadLine, CStr(nNoOfLinesSoFar))
                    End If
                    bValidSequence = False
                End If
            End If

            ' Also reached one record after a sequence error, because bContinue set below ends the
            ' loop only here.
            If bContinue Then
                addToErrorArray(LRS(60323, Nothing, Nothing, Nothing), sTotalReadLine, CStr(nNoOfLinesSoFar))
                Exit Do
            End If

            If sTotalReadLine.Length > 8 Then

                ' The ninth character, index 8, is what the order rules compare with "U", "I" or
                ' "1".
                sAH200 = sTotalReadLine.Substring(0, 9)
                If sPrevBETFOR.Length > 0 Then
                    bValidSequence = True
                    ' Each matching branch with an empty body is an accepted transition. Only the
                    ' nested tests below set bValidSequence to False.
                    If sBETFOR = "BETFOR00" And (sPrevBETFOR = "BETFOR99" Or sPrevBETFOR = "") Then
                    ElseIf sBETFOR = "BETFOR00" And sPrevBETFOR = "BETFOR21" And sPrevTotalReadLine.Length > 265 Then
                        ' A BETFOR00 after a BETFOR21 needs "E" at 0-based 266 of that previous
                        ' record.
                        If sPrevTotalReadLine.Substring(266, 1) = "E" Then
                        Else
                            bValidSequence = False
                        End If
                    ElseIf sBETFOR = "BETFOR01" And (sPrevBETFOR = "BETFOR00" Or sPrevBETFOR = "BETFOR04") And sAH200.Substring(8, 1) = "U" Then
                    ElseIf sBETFOR = "BETFOR02" And sPrevBETFOR = "BETFOR01" And sAH200.Substring(8, 1) = "U" Then
                    ElseIf sBETFOR = "BETFOR03" And sPrevBETFOR = "BETFOR02" And sAH200.Substring(8, 1) = "U" Then
                    ElseIf sBETFOR = "BETFOR04" And (sPrevBETFOR = "BETFOR03" Or sPrevBETFOR = "BETFOR04") And sAH200.Substring(8, 1) = "U" Then
                    ElseIf sBETFOR = "BETFOR21" And (sPrevBETFOR = "BETFOR00" Or sPrevBETFOR = "BETFOR22" Or sPrevBETFOR = "BETFOR23") And sAH200.Substring(8, 1) = "I" Then
                    ElseIf sBETFOR = "BETFOR21" And sPrevBETFOR = "BETFOR21" And sPrevTotalReadLine.Length > 265 Then
                        ' A BETFOR21 after a BETFOR21 needs "E" at 0-based 266 of the previous
                        ' record and "I" at index 8 of this one.
                        If sPrevTotalReadLine.Substring(266, 1) = "E" And sAH200.Substring(8, 1) = "I" Then
                        Else
                            bValidSequence = False
                        End If
                    ElseIf sBETFOR = "BETFOR22" And (sPrevBETFOR = "BETFOR21" Or sPrevBETFOR = "BETFOR22") And sAH200.Substring(8, 1) = "1" Then
                    ElseIf sBETFOR = "BETFOR23" And (sPrevBETFOR = "BETFOR21" Or sPrevBETFOR = "BETFOR23" Or sPrevBETFOR = "BETFOR23") And sAH200.Substring(8, 1) = "I" Then
                    ElseIf sBETFOR = "BETFOR99" And (sPrevBETFOR = "BETFOR04" Or sPrevBETFOR = "BETFOR23" Or sPrevBETFOR = "BETFOR22") Then
                    ElseIf sBETFOR = "BETFOR99" And sPrevBETFOR = "BETFOR21" And sPrevTotalReadLine.Length > 266 Then
                        If sPrevTotalReadLine.Substring(266, 1) = "E" Then
                        End If
                    End If
                    ' Two transitions get their own message and all others a general one; each
                    ' shows the previous record and then this one.
                    If Not bValidSequence Then
                        If sBETFOR = "BETFOR21" And sPrevBETFOR = "BETFOR04" Then
                            'BETFOR21 NOT OK after BETFOR04
                            addToErrorArray(LRS(60325, Nothing, Nothing, Nothing) & sPrevTotalReadLine, LRS(60326, Nothing, Nothing, Nothing) & sTotalReadLine, nNoOfLinesSoFar.ToString)
                        ElseIf sBETFOR = "BETFOR01" And (sPrevBETFOR = "BETFOR23" Or sPrevBETFOR = "BETFOR22") Then
                            'BETFOR01 NOT OK after BETFOR22 or BETFOR23
                            addToErrorArray(LRS(60325, Nothing, Nothing, Nothing) & sPrevTotalReadLine, LRS(60326, Nothing, Nothing, Nothing) & sTotalReadLine, nNoOfLinesSoFar.ToString)
                        Else
                            addToErrorArray(LRS(60327, Nothing, Nothing, Nothing) & sPrevTotalReadLine, LRS(60326, Nothing, Nothing, Nothing) & sTotalReadLine, nNoOfLinesSoFar.ToString)
                        End If
                        bContinue = True
                    End If
                End If

                ' The first eight characters must be one of the three accepted prefixes; the first
                ' test is repeated on the same value.
                sAH200 = sTotalReadLine.Substring(0, 8)
                If sAH200 = "AH200TBI" Or sAH200 = "AH200TBI" Then
                    'OK First recordtype
                ElseIf sAH200 = "AH201TBR" Then
                    'OK Next record
                ElseIf sAH200 = "AH202TBR" Then
                    'OK Next record
                Else
                    addToErrorArray(LRS(60328, Nothing, Nothing, Nothing), sTotalReadLine, nNoOfLinesSoFar.ToString)
                End If
            End If

            ' Serial at 0-based 70-73. A blank value sets 0, and a non-numeric one keeps the last
            ' value read. It must be one more than the previous serial unless the previous is 0.
            ' Example: 0004 then 0006 is logged. The line given is the record's first physical
            ' line.
            If sTotalReadLine.Length > 74 Then
                If Not EmptyString(sTotalReadLine.Substring(70, 4)) Then
                    If IsNumeric(sTotalReadLine.Substring(70, 4)) Then
                        lRecIDNo = CInt(sTotalReadLine.Substring(70, 4))
                    End If
                Else
                    lRecIDNo = 0
                End If
                ' On the first record sPrevBatchID is Nothing, which VB compares as an empty
                ' string. So the first BETFOR00 always resets the serial chain.
                If sBETFOR = "BETFOR00" And sPrevBatchID <> sTotalReadLine.Substring(60, 11) Then
                    lPrevRecIDNo = 0
                End If
                If lPrevRecIDNo > 0 And Not lRecIDNo - lPrevRecIDNo = 1 Then
                    ' Check on new BatchID here, and reset lPrevRecIDNo
                    ' positions 70 - 73 must be in sequence ! BETFOR is 00..99
                    addToErrorArray(LRS(60329, Nothing, Nothing, Nothing) & lRecIDNo.ToString & LRS(60330, Nothing, Nothing, Nothing) & lPrevRecIDNo.ToString, sTotalReadLine, (nNoOfLinesSoFar - 3).ToString)
                End If
            End If

            If sTotalReadLine.Length > 7 Then
                If sBETFOR = "BETFOR00" Then
                    ' A new batch ID, 11 characters from 0-based 60, restarts the serial check.
                    If sPrevBatchID <> sTotalReadLine.Substring(60, 11) Then
                        lPrevRecIDNo = 0
                        sPrevBatchID = sTotalReadLine.Substring(60, 11)
                    End If
                End If
                sPrevBETFOR = sBETFOR
                sPrevTotalReadLine = sTotalReadLine
                ' Stores this record's serial, which becomes the base for the next record's check.
                lPrevRecIDNo = lRecIDNo
            End If

            If oStream.EndOfStream Then
                Exit Do
            End If ' End File
        Loop

        If Not bContinue Then
            ' The last record read must be a BETFOR99 of exactly 320 characters.
            If sBETFOR <> "BETFOR99" Or Len(sTotalReadLine) <> 320 Then
                addToErrorArray(LRS(60331, Nothing, Nothing, Nothing), sTotalReadLine, nNoOfLinesSoFar.ToString)
                bContinue = True
            End If
            ProgressBar1.Value = 100
        End If

        If bContinue Then
            'Have to ned analysis
            bCanView = False 'Is also set in Analyze, not tested
            cmdView.Enabled = False
        End If
        Finally
        oStream.Close()
        oStream = Nothing
        End Try
    End Sub
	
	Public Sub ReportError()
		
	End Sub

    Public Function RetryWithMending() As Boolean

    End Function
	
	Public Function LetPelnoVikCorrect() As Boolean
		
	End Function
	
	''' <summary>
	''' Grows the array only once column 0 is filled, so the first error uses the starting column
	''' and the second makes it (2, 1). With a line number, the list entry starts with "Line: n ",
	''' which listError_SelectedIndexChanged parses.
	''' </summary>
	Private Sub addToErrorArray(ByVal sErrString0 As String, Optional ByVal sErrString1 As String = "", Optional ByVal sErrstring2 As String = "")
		' Do not increase arraysize before second time
		If (aErrArray(0, 0) IsNot Nothing) Then
			ReDim Preserve aErrArray(2, aErrArray.GetUpperBound(1) + 1)
		End If
		aErrArray(0, aErrArray.GetUpperBound(1)) = CStr(sErrString0)
		aErrArray(1, aErrArray.GetUpperBound(1)) = CStr(sErrString1)
		aErrArray(2, aErrArray.GetUpperBound(1)) = CStr(sErrstring2)
		If Not EmptyString(sErrstring2) Then
			listError.Items.Add("Line: " & CStr(sErrstring2) & " " & CStr(sErrString0) & " " & CStr(sErrString1))
		Else
			listError.Items.Add(CStr(sErrString0) & " " & CStr(sErrString1))
		End If
		iNoOfErrors = iNoOfErrors + 1
		' The count label is refreshed on every call, and cmdMail_Click reuses its text as the
		' first line.
		lblErrorsFound.Text = LRS(60333, Nothing, Nothing, Nothing) & " " & CStr(iNoOfErrors)
	End Sub
	''' <summary>
	''' True for exactly nine record types; anything else, including a short or empty value, gives
	''' False.
	''' </summary>
	Private Function TelepayValidBetfor(ByVal sBETFOR As String) As Boolean
		TelepayValidBetfor = False
		Select Case sBETFOR
			Case "BETFOR00"
				TelepayValidBetfor = True
			Case "BETFOR01"
				TelepayValidBetfor = True
			Case "BETFOR02"
				TelepayValidBetfor = True
			Case "BETFOR03"
				TelepayValidBetfor = True
			Case "BETFOR04"
				TelepayValidBetfor = True
			Case "BETFOR21"
				TelepayValidBetfor = True
			Case "BETFOR22"
				TelepayValidBetfor = True
			Case "BETFOR23"
				TelepayValidBetfor = True
			Case "BETFOR99"
				TelepayValidBetfor = True
		End Select
	End Function
	
    ''' <summary>
    ''' Also called from Analyze when no file is set. It hides results and clears aLines and the
    ''' content list, then takes the browsed path as sFileName. aErrArray is left for Analyze to
    ''' reset.
    ''' </summary>
    Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
        Dim sStartDir As String
        ' Clear grids, labels etc
        ' --------------------------
        lblEMail.Visible = False
        lblErrorsFound.Visible = False
        lblFunction.Visible = False
        lblProgress.Visible = False
        ProgressBar1.Visible = False
        listError.Visible = False
        listFileContent.Visible = False
        listFileContent.Items.Clear()
        'NEED TO DUMP THE ARRAY TOO
        aLines = Nothing
        lblAscii.Visible = False
        txtAscii.Visible = False
        txtAscii.Text = ""
        txtEMailReceiver.Visible = False

        sStartDir = vb_Utils.BrowseForFilesOrFolders(txtFilename.Text, Me, LRS(60054, Nothing, Nothing, Nothing), True)
        txtFilename.Text = sStartDir
        sFileName = sStartDir

        listError.Items.Clear()

        lblErrorsFound.Text = LRS(60333, Nothing, Nothing, Nothing) & " 0" 'Errors found
        lblFunction.Text = ""

    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Mails the analysed file with the errors found (line, text, sample) to the receiver typed in.
    ''' </summary>
    Private Sub cmdMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim oMail As New valdeNia.vbMail
        Dim i As Integer
        oMail.AddReceivers(Trim(txtEMailReceiver.Text))
        oMail.Subject = "PelnoVik: " & sFileName
        oMail.Body = lblErrorsFound.Text & vbCrLf
        For i = 0 To aErrArray.GetUpperBound(1)
            oMail.Body = oMail.Body & aErrArray(2, i) & " " & aErrArray(0, i) & " " & aErrArray(1, i) & vbCrLf
        Next i
        oMail.AddAttachment(sFileName)
        oMail.Send()
    End Sub

    ''' <summary>
    ''' Imports the file with the detected format into a new BabelFiles collection. The viewer opens
    ''' only when Import returns 1.
    ''' </summary>
    Private Sub cmdView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView.Click
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim iReturnValue As Integer
        Dim frmViewer As valdeNia.bbViewer
        oBabelFiles = New valdeNia.BabelFiles
        oBabelFile = oBabelFiles.Add("")
        oBabelFile.ImportFormat = fFormatDetected
        oBabelFile.FilenameIn = sFileName

        iReturnValue = oBabelFile.Import

        If iReturnValue = 1 Then
            ' OK
            frmViewer = New valdeNia.bbViewer
            frmViewer.BabelFiles = oBabelFiles
            frmViewer.Show()
        End If


    End Sub

    ''' <summary>
    ''' "Line: 12 msg" becomes "12 msg", and Val of the text up to the first space gives 12, so
    ''' index 11. Entries without a line number keep index 0. The index is clamped to the last item,
    ''' and the list scrolls to show five lines above it.
    ''' </summary>
    Private Sub listError_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listError.SelectedIndexChanged
        Dim LineNumberToView As Double
        Dim sLineNumber As String
        Dim sTmp As String
        If bErrorCheckingComplete Then
            If InStr(listError.Text, "Line: ") > 0 Then
                ' Err message from tests with linenumber
                sLineNumber = listError.Text.Substring(InStr(listError.Text, "Line: ") - 1)
                sLineNumber = sLineNumber.Replace("Line: ", "")
                LineNumberToView = Val(sLineNumber.Substring(0, InStr(sLineNumber, " "))) - 1
            End If
            If LineNumberToView < listFileContent.Items.Count Then
                listFileContent.SelectedIndex = LineNumberToView
            Else
                listFileContent.SelectedIndex = listFileContent.Items.Count - 1
            End If
            If LineNumberToView - 5 > 1 Then
                listFileContent.TopIndex = LineNumberToView - 5
            Else
                listFileContent.TopIndex = LineNumberToView
            End If
            sTmp = ""
            Dim i As Integer
            txtAscii.Text = ""
            If Not aLines Is Nothing AndAlso LineNumberToView <= aLines.GetUpperBound(0) Then
                For i = 0 To Len(aLines(LineNumberToView)) - 1
                    ' The character codes are joined with dashes, so "AH" shows as "-65-72".
                    sTmp = sTmp & "-" & Asc(aLines(LineNumberToView).Substring(i, 1)).ToString
                Next i
            End If
            txtAscii.Text = sTmp
        End If
    End Sub

    Private Sub listFileContent_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listFileContent.SelectedIndexChanged
        Dim sTmp As String
        Dim sReturnString As String
        sTmp = listFileContent.Text
        ' InStr gives the 1-based colon position, which as a 0-based start skips the colon: "3:AB"
        ' becomes "AB" and then "-65-66".
        sTmp = sTmp.Substring(InStr(sTmp, ":"))
        txtAscii.Text = ""
        Dim i As Integer
        For i = 0 To Len(sTmp) - 1
            sReturnString = sReturnString & "-" & Asc(sTmp.Substring(i, 1)).ToString()
        Next i
        txtAscii.Text = sReturnString
    End Sub
End Class
