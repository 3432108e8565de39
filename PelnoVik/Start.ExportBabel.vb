' Exports imported payment data to one or more output files, one per column of a two-dimensional
' settings array whose rows hold the format id, export format, file name, overwrite and warning
' flags, client number and other settings. ExportBabel makes two passes over the columns. The
' first checks whether each target file exists and, from the settings or a user dialog, either
' marks the file for deletion or stops the whole run. The second fills one shared BabelExport
' object from each column and calls Export. The module fields and the ByRef bExportStarted report
' how far the run got.
Option Strict Off
Option Explicit On
Imports valdeNia.BabelFiles
Imports valdeNia
Imports vbLog

Partial Module Start

    ''' <summary>
    ''' Set to -1 when the run is stopped before any export, when a column's export fails, or when
    ''' the exported-flag update fails.
    ''' </summary>
    Dim iPelnoVikCancel As Short
    ''' <summary>
    ''' After each successful column this holds that column's index plus one, so skipped columns
    ''' before it are counted too.
    ''' </summary>
    Dim iNoOfFilesExported As Short

    ''' <summary>
    ''' Returns True only when at least one column was exported and no column failed. It returns
    ''' False (its default) when nothing was exported, when the run was terminated, or when an
    ''' export or the flag update failed. Row 0 of each column is used as an index into
    ''' VB_Profile.FileSetups.
    ''' </summary>
    Public Function ExportBabel(ByRef aExportInformation(,) As String, ByRef oBabelFiles As BabelFiles, ByRef bPostAgainstObservationAccount As Boolean, ByRef sSpecial As String, Optional ByRef bLog As Boolean = False, Optional ByRef oBabelLog As vbLog.vbLogging = Nothing, Optional ByRef bJustKIDTransactions As Boolean = False, Optional ByRef bCheckIfPaymentIsLocked As Boolean = False, Optional ByRef bExportStarted As Boolean = False, Optional ByVal bSilent As Boolean = False) As Boolean
        ' A single export object is reused for every column, so any property set for one column
        ' stays in place for the next unless it is set again.
        Dim oBabelExport As New valdeNia.BabelExport
        oBabelExport.BabelFiles = oBabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim iClientPos As Short
        Dim lCounter As Integer
        Dim iDotPos As Short
        Dim bContinue As Boolean
        Dim bOverWriteAllExports As Boolean
        Dim i_LastExportedFile As Short
        Dim bFileIdSet As Boolean = False
        Dim iFileIdCounter As Short = 0
        ' The next string variable, rsArray, is used to keep track of which clients (in cases of clientnos
        '  on batchlevel. On the way out it is filled with the clientnumbers from filesetup.clientnumbers
        '   So far only one customer does not have clientnos on filelevel
        Dim rsArray() As String
        Dim iNoExported As Integer
        ' Holds one slot per column. A non-empty slot is the file name to delete just before that
        ' column is exported.
        Dim sDeleteFile(UBound(aExportInformation, 2)) As String
        Dim sCheckedFile As String

        ' If the total import comes from one file, then the
        '  complete array must have one dimension only !

        ' check if outputfile exists, if any
        '-----------------------------------
        For i_LastExportedFile = 0 To UBound(aExportInformation, 2)
            ' Columns of format 999 end the export. Format 149 columns skip the existence check
            ' but can still be exported in the second loop.
            If Trim$(aExportInformation(1, i_LastExportedFile)) <> "999" And aExportInformation(1, i_LastExportedFile) <> 149 Then
                If Trim$(aExportInformation(3, i_LastExportedFile)) <> "" Then
                    iClientPos = 0
                    ' The existence check uses the split file's name, with "1" added before the
                    ' last dot, e.g. "pay.txt" is checked as "pay1.txt". A name without a dot is
                    ' split into that same name, so it is checked as it is.
                    If oBabelFiles.VB_Profile.FileSetups(Val(aExportInformation(0, i_LastExportedFile))).SplitAfter450 And InStr(aExportInformation(3, i_LastExportedFile), ".") > 0 Then
                        ' InStrRev finds the last dot, so "a.b.txt" is checked as "a.b1.txt".
                        iDotPos = InStrRev(aExportInformation(3, i_LastExportedFile), ".")
                        sCheckedFile = Left(aExportInformation(3, i_LastExportedFile), (iDotPos - 1)) & "1" & Mid(aExportInformation(3, i_LastExportedFile), iDotPos)
                    Else
                        sCheckedFile = aExportInformation(3, i_LastExportedFile)
                    End If
                    oBabelExport.FILE_Name = sCheckedFile
                    oBabelExport.FILE_OverWrite = aExportInformation(6, i_LastExportedFile)
                    oBabelExport.FILE_WarningIfExists = aExportInformation(7, i_LastExportedFile)

                    oBabelExport.VB_Version = GetVersion(False)

                    ' Only columns before this one can have filled a slot yet, so this finds a
                    ' file that an earlier column has already marked for deletion.
                    If Array.IndexOf(sDeleteFile, sCheckedFile) > -1 Then
                        ' An earlier column overwrites this file already, so it is not asked for again.
                        sDeleteFile(i_LastExportedFile) = sCheckedFile
                        bOverWriteAllExports = False
                    ElseIf oBabelExport.FILE_Exists Then
                        If oBabelExport.FILE_OverWrite Then
                            If oBabelExport.FILE_WarningIfExists Then
                                frmFileExists.lblText.Text = oBabelExport.FILE_MessageIfExists & vbCrLf & _
                                            "   " & Replace(LRS(55008), "&", "") & " - " & LRS(60063) & vbCrLf & _
                                            "   " & Replace(LRS(55007), "&", "") & " - " & LRS(60064) & vbCrLf & _
                                            "   " & Replace(LRS(55006), "&", "") & " - " & LRS(60065)
                                frmFileExists.Text = LRS(60016) ' Code to delete file
                                frmFileExists.cmdAppend.Text = LRS(55008)
                                frmFileExists.cmdOverwrite.Text = LRS(55007)
                                frmFileExists.cmdTerminate.Text = LRS(55006)

                                ' The Append button is enabled only for formats 1, 4, 6, 7 and 28.
                                ' Every other format can only be overwritten or terminated.
                                Select Case Val(Trim$(aExportInformation(1, i_LastExportedFile)))
                                    Case 1, 4, 6, 7, 28
                                        frmFileExists.cmdAppend.Enabled = True
                                        ' APPEND not allowed for Visma Integrator files or CREMUL
                                    Case Else
                                        frmFileExists.cmdAppend.Enabled = False
                                End Select
                                ' The default cursor is restored while the modal dialog is open,
                                ' and the wait cursor is set again once the user has answered.
                                System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                                frmFileExists.ShowDialog()
                                Cursor.Current = Cursors.WaitCursor

                                ' The choice is read back from the label text. Any other text
                                ' leaves bOverWriteAllExports False, because a True value would
                                ' already have ended the loop, so the run goes on without deleting
                                ' the file.
                                Select Case frmFileExists.lblResult.Text
                                    Case "APPEND"
                                        bOverWriteAllExports = False
                                    Case "OVERWRITE"
                                        ' The file is deleted just before this column is exported, so the
                                        ' export starts a new file.
                                        sDeleteFile(i_LastExportedFile) = sCheckedFile
                                        bOverWriteAllExports = False
                                    Case "TERMINATE"
                                        ' Ends the check loop below, and no column is exported at
                                        ' all.
                                        bOverWriteAllExports = True
                                End Select
                                frmFileExists.Close()
                            Else
                                ' Overwrite is allowed and no warning is wanted, so the file is
                                ' marked for deletion without asking.
                                sDeleteFile(i_LastExportedFile) = sCheckedFile
                                bOverWriteAllExports = False
                            End If
                        Else
                            ' Warn if file exist's and exit
                            If oBabelExport.FILE_WarningIfExists Then
                                MsgBox(oBabelExport.FILE_MessageIfExists, MsgBoxStyle.Critical, LRS(60016) & "!")
                                ' The file exists and overwrite is not allowed, so the whole run
                                ' stops.
                                bOverWriteAllExports = True
                                If bLog Then
                                    oBabelLog.Heading = "PelnoVik warning: "
                                    oBabelLog.AddLogEvent(oBabelExport.FILE_MessageIfExists & " " & LRS(60016), 4)
                                End If
                            Else
                                ' Without a warning the existing file is neither deleted nor
                                ' reported, and the export goes ahead.
                                bOverWriteAllExports = False
                            End If
                        End If
                    Else
                        ' new file - ok
                        bOverWriteAllExports = False
                    End If
                Else
                    bOverWriteAllExports = False
                End If
            End If
            ' Stops at the first column whose check asked to terminate. Later columns are not
            ' checked.
            If bOverWriteAllExports Then
                Exit For
            End If
        Next i_LastExportedFile

        iNoExported = 0
        If Not bOverWriteAllExports Then
            ' Lets the caller know that the existence checks passed, even if a later export fails.
            bExportStarted = True  'All checks done, and export is about to start
            ' File output
            '------------
            For i_LastExportedFile = 0 To UBound(aExportInformation, 2)
                ' Row 19 holding "False" skips the column here only. Its file was still checked in
                ' the first loop.
                If aExportInformation(19, i_LastExportedFile) <> "False" Then
                    If Trim$(aExportInformation(1, i_LastExportedFile)) <> "999" Then  ' 999 = Terminates
                        ' Format 123 is exported even without a file name.
                        If Trim$(aExportInformation(3, i_LastExportedFile)) <> "" Or Val(aExportInformation(1, i_LastExportedFile)) = 123 Then

                            ' Each client number is exported only once. The first column for a
                            ' client number is exported with row 4 (the account) cleared, and any
                            ' later column with the same number is skipped. bOverWriteAllExports
                            ' is reused here as the skip flag.
                            If sSpecial = "ZENRITIX_MOSJOEN" Then
                                ' Filenames must change depending on groups of clients
                                ' Store existing filenames in array:
                                ' check if we already have exported this filename;
                                bOverWriteAllExports = False
                                If iNoExported = 0 Then
                                    ReDim Preserve rsArray(0)
                                    rsArray(0) = aExportInformation(9, i_LastExportedFile)
                                    aExportInformation(4, i_LastExportedFile) = ""
                                    iNoExported = iNoExported + 1
                                Else
                                    ' A linear search over the client numbers seen so far, for
                                    ' example ["10", "20"]. A third column with "10" sets the flag
                                    ' and is skipped.
                                    For lCounter = 0 To iNoExported - 1
                                        If rsArray(lCounter) = aExportInformation(9, i_LastExportedFile) Then
                                            bOverWriteAllExports = True
                                            Exit For
                                        End If
                                    Next lCounter
                                    If Not bOverWriteAllExports Then
                                        ' if not export; must add new clientno to rsArray;
                                        ReDim Preserve rsArray(iNoExported)
                                        rsArray(iNoExported) = aExportInformation(9, i_LastExportedFile)
                                        aExportInformation(4, i_LastExportedFile) = ""
                                        iNoExported = iNoExported + 1
                                    End If
                                End If
                            End If
                            ' Outside the special case above the flag is always False here,
                            ' because a True value in the first loop prevents this loop from
                            ' running.
                            If Not bOverWriteAllExports Then

                                ' Buildup the bBabelExport object
                                '--------------------------------
                                oBabelExport.VB_Format_ID = CShort(aExportInformation(0, i_LastExportedFile))
                                oBabelExport.ExportFormat = Val(aExportInformation(1, i_LastExportedFile))
                                oBabelExport.VB_MultiFiles = CBool(aExportInformation(2, i_LastExportedFile))
                                oBabelExport.FILE_Name = aExportInformation(3, i_LastExportedFile)
                                oBabelExport.VB_I_Account = aExportInformation(4, i_LastExportedFile)
                                oBabelExport.VB_REF_Own = aExportInformation(5, i_LastExportedFile)
                                oBabelExport.FILE_OverWrite = CBool(aExportInformation(6, i_LastExportedFile))
                                oBabelExport.FILE_WarningIfExists = CBool(aExportInformation(7, i_LastExportedFile))
                                oBabelExport.VB_FilenameInNo = CShort(aExportInformation(8, i_LastExportedFile))
                                oBabelExport.VB_ClientNo = aExportInformation(9, i_LastExportedFile)
                                oBabelExport.VB_CompanyNo = aExportInformation(10, i_LastExportedFile)
                                oBabelExport.VB_AdditionalID = aExportInformation(11, i_LastExportedFile)
                                oBabelExport.VB_AccountIDAdd = aExportInformation(12, i_LastExportedFile)
                                oBabelExport.VB_Branch = aExportInformation(13, i_LastExportedFile)
                                oBabelExport.Version = aExportInformation(14, i_LastExportedFile)
                                ' A branch of "ALTATO" overrides the special setting passed in.
                                If aExportInformation(13, i_LastExportedFile) = "ALTATO" Then
                                    oBabelExport.Special = "ALTATO"
                                Else
                                    oBabelExport.Special = sSpecial
                                End If
                                oBabelExport.Bank_Renamed = CInt(aExportInformation(18, i_LastExportedFile))
                                oBabelExport.VB_PostAgainstObservationAccount = bPostAgainstObservationAccount
                                ' Set only when requested, since the record type otherwise keeps
                                ' the value BabelExport gives it.
                                If bJustKIDTransactions Then
                                    oBabelExport.TypeofRecords = BabelFiles.TypeofRecords.JustKIDTransactions
                                End If
                                oBabelExport.LoggingActivated = bLog
                                oBabelExport.BabelLog = oBabelLog

                                oBabelExport.Silent = bSilent

                                ' The file is deleted under the name that was checked, which may
                                ' be the split "1" name, and then the real name is restored for
                                ' the export.
                                If sDeleteFile(i_LastExportedFile) <> "" Then
                                    oBabelExport.FILE_Name = sDeleteFile(i_LastExportedFile)
                                    oBabelExport.FILE_Delete()
                                    oBabelExport.FILE_Name = aExportInformation(3, i_LastExportedFile)
                                    ' Later columns marked with the same file lose their mark, so
                                    ' that they do not delete the output this column is about to
                                    ' write.
                                    For lCounter = i_LastExportedFile + 1 To UBound(sDeleteFile)
                                        If sDeleteFile(lCounter) = sDeleteFile(i_LastExportedFile) Then sDeleteFile(lCounter) = ""
                                    Next lCounter
                                End If

                                ' Import the stuff else if (as done in elseif, any import, but book against KontantAvstemming
                                '-----------------------------------------------
                                If Val(aExportInformation(1, i_LastExportedFile)) = 1 Or Val(aExportInformation(1, i_LastExportedFile)) = 12 Or Val(aExportInformation(1, i_LastExportedFile)) = 996 Then
                                    ' For export formats 1, 12 and 996, the File_id of every file
                                    ' with import format 1 gets a counter suffix that is unique
                                    ' for each such column.
                                    For Each oBabelFile In oBabelFiles
                                        If oBabelFile.ImportFormat = 1 Then
                                            ' Bankavstemming;
                                            If Not bFileIdSet Then
                                                ' On the first such column the counter 0 is appended
                                                ' and the id is cut to its last seven characters,
                                                ' for example "ABC1234" becomes "BC12340".
                                                oBabelFile.File_id = Right(Trim$(oBabelFile.File_id) & Trim$(Str(iFileIdCounter)), 7)
                                            Else
                                                ' Later columns replace as many trailing characters
                                                ' as the counter has digits. With counter 1,
                                                ' "BC12340" becomes "BC12341". With counter 10, two
                                                ' characters are replaced, so "BC12349" becomes
                                                ' "BC12310".
                                                If iFileIdCounter < 10 Then
                                                    oBabelFile.File_id = Left(Trim$(oBabelFile.File_id), Len(oBabelFile.File_id) - 1) & Trim$(Str(iFileIdCounter))
                                                Else
                                                    If iFileIdCounter < 100 Then
                                                        oBabelFile.File_id = Left(Trim$(oBabelFile.File_id), Len(oBabelFile.File_id) - 2) & Trim$(Str(iFileIdCounter))
                                                    Else
                                                        oBabelFile.File_id = Left(Trim$(oBabelFile.File_id), Len(oBabelFile.File_id) - 3) & Trim$(Str(iFileIdCounter))
                                                    End If
                                                End If

                                            End If
                                        End If
                                    Next oBabelFile
                                    ' Set after the first qualifying column even if no file had
                                    ' import format 1, and the counter goes up once per column,
                                    ' not once per file.
                                    bFileIdSet = True
                                    iFileIdCounter = iFileIdCounter + 1
                                End If

                                ' A failed export stops the loop. Columns already exported keep
                                ' their files.
                                If Not oBabelExport.Export Then
                                    If bLog Then
                                        oBabelLog.Heading = "PelnoVik info: "
                                        oBabelLog.AddLogEvent(LRS(60303, bb_utils.GetEnumFileType(oBabelExport.ExportFormat)) & vbCrLf & "-" & Space(17) & aExportInformation(3, i_LastExportedFile), 8)
                                    End If
                                    iPelnoVikCancel = -1
                                    ExportBabel = False
                                    Exit For
                                End If
                                If bLog Then
                                    ' A count of -1 logs only the format and the file name. A
                                    ' nonzero count also logs the count and amount, and a count of
                                    ' 0 logs nothing.
                                    If oBabelExport.NoOfTransactionsExported = -1 Then
                                        oBabelLog.Heading = "PelnoVik info: "
                                        oBabelLog.AddLogEvent(LRS(60303, bb_utils.GetEnumFileType(oBabelExport.ExportFormat)) & vbCrLf & "-" & Space(17) & aExportInformation(3, i_LastExportedFile), 8)
                                    ElseIf oBabelExport.NoOfTransactionsExported <> 0 Then
                                        oBabelLog.Heading = "PelnoVik info: "
                                        oBabelLog.AddLogEvent(LRS(60303, bb_utils.GetEnumFileType(oBabelExport.ExportFormat)) & vbCrLf & "-" & Space(17) & aExportInformation(3, i_LastExportedFile) & vbCrLf & "-" & Space(17) & LRS(60301, Trim$(Str(oBabelExport.NoOfTransactionsExported))) & "  " & LRS(60302, ConvertFromAmountToString(oBabelExport.AmountExported, ".", ",")), 8)
                                    End If
                                End If
                                iNoOfFilesExported = i_LastExportedFile + 1
                                ' Set again after each successful column. Only a failure below, or
                                ' in a later column, turns it back to False.
                                ExportBabel = True

                                ' Row 0 selects the input file setup, and its FileSetupOut selects
                                ' the output setup whose Enum_ID is tested. Type 38 then needs its
                                ' exported flags updated.
                                Select Case oBabelFiles.VB_Profile.FileSetups(oBabelFiles.VB_Profile.FileSetups(Val(aExportInformation(0, i_LastExportedFile))).FileSetupOut).Enum_ID
                                    Case CType(38, valdeNia.BabelFiles.FileType)
                                        bContinue = TreatFIProjectUpdateExportedFlag(oBabelFiles)
                                        If Not bContinue Then
                                            iPelnoVikCancel = -1
                                            ExportBabel = False
                                            Exit For
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If
            Next i_LastExportedFile
            ' _________^________________
            ' Some financialinstitutions wants the payments marked as exported
            ' after they are exported in a XX37-file
            ' Do the marking here
            If sSpecial = "SOLVETRO_INNBETALINGER" Then
                ' Marks every payment and invoice in every batch of every file as exported,
                ' whether or not the export loop above finished all its columns.
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            oPayment.Exported = True
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.Exported = True
                            Next oInvoice
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            End If

            '*********************************************************

        Else ' terminate on bOverWriteAllExports
            ' The first loop asked to terminate, so nothing was exported and the function returns
            ' False.
            iPelnoVikCancel = -1
        End If
        oBabelExport = Nothing
        On Error GoTo 0
        Exit Function

    End Function
End Module
