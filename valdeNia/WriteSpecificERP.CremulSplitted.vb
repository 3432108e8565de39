' Splits EDIFACT CREMUL input files into one output file per client, choosing the client from the
' account number in each LIN group's FII+BF segment. Write_CremulSplitted first builds two lookup
' arrays from all file setups in the profile: one of clients with their output filenames and
' running counters, and one that maps accounts to client numbers. It then reads each input file as
' a single string, writes the UNA, UNB and UNH header into a client file the first time that
' client receives data, and appends each LIN group, renumbered, to the matching client file. When
' output switches to another client, the LIN and segment counters are parked in the client array.
' After all input files are read, a final pass appends CNT, UNT and UNZ to every client file that
' received segments. CountSegments supplies the segment totals for UNT, and ReplaceClientNumbers
' builds each client's filename from the setup pattern.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DataAccess
Imports valdeNia.BabelFiles

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True unless the user declines to re-import a duplicate message. Any exception is
    ''' rethrown as a PaymentException carrying the last progress text and output filename.
    ''' </summary>
    Public Function Write_CremulSplitted(ByVal oBabelFiles As BabelFiles, ByVal sFilenameOutInSetup As String, ByVal iFormat_ID As Integer, Optional ByVal bFILE_OverWrite As Boolean = False, Optional ByVal bFILE_WarningIfExists As Boolean = False) As Boolean

        ' Rows 0 to 4 are the client number, output filename, segments written, LIN lines written
        ' and UNZ control reference. The second dimension holds one column per distinct client.
        Dim aClientInfo(,) As String
        ' Row 0 is the client number and row 1 is the account. The second dimension holds one
        ' column per distinct account.
        Dim aAccountInfo(,) As String
        Dim oProfile As Profile
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim oBabelFile As BabelFile
        Dim oBatches As Batches
        Dim bFound As Boolean
        Dim sInputFilename As String
        Dim oFs As Scripting.FileSystemObject
        oFs = New Scripting.FileSystemObjectClass
        Dim oOutFile As Scripting.TextStream
        Dim oInFile As Scripting.TextStream
        Dim sInput As String
        Dim sLine1 As String
        Dim sLine3 As String
        Dim sLine2 As String
        Dim sLine As String
        Dim iPos As Integer
        Dim iPos2 As Integer
        Dim lCurrentPosition As Long
        Dim lFoundPosition As Long
        Dim sTestErrorString As String
        Dim iNumbers As Integer
        Dim sConto As String = ""
        ' "--" cannot match a real account, so the first LIN group of every input file always runs
        ' the client-switch logic. It is reset at the end of each file.
        Dim sLastConto As String = "--"
        Dim iOutNumberOfControlLines As Long = 0
        Dim lControlSegmentsSum As Long = 0
        ' Column of aClientInfo for the client whose file is open now. Its counters are kept in
        ' the two local counters until the next switch or the final pass.
        Dim lClientObjectFound As Long
        Dim sClientID As String = ""
        Dim sOutFilename As String
        Dim sUNHReference As String
        Dim sControl As String
        Dim sLogFilename As String
        Dim oLogFile As Scripting.TextStream
        Dim bLOGExists As Boolean = False
        Dim sDeleteDir As String
        Dim sMessageNo As String = ""
        Dim bCheckDouble As Boolean
        ' Stays 1 unless the user declines a duplicate import, when it becomes -1. It controls
        ' both the trailer pass and the return value.
        Dim iErrorNumber As Integer = 1
        Dim sBackupPath As String = ""
        Dim bSaveBackup As Boolean = False
        Dim sBackupFile As String = ""

        Try

            ' check for date in filename:
            Dim bCheckIfDate As Boolean
            bCheckIfDate = False
            ' The date/time stamp is applied to the pattern before client numbers are substituted,
            ' so every client filename comes from the stamped pattern.
            sFilenameOutInSetup = ReplaceDateTimeStamp(sFilenameOutInSetup, bCheckIfDate)

            oProfile = oBabelFiles.VB_Profile

            ' Backup settings come from the setup whose ID matches the first BabelFile. The
            ' setup's own backup path is used, falling back to the profile path when it is empty.
            For Each oFilesetup In oProfile.FileSetups
                If oFilesetup.FileSetup_ID = oBabelFiles.Item(1).VB_FileSetupID Then
                    If oFilesetup.BackupOut Then
                        bSaveBackup = True
                        sBackupPath = oFilesetup.BackupPath
                        If EmptyString(sBackupPath) Then
                            sBackupPath = oProfile.BackupPath
                        End If
                    End If
                End If
            Next

            sTestErrorString = "Fyller opp arrayer."

            ' Logging and both lookup arrays cover every file setup in the profile, not only the
            ' one matching the input.
            For Each oFilesetup In oProfile.FileSetups
                If oFilesetup.LogFilename <> "" Then
                    If InStr(oFilesetup.LogFilename, "\") > 0 And oFilesetup.Log Then
                        ' A later setup with its own log path closes the earlier log, so the log
                        ' of the last such setup stays open.
                        If bLOGExists Then
                            oLogFile.Close()
                            oLogFile = Nothing
                        End If
                        sLogFilename = oFilesetup.LogFilename
                        If InStr(sLogFilename, ".") > 0 Then
                            ' The suffix goes before the first dot, so "C:\logs\run.txt" becomes
                            ' "C:\logs\run_CremulSplit.txt".
                            sLogFilename = Left(sLogFilename, InStr(sLogFilename, ".") - 1) & "_CremulSplit" & Mid(sLogFilename, InStr(sLogFilename, "."))
                        Else
                            sLogFilename = sLogFilename & "_CremulSplit"
                        End If
                        If oFs.FileExists(sLogFilename) Then
                            ' The old log is deleted, so the log holds only this run.
                            oFs.DeleteFile(sLogFilename, False)
                        End If
                        oLogFile = oFs.OpenTextFile(sLogFilename, Scripting.IOMode.ForAppending, True)
                        bLOGExists = True
                        oLogFile.WriteLine(Now())
                    End If
                End If

                For Each oClient In oFilesetup.Clients
                    ' For each ClientNo we register:
                    ' 0. the ClientNo
                    ' 1. the output filename, where the "§" is replaced by ClientNo
                    ' 2. the number of segments written so far
                    ' 3. the number of LIN-lines written so far
                    ' 4. the control reference

                    If Array_IsEmpty(aClientInfo) Then
                        ReDim aClientInfo(4, 0)
                        aClientInfo(0, 0) = oClient.ClientNo
                        aClientInfo(1, 0) = ReplaceClientNumbers(sFilenameOutInSetup, oClient.ClientNo)
                        aClientInfo(2, 0) = 0
                        aClientInfo(3, 0) = 0
                        aClientInfo(4, 0) = ""
                    Else
                        ' Clients are deduplicated by ClientNo. A client listed under several
                        ' setups gets one column, named from its first occurrence.
                        bFound = False
                        For iNumbers = 0 To UBound(aClientInfo, 2)
                            If aClientInfo(0, iNumbers) = oClient.ClientNo Then
                                bFound = True
                                Exit For
                            End If
                        Next iNumbers
                        If Not bFound Then
                            ' no hit, new Client
                            ReDim Preserve aClientInfo(4, UBound(aClientInfo, 2) + 1)
                            aClientInfo(0, UBound(aClientInfo, 2)) = oClient.ClientNo
                            aClientInfo(1, UBound(aClientInfo, 2)) = ReplaceClientNumbers(sFilenameOutInSetup, oClient.ClientNo)
                            aClientInfo(2, UBound(aClientInfo, 2)) = 0
                            aClientInfo(3, UBound(aClientInfo, 2)) = 0
                            aClientInfo(4, UBound(aClientInfo, 2)) = 0
                        End If
                    End If

                    For Each oAccount In oClient.Accounts

                        If Array_IsEmpty(aAccountInfo) Then
                            ReDim aAccountInfo(1, 0)
                            aAccountInfo(0, 0) = oClient.ClientNo
                            aAccountInfo(1, 0) = oAccount.Account
                        Else
                            bFound = False
                            For iNumbers = 0 To UBound(aAccountInfo, 2)
                                ' Accounts are deduplicated by account number alone. If two
                                ' clients list the same account, the first client registered owns
                                ' it.
                                If aAccountInfo(1, iNumbers) = oAccount.Account Then
                                    bFound = True
                                    Exit For
                                End If
                            Next iNumbers
                            If Not bFound Then
                                ' no hit, new account
                                ReDim Preserve aAccountInfo(1, UBound(aAccountInfo, 2) + 1)
                                aAccountInfo(1, UBound(aAccountInfo, 2)) = oAccount.Account
                                aAccountInfo(0, UBound(aAccountInfo, 2)) = oClient.ClientNo
                            End If
                        End If

                    Next oAccount
                Next oClient
            Next oFilesetup

            sTestErrorString = "Starter gjennomgang av importfiler."
            If bLOGExists Then
                oLogFile.WriteLine(sTestErrorString)
            End If

            For Each oBabelFile In oBabelFiles
                ' Each BabelFile gets an empty Batches collection. The payments are copied as text
                ' rather than parsed into objects.
                oBatches = New Batches
                oBabelFile.Batches = oBatches
                sInputFilename = oBabelFile.FilenameIn

                If oFs.FileExists(sInputFilename) Then
                    ' open and read file
                    oInFile = oFs.OpenTextFile(sInputFilename, Scripting.IOMode.ForReading, False)
                    If Not oInFile.AtEndOfStream Then
                        sInput = oInFile.ReadAll
                        oInFile.Close()
                        oInFile = Nothing
                        ' Removing line breaks leaves the segments separated only by apostrophes,
                        ' so all later positions are positions in one continuous string.
                        sInput = Replace(Replace(sInput, vbCr, ""), vbLf, "")

                        sTestErrorString = "Leter etter UNA+"
                        If bLOGExists Then
                            oLogFile.WriteLine(sTestErrorString)
                        End If
                        ' Everything before UNB+ is taken as the UNA segment. If nothing precedes
                        ' it, the standard EDIFACT default service string advice is used.
                        sLine1 = Left(sInput, InStr(sInput, "UNB+") - 1)
                        If EmptyString(sLine1) Then
                            sLine1 = "UNA:+,? '"
                        End If

                        sTestErrorString = "Leter etter UNB+"
                        If bLOGExists Then
                            oLogFile.WriteLine(sTestErrorString)
                        End If
                        ' iPos2 points at the apostrophe ending UNB, so Mid leaves that apostrophe
                        ' out and the apostrophe is added back. For "UNB+...+REF'UNH+", sLine3
                        ' becomes "UNB+...+REF'".
                        iPos = InStr(sInput, "UNB+")
                        iPos2 = InStr(sInput, "UNH+") - 1
                        sLine3 = Mid(sInput, iPos, iPos2 - iPos) & "'"
                        iPos = 0
                        ' The selected UNB element is cut at the first + or apostrophe. The result
                        ' is stored per client and written in that client's UNZ.
                        sControl = xDelim(sLine3, "+", 6, "", "", "")
                        If InStr(sControl, "+") > 0 Then
                            sControl = Left(sControl, InStr(sControl, "+") - 1)
                        ElseIf InStr(sControl, "'") > 0 Then
                            sControl = Left(sControl, InStr(sControl, "'") - 1)
                        End If

                        sTestErrorString = "Leter etter UNH+"
                        If bLOGExists Then
                            oLogFile.WriteLine(sTestErrorString)
                        End If
                        iPos = InStr(sInput, "UNH+")
                        iPos2 = InStr(sInput, "'LIN+")
                        ' sLine2 runs from UNH to just before the apostrophe that precedes the
                        ' first LIN, so it holds UNH, BGM, DTM and similar segments. iPos2 now
                        ' sits on that apostrophe and is where the LIN search starts.
                        sLine2 = Mid(sInput, iPos, iPos2 - iPos) & "'"

                        ' get message reference from first UNH+
                        If EmptyString(sUNHReference) Then
                            ' The reference is taken only from the first input file, so every
                            ' client's UNT uses it. For "UNH+12345+CREMUL...", the + at position
                            ' 10 gives a length of 5 and the result "12345".
                            sUNHReference = Mid(sLine2, 5, InStr(6, sLine2, "+") - 5)
                        End If

                        ' When the header has no NAD+MR segment, one is appended from the
                        ' profile's CompanyNo, with a fixed fallback when that is empty.
                        If InStr(sLine2, "NAD+MR") = 0 Then
                            ' Hent fra oppsett
                            Dim sCompanyNo As String
                            sCompanyNo = oBabelFile.VB_Profile.CompanyNo
                            If EmptyString(sCompanyNo) Then
                                sCompanyNo = "00958935420"
                            End If

                            sLine2 = sLine2 & "NAD+MR+" & sCompanyNo & "'"

                        End If
                        If InStr(sLine2, "BGM+435+") > 0 Then
                            ' The message number is the text after "BGM+435+" or "BGM+455+", cut
                            ' at the following "'DTM". It is the key for the duplicate check.
                            sMessageNo = Mid(sLine2, InStr(sLine2, "BGM+435+") + 8)
                        ElseIf InStr(sLine2, "BGM+455+") > 0 Then
                            sMessageNo = Mid(sLine2, InStr(sLine2, "BGM+455+") + 8)
                        Else
                        End If
                        If Len(sMessageNo) > 3 Then
                            sMessageNo = Left(sMessageNo, InStr(sMessageNo, "'DTM") - 1)
                        End If

                        ' Check for already imported file, by messagenumber
                        bCheckDouble = CheckForDoubleImport(oBabelFile.VB_Profile.Company_ID, oBabelFile.VB_FileSetupID, sMessageNo, oBabelFile.BankByCode, oBabelFile.ImportFormat, sInputFilename, False, False, DateToString(Now))
                        If Not bCheckDouble Then
                            If MsgBox("En fil med identisk meldingsnummer " & sMessageNo & " ble importert " & Format(Now, "Short Date") & ". Importfilnavn: " & sInputFilename & vbCrLf & vbCrLf & "Vil du allikevel importere filen?", vbYesNo + vbQuestion + vbDefaultButton2, "FILEN ER TIDLIGERE IMPORTERT!") = vbYes Then
                            Else
                                ' terminate immediately
                                iErrorNumber = -1
                            End If
                            If bLOGExists Then
                                ' The duplicate is logged whether the user accepts or declines.
                                oLogFile.WriteLine("*****##### PelnoVik Error: #####*****" & "FILEN ER TIDLIGERE IMPORTERT!")
                                oLogFile.WriteLine("En fil med identisk meldingsnummer " & sMessageNo & " ble importert " & Format(Now, "Short Date") & ". Importfilnavn: " & sInputFilename)
                            End If
                            If iErrorNumber = -1 Then
                                Exit For
                            End If
                        End If

                        If iErrorNumber < 1 Then
                            If bLOGExists Then
                                oLogFile.WriteLine("PelnoVik avbrutt av bruker")
                                Exit For
                            End If
                        Else
                            ' Every pass of the loop below cuts one LIN group from the input and
                            ' appends it to the file of the client that owns its account.
                            If bLOGExists Then
                                oLogFile.WriteLine("Leter etter LIN-er")
                            End If

                            Do
                                sTestErrorString = "Leter etter LIN+"
                                ' InStr returns 0 when no further "'LIN+" exists, which makes iPos
                                ' 1 and ends the loop. Otherwise, the +1 skips the apostrophe so
                                ' iPos is on the L.
                                iPos = InStr(iPos2, sInput, "'LIN+") + 1
                                If iPos < 2 Then
                                    Exit Do
                                End If

                                ' The LIN-group ends before the next LIN or before CNT+LI
                                lCurrentPosition = InStr(iPos + 1, sInput, "CNT+LI") - 1
                                lFoundPosition = InStr(iPos + 1, sInput, "'LIN+")
                                If lFoundPosition > 0& And lFoundPosition < lCurrentPosition Then
                                    sLine = Mid(sInput, iPos, lFoundPosition - iPos) & "'"
                                    iPos2 = lFoundPosition
                                Else
                                    sLine = Mid(sInput, iPos, lCurrentPosition - iPos) & "'"
                                    iPos2 = lCurrentPosition
                                End If

                                ' Get account number from FII+BF+
                                sConto = Mid(sLine, InStr(sLine, "'FII+BF+") + 8, 43)
                                sConto = Left(sConto, InStr(sConto, "'") - 1)

                                sTestErrorString = "Funnet LIN, kontonummer " & sConto
                                ' A client lookup happens only when the account differs from the
                                ' previous group's, so consecutive groups for one account keep
                                ' writing to the open file.
                                If sConto <> sLastConto Then
                                    ' new account - may need a new file
                                    If Not EmptyString(sClientID) And lControlSegmentsSum > 0 Then
                                        oOutFile.Close()
                                        oOutFile = Nothing
                                        aClientInfo(3, lClientObjectFound) = iOutNumberOfControlLines
                                        aClientInfo(2, lClientObjectFound) = lControlSegmentsSum
                                        iOutNumberOfControlLines = 0
                                        lControlSegmentsSum = 0
                                    End If

                                    bFound = False
                                    For iNumbers = 0 To UBound(aAccountInfo, 2)
                                        If aAccountInfo(1, iNumbers) = sConto Then
                                            sClientID = aAccountInfo(0, iNumbers)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next iNumbers
                                    If Not bFound Then
                                        sTestErrorString = "Finner ikke kontonummer " & sConto & " i oppsettet." & vbCrLf & "Kontoen må legges inn i oppsettet for Klienter."
                                        If bLOGExists Then
                                            oLogFile.WriteLine(sTestErrorString)
                                        End If
                                        ' The raised error is caught below and rethrown with
                                        ' sTestErrorString, so the message names the missing
                                        ' account.
                                        Err.Raise(10001)
                                    Else
                                        ' loop through array, find (first) object with correct sClientID
                                        For iNumbers = 0 To UBound(aClientInfo, 2)
                                            If aClientInfo(0, iNumbers) = sClientID Then
                                                lClientObjectFound = iNumbers
                                                bFound = True
                                                Exit For
                                            End If
                                        Next iNumbers
                                        If Not bFound Then
                                            sTestErrorString = "Finner ikke klient for konto " & sConto & " i oppsettet." & vbCrLf & "Kontroller oppsettet for Klienter."
                                            If bLOGExists Then
                                                oLogFile.WriteLine(sTestErrorString)
                                            End If
                                            Err.Raise(10002)
                                        End If

                                        ' Retrieve the relevant information from the array
                                        iOutNumberOfControlLines = aClientInfo(3, lClientObjectFound)
                                        lControlSegmentsSum = aClientInfo(2, lClientObjectFound)
                                        sOutFilename = aClientInfo(1, lClientObjectFound)

                                        ' On a client's first use, its folder is created if
                                        ' needed. An existing file is deleted only with
                                        ' bFILE_OverWrite; otherwise new output is appended to it.
                                        If lControlSegmentsSum = 0 Then
                                            sDeleteDir = Left(sOutFilename, InStrRev(sOutFilename, "\") - 1)
                                            If Not oFs.FolderExists(sDeleteDir) Then
                                                oFs.CreateFolder(sDeleteDir)
                                            End If
                                            If oFs.FileExists(sOutFilename) Then
                                                If bFILE_OverWrite Then
                                                    oFs.DeleteFile(sOutFilename, False)
                                                End If
                                            End If
                                        End If

                                        sTestErrorString = "Åpner for skriving til filen " & sOutFilename
                                        If bLOGExists Then
                                            oLogFile.WriteLine(sTestErrorString)
                                        End If

                                        ' The file is reopened for appending each time the client
                                        ' becomes current, and is created if missing.
                                        oOutFile = oFs.OpenTextFile(sOutFilename, Scripting.IOMode.ForAppending, True)

                                        ' Add UNA, UNB and UNH at the beginning of a new file
                                        If lControlSegmentsSum = 0 Then
                                            sTestErrorString = "Skriver UNA, UNB, UNH til filen " & sOutFilename
                                            If bLOGExists Then
                                                oLogFile.WriteLine(sTestErrorString)
                                            End If
                                            oOutFile.WriteLine(sLine1)
                                            oOutFile.WriteLine(sLine3)
                                            oOutFile.WriteLine(sLine2)
                                            lControlSegmentsSum = lControlSegmentsSum + CountSegments(sLine2)
                                            iOutNumberOfControlLines = 0
                                            ' The control reference comes from the input file that
                                            ' first wrote to this client.
                                            aClientInfo(4, lClientObjectFound) = sControl
                                        End If
                                    End If

                                    sLastConto = sConto
                                End If

                                sTestErrorString = "Skriver LIN til filen " & sOutFilename
                                iOutNumberOfControlLines = iOutNumberOfControlLines + 1
                                ' Renumber the LIN-line in the output-file
                                sLine = "LIN+" & Trim(Str(iOutNumberOfControlLines)) & Mid(sLine, InStr(sLine, "'"))
                                oOutFile.WriteLine(sLine)
                                lControlSegmentsSum = lControlSegmentsSum + CountSegments(sLine)
                            Loop
                        End If

                        ' After the reset, the next file's first LIN closes the client file left
                        ' open here and saves its counters.
                        sLastConto = "--"
                        sTestErrorString = "CheckForDoubleImport"
                        ' After the split, the check runs again with both flags set and today's
                        ' date. Its result is not used here.
                        CheckForDoubleImport(oBabelFile.VB_Profile.Company_ID, oBabelFile.VB_FileSetupID, sMessageNo, oBabelFile.BankByCode, oBabelFile.ImportFormat, sInputFilename, True, True, DateToString(Today))

                    Else
                        ' An empty input file is just closed and produces no output.
                        oInFile.Close()
                        oInFile = Nothing
                    End If
                End If
            Next oBabelFile

            ' The last client's file is still open, and its counters have not been saved to the
            ' array yet.
            If Not oOutFile Is Nothing Then
                oOutFile.Close()
                oOutFile = Nothing
            End If

            ' Close the files, adding CNT, UNT and UNZ
            If iErrorNumber > 0 Then

                ' Counters are saved only on an account switch, so the last current client's
                ' totals are stored here before the trailers are written.
                aClientInfo(3, lClientObjectFound) = iOutNumberOfControlLines
                aClientInfo(2, lClientObjectFound) = lControlSegmentsSum
                iOutNumberOfControlLines = 0
                lControlSegmentsSum = 0

                sTestErrorString = "Skriver UNH, UNZ"
                If bLOGExists Then
                    oLogFile.WriteLine(sTestErrorString)
                End If
                ' lClientObjectFound is reused as the loop index over all clients.
                For lClientObjectFound = 0 To UBound(aClientInfo, 2)
                    ' ignore clients without written segments
                    If aClientInfo(2, lClientObjectFound) > 0 Then

                        sOutFilename = aClientInfo(1, lClientObjectFound)
                        If Not oFs.FileExists(sOutFilename) Then
                            ' A client with counted segments but no file on disk raises error 1,
                            ' which the Catch below wraps.
                            Err.Raise(1)
                        Else
                            oOutFile = oFs.OpenTextFile(sOutFilename, Scripting.IOMode.ForAppending, True)
                            iOutNumberOfControlLines = aClientInfo(3, lClientObjectFound)
                            ' The +2 counts CNT and UNT themselves. Continuing the earlier
                            ' example, 14 segments give "UNT+16+ref'".
                            lControlSegmentsSum = aClientInfo(2, lClientObjectFound) + 2

                            sTestErrorString = "Avslutter filen " & sOutFilename
                            oOutFile.WriteLine("CNT+LIN:" & LTrim(Str(iOutNumberOfControlLines)) & "'")
                            oOutFile.WriteLine("UNT+" & LTrim(Str(lControlSegmentsSum)) & "+" & sUNHReference & "'")
                            ' Each client file holds one message, so UNZ reports a count of 1 with
                            ' the client's control reference.
                            oOutFile.WriteLine("UNZ+1+" & aClientInfo(4, lClientObjectFound) & "'")
                            oOutFile.Close()

                            ' saveBackup-functionality
                            If bSaveBackup Then
                                ' check that directory exists:
                                If oFs.FolderExists(sBackupPath) Then
                                    ' check that file exists
                                    If oFs.FileExists(sOutFilename) Then
                                        ' The backup name follows the pattern
                                        ' YYYYMMDD_HHmmss_<client number>_<output file name>. The
                                        ' copy overwrites any file with the same name.
                                        sBackupFile = sBackupPath & "\" & Microsoft.VisualBasic.Compatibility.VB6.Support.Format(Today, "YYYYMMDD") & "_" & Format(Now, "HHmmss") & "_" & aClientInfo(0, lClientObjectFound) & "_" & oFs.GetFileName(sOutFilename)
                                        oFs.CopyFile(sOutFilename, sBackupFile, True)
                                    End If
                                End If
                            End If
                        End If

                    End If
                Next lClientObjectFound
            End If

            oOutFile = Nothing

            If bLOGExists Then
                ' The log is closed only on success; the Catch closes it on failure.
                oLogFile.WriteLine("Ferdig, filer lukket.")
                oLogFile.WriteLine(Now)
                oLogFile.Close()
                oLogFile = Nothing
            End If
        Catch ex As Exception
            ' Open files are closed as far as possible, ignoring errors, before the exception is
            ' wrapped with the last progress text and output filename.
            Try
                If Not oOutFile Is Nothing Then
                    oOutFile.Close()
                End If
            Catch
            End Try
            oOutFile = Nothing
            Try
                If Not oLogFile Is Nothing Then
                    oLogFile.Close()
                End If
            Catch
            End Try
            oLogFile = Nothing
            Throw New Payment.PaymentException("Function: Write_CremulSplitted" & vbCrLf & ex.Message & vbCrLf & sTestErrorString, ex, Nothing, "", sOutFilename)
        Finally
        End Try

        ' The return value depends only on iErrorNumber, because errors leave through the rethrow
        ' above.
        If iErrorNumber > 0 Then
            Write_CremulSplitted = True
        Else
            Write_CremulSplitted = False
        End If

    End Function

    ''' <summary>
    ''' Counts unescaped apostrophes. Searching starts at position 2, so an apostrophe in position 1
    ''' is not counted.
    ''' </summary>
    Private Function CountSegments(ByVal sElement As String) As Long

        Dim lCounter As Long
        Dim lInPos As Integer
        Dim lTmpPos As Long
        Dim i As Long

        ' Counts the segments (terminated by an apostrophe) in the string.
        ' An apostrophe released by an odd number of question marks is not counted.

        lCounter = 0
        lInPos = 1
        Do While lInPos > 0
            lInPos = InStr(lInPos + 1, sElement, "'")
            If lInPos > 0 Then
                ' An apostrophe with a question mark before it may be released. The run of
                ' question marks before it decides which.
                If Mid(sElement, lInPos - 1, 2) = "?'" Then
                    ' count the question marks in front of the apostrophe
                    lTmpPos = 2
                    i = 1
                    Do While Mid(sElement, lInPos - lTmpPos, 1) = "?"
                        i = i + 1
                        lTmpPos = lTmpPos + 1
                    Loop
                    ' An even run means the question marks escape each other, so the apostrophe
                    ' still ends a segment. "A??'" counts 1 and "A?'" counts 0.
                    If Int(i / 2) * 2 = i Then
                        lCounter = lCounter + 1
                    Else
                        lCounter = lCounter
                    End If
                Else
                    ' No ?' found, count the apostrophe
                    lCounter = lCounter + 1
                End If
            End If
        Loop
        CountSegments = lCounter

    End Function

    ''' <summary>
    ''' The first run of "§" sets the length, and every run of that length is replaced. For example,
    ''' "C:\out\cremul_§§§.txt" with client 17 becomes "C:\out\cremul_17.txt", without padding.
    ''' </summary>
    Private Function ReplaceClientNumbers(ByVal sFilenameMal As String, ByVal sClientNo As String) As String
        ' Replace the sequence of "§" in the filename with the ClientNo
        Dim iStarCount As Integer = 0
        Dim iStarStartPos As Integer

        iStarStartPos = InStr(sFilenameMal, "§")
        While Mid(sFilenameMal, iStarStartPos + iStarCount, 1) = "§"
            iStarCount = iStarCount + 1
        End While
        ReplaceClientNumbers = Replace(sFilenameMal, StrDup(iStarCount, "§"), sClientNo)

    End Function

End Module
