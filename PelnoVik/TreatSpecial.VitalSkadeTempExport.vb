' Appends semicolon-separated date, amount and input-file-name lines to one of four fixed text
' files, chosen by receiving account. It also exports each imported BabelFile separately after
' checking whether its target files already exist, and sets a client number on payments whose
' invoice unique IDs match fixed patterns. TreatTempVitalSkade reads payments and writes report
' lines. TempExportVitalSkade first resolves existing output files for all setup rows, then runs
' the export loop only if no row asked to stop. TreatBAFO writes VB_ClientNo on payments in place.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles
Partial Module TreatSpecial

    ' XNET 12.11.2012
    Public Function TreatTempVitalSkade(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        
        ' Returns True after all lines are written; on any error it closes whichever files are
        ' open and re-raises the error instead of returning False.
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oFile2 As Scripting.TextStream
        Dim oFile3 As Scripting.TextStream
        Dim oFile4 As Scripting.TextStream

        ' bMars picks the mode: when True, one line per batch with the batch's MON_InvoiceAmount;
        ' when False, one line per qualifying payment with the payment's own amount. Each mode
        ' writes to its own set of four file names.
        Const bMars As Boolean = True
        Dim bExportoBabel As Boolean

        ' Every failure, including a file that cannot be opened, goes to ERR_RSP so the four
        ' streams are closed before the error is passed on.
        On Error GoTo ERR_RSP

        oFs = New Scripting.FileSystemObject

        If bMars Then
            ' The third argument True creates a missing file, and ForAppending keeps lines already
            ' in the file, so each run adds to earlier output.
            oFile = oFs.OpenTextFile("C:\Slett\Client Claims\Excel\Mars\TP70500647823.txt", Scripting.IOMode.ForAppending, True)
            oFile2 = oFs.OpenTextFile("C:\Slett\Client Claims\Excel\Mars\TP50050643600.txt", Scripting.IOMode.ForAppending, True)
            oFile3 = oFs.OpenTextFile("C:\Slett\Client Claims\Excel\Mars\TP52020589248.txt", Scripting.IOMode.ForAppending, True)
            oFile4 = oFs.OpenTextFile("C:\Slett\Client Claims\Excel\Mars\TP70580657824.txt", Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelfiles
                For Each oBatch In oBabelFile.Batches
                    ' Empty batches are skipped because Item(1) is read next, and the collection
                    ' is 1-based.
                    If oBatch.Payments.Count > 0 Then
                        ' The first payment's receiving account, trimmed, stands for the whole
                        ' batch. A batch whose account is not one of the four listed writes
                        ' nothing.
                        Select Case Trim$(oBatch.Payments.Item(1).I_Account)
                            Case "70500647823"
                                ' The line is date;amount;input file name. The date is the first
                                ' payment's DATE_Payment in YYYYMMDD order (four-digit year,
                                ' two-digit month, two-digit day). The amount text comes from
                                ' ConvertFromAmountToString called with "" and "," as its extra
                                ' arguments.
                                oFile.WriteLine(VB6.Format(StringToDate(oBatch.Payments.Item(1).DATE_Payment), "YYYYMMDD") & ";" & ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ",") & ";" & oBabelFile.FilenameIn)
                            Case "50050643600"
                                oFile2.WriteLine(VB6.Format(StringToDate(oBatch.Payments.Item(1).DATE_Payment), "YYYYMMDD") & ";" & ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ",") & ";" & oBabelFile.FilenameIn)
                            Case "52020589248"
                                oFile3.WriteLine(VB6.Format(StringToDate(oBatch.Payments.Item(1).DATE_Payment), "YYYYMMDD") & ";" & ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ",") & ";" & oBabelFile.FilenameIn)
                            Case "70580657824"
                                oFile4.WriteLine(VB6.Format(StringToDate(oBatch.Payments.Item(1).DATE_Payment), "YYYYMMDD") & ";" & ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ",") & ";" & oBabelFile.FilenameIn)
                            Case Else
                                bExportoBabel = False
                        End Select
                    End If
                Next oBatch
            Next oBabelFile
        Else
            oFile = oFs.OpenTextFile("C:\Slett\Client Claims\Excel\Mars\70500647823.txt", Scripting.IOMode.ForAppending, True)
            oFile2 = oFs.OpenTextFile("C:\Slett\Client Claims\Excel\Mars\50050643600.txt", Scripting.IOMode.ForAppending, True)
            oFile3 = oFs.OpenTextFile("C:\Slett\Client Claims\Excel\Mars\52020589248.txt", Scripting.IOMode.ForAppending, True)
            oFile4 = oFs.OpenTextFile("C:\Slett\Client Claims\Excel\Mars\70580657824.txt", Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelfiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Left(oPayment.REF_Bank2, 4) = "7974" Then
                            If Left(oPayment.REF_Bank1, 7) = "OVERF I" Then
                                bExportoBabel = False

                                ' 08.02.2013
                                ' Need to check if there are
                                For Each oInvoice In oPayment.Invoices
                                    ' A payment qualifies if any freetext of any of its invoices
                                    ' begins with SUMPOST. Exit For leaves only the freetext loop,
                                    ' so later invoices are still scanned, but nothing there sets
                                    ' the flag back to False.
                                    For Each oFreeText In oInvoice.Freetexts
                                        If Left(oFreeText.Text, 7) = "SUMPOST" Then
                                            bExportoBabel = True
                                            Exit For
                                        End If
                                    Next
                                Next

                                If bExportoBabel Then
                                    ' Here routing uses each qualifying payment's own I_Account,
                                    ' and the line carries that payment's date and
                                    ' MON_InvoiceAmount.
                                    Select Case Trim$(oPayment.I_Account)
                                        Case "70500647823"
                                            oFile.WriteLine(VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & ";" & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",") & ";" & oBabelFile.FilenameIn)
                                        Case "50050643600"
                                            oFile2.WriteLine(VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & ";" & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",") & ";" & oBabelFile.FilenameIn)
                                        Case "52020589248"
                                            oFile3.WriteLine(VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & ";" & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",") & ";" & oBabelFile.FilenameIn)
                                        Case "70580657824"
                                            oFile4.WriteLine(VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & ";" & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",") & ";" & oBabelFile.FilenameIn)
                                        Case Else
                                            bExportoBabel = False
                                    End Select
                                End If
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If

        ' The streams are closed on the success path as well, so every written line is in the
        ' files before True is returned.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFile2 Is Nothing Then
            oFile2.Close()
            oFile2 = Nothing
        End If
        If Not oFile3 Is Nothing Then
            oFile3.Close()
            oFile3 = Nothing
        End If
        If Not oFile4 Is Nothing Then
            oFile4.Close()
            oFile4 = Nothing
        End If

        If Not oFs Is Nothing Then
            oFs = Nothing
        End If


        TreatTempVitalSkade = True

        On Error GoTo 0
        Exit Function

ERR_RSP:

        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFile2 Is Nothing Then
            oFile2.Close()
            oFile2 = Nothing
        End If
        If Not oFile3 Is Nothing Then
            oFile3.Close()
            oFile3 = Nothing
        End If
        If Not oFile4 Is Nothing Then
            oFile4.Close()
            oFile4 = Nothing
        End If

        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ' The original error number and description are raised again with this function's name as
        ' source, so the caller sees the failure rather than a return value.
        Err.Raise(Err.Number, "TreatTempVitalSkade", Err.Description)
    End Function

    Public Function TempExportVitalSkade(ByRef aExportInformation(,) As String, ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bPostAgainstObservationAccount As Boolean, ByRef sSpecial As String, Optional ByRef bLog As Boolean = False, Optional ByRef oBabelLog As vbLog.vbLogging = Nothing, Optional ByRef bJustKIDTransactions As Object = False, Optional ByRef bCheckIfPaymentIsLocked As Boolean = False) As Boolean
        ' Runs two passes over the setup rows, one per second-dimension index of
        ' aExportInformation. Rows whose column 1 is 999, or whose column 3 (file name) is blank,
        ' are skipped in both passes. The first pass only settles existing files. bx True means
        ' stop, and it skips the whole export pass.
        Dim oBabel As valdeNia.BabelExport
        Dim oVBFile, oVBFile2 As valdeNia.BabelFile
        Dim oVBFiles As valdeNia.BabelFiles
        Dim i As Short
        Dim bx As Boolean
        Dim iDot As Short
        Dim iFileCounter As Short
        Dim sClientNoList() As String
        Dim iAntClientsInList As Integer
        Dim iNumberofClients As Integer
        Dim bExportFailed As Boolean

        oBabel = New valdeNia.BabelExport
        oBabel.BabelFiles = oBabelFiles

        'First check if the files exists
        'Then override if orderd

        For i = 0 To UBound(aExportInformation, 2)
            If Trim$(aExportInformation(1, i)) <> "999" Then
                If Trim$(aExportInformation(3, i)) <> "" Then

                    ' When the setup found by column 0 has SplitAfter450 set, the existence check
                    ' uses the name with 1 inserted before the last dot, e.g. out.txt becomes
                    ' out1.txt.
                    If oBabelFiles.VB_Profile.FileSetups(Val(aExportInformation(0, i))).SplitAfter450 Then
                        iDot = InStrRev(aExportInformation(3, i), ".")
                        oBabel.FILE_Name = Left(aExportInformation(3, i), iDot - 1) & "1" & Mid(aExportInformation(3, i), iDot)
                    Else
                        oBabel.FILE_Name = aExportInformation(3, i)
                    End If
                    oBabel.FILE_OverWrite = aExportInformation(6, i)
                    oBabel.FILE_WarningIfExists = aExportInformation(7, i)
                    oBabel.VB_Version = GetVersion(False)

                    ' An existing file with overwrite and warning set asks the user. With
                    ' overwrite but no warning, the file is deleted silently. Without overwrite,
                    ' the run stops only if warning is set; otherwise the export goes ahead with
                    ' the file left in place. A missing file always continues.
                    If oBabel.FILE_Exists Then
                        If oBabel.FILE_OverWrite Then
                            If oBabel.FILE_WarningIfExists Then
                                'UPGRADE_WARNING: Screen property frmFileExists.lblText has a new behavior.
                                frmFileExists.lblText.Text = oBabel.FILE_MessageIfExists & vbCrLf & "   " & Replace(LRS(55008), "&", "") & " - " & LRS(60063) & vbCrLf & "   " & Replace(LRS(55007), "&", "") & " - " & LRS(60064) & vbCrLf & "   " & Replace(LRS(55006), "&", "") & " - " & LRS(60065)
                                'UPGRADE_WARNING: Screen property frmFileExists.Text has a new behavior.
                                frmFileExists.Text = LRS(60016) 'PelnoVik - Advarsel
                                'UPGRADE_WARNING: Screen property frmFileExists.cmdAppend has a new behavior.
                                frmFileExists.cmdAppend.Text = LRS(55008) '&Append = Legg til
                                'UPGRADE_WARNING: Screen property frmFileExists.cmdOverWrite has a new behavior.
                                frmFileExists.cmdOverwrite.Text = LRS(55007) '&Overwrite = Overskriv
                                'UPGRADE_WARNING: Screen property frmFileExists.cmdTerminate has a new behavior.
                                frmFileExists.cmdTerminate.Text = LRS(55006) '&Avbryt
                                ' Append is offered only for format codes 1, 4, 6, 7 and 28. For
                                ' other codes the user can only overwrite or terminate.
                                Select Case Val(Trim$(aExportInformation(1, i)))
                                    Case 1, 4, 6, 7, 28
                                        frmFileExists.cmdAppend.Enabled = True
                                    Case Else
                                        frmFileExists.cmdAppend.Enabled = False
                                End Select
                                'UPGRADE_WARNING: Screen property frmFileExists.Cursor has a new behavior.
                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                                frmFileExists.ShowDialog()        'vises på skjermen til svar
                                'UPGRADE_WARNING: Screen property frmFileExists.Cursor has a new behavior.
                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                                ' The dialog reports the choice through lblResult text. Any other
                                ' text keeps bx at the value it already had.
                                Select Case frmFileExists.lblResult.Text
                                    Case "APPEND"
                                        bx = (1 = 2)    'Continue

                                    Case "OVERWRITE"
                                        oBabel.FILE_Delete()
                                        bx = (1 = 2)    'Continue

                                    Case "TERMINATE"
                                        bx = (1 = 1)    'Stopp

                                End Select
                                frmFileExists.Close()
                            Else
                                oBabel.FILE_Delete()
                                bx = (1 = 2)    'Continue
                            End If
                        Else
                            If oBabel.FILE_WarningIfExists Then
                                MsgBox(oBabel.FILE_MessageIfExists, MsgBoxStyle.Critical, LRS(60016) & "!")
                                bx = (1 = 1)     'Stopp
                            Else
                                bx = (1 = 2)    'Continue
                            End If
                        End If
                    Else
                        bx = (1 = 2)    'Continue
                    End If
                Else
                    bx = (1 = 2)    'Continue
                End If
            End If
            ' A stop on any row ends the check loop and, through the If Not bx test below, cancels
            ' all exporting.
            If bx Then
                Exit For
            End If
        Next i

        iAntClientsInList = 0
        iFileCounter = 0

        If Not bx Then
            oVBFiles = New valdeNia.BabelFiles
            ' Each input BabelFile is exported on its own. It is added to a fresh BabelFiles that
            ' shares the original VB_Profile, and a new BabelExport is bound to that collection,
            ' so each Export call sees only that one file.
            For Each oVBFile In oBabelFiles

                ' iFileCounter numbers input files from 1 and becomes the suffix of every output
                ' name for that file. iAntClientsInList restarts at 0 for each input file, so
                ' ZENRITIX de-duplication applies within one file only.
                iFileCounter = iFileCounter + 1
                iAntClientsInList = 0

                If Not oVBFile2 Is Nothing Then
                    oVBFile2 = Nothing
                End If

                oVBFiles = Nothing
                oVBFiles = New valdeNia.BabelFiles
                oVBFiles.VB_Profile = oBabelFiles.VB_Profile

                oVBFile2 = oVBFiles.VB_AddWithObject(oVBFile)
                oBabel = Nothing
                oBabel = New valdeNia.BabelExport
                oBabel.BabelFiles = oVBFiles


                For i = 0 To UBound(aExportInformation, 2)
                
                    If Trim$(aExportInformation(1, i)) <> "999" Then
                        If Trim$(aExportInformation(3, i)) <> "" Then

                            ' For ZENRITIX only the first setup row per client number (column 9)
                            ' is exported, and later rows with the same client are skipped. Column
                            ' 4 is cleared in the caller's array, which is passed ByRef, so the
                            ' change remains after return.
                            If sSpecial = "ZENRITIX" Then
                                bx = (1 = 2)

                                ' sClientNoList starts unallocated, so the first client is stored
                                ' with ReDim Preserve to index 0. Each new client then grows the
                                ' array by exactly one slot.
                                If iAntClientsInList = 0 Then
                                    ReDim Preserve sClientNoList(0)
                                    sClientNoList(0) = aExportInformation(9, i)
                                    'Set clientNumber to "" so it won't be printed on the exported file
                                    aExportInformation(4, i) = ""
                                    iAntClientsInList = iAntClientsInList + 1
                                Else
                                    ' Linear search of the clients already seen. A match sets bx,
                                    ' which suppresses export of this row.
                                    For iNumberofClients = 0 To iAntClientsInList - 1
                                        If sClientNoList(iNumberofClients) = aExportInformation(9, i) Then
                                            bx = (1 = 1)
                                            Exit For
                                        End If
                                    Next iNumberofClients
                                    If Not bx Then
                                        ReDim Preserve sClientNoList(iAntClientsInList)
                                        sClientNoList(iAntClientsInList) = aExportInformation(9, i)
                                        'Set clientNumber to "" so it won't be printed on the exported file
                                        aExportInformation(4, i) = ""
                                        iAntClientsInList = iAntClientsInList + 1
                                    End If
                                End If
                            End If
                            ' Outside ZENRITIX, bx is still False here, because this pass runs
                            ' only when the check pass ended with bx False.
                            If bx = False Then
                                ' Export settings are copied column by column from the row. The
                                ' file name keeps the text before the first dot, adds an
                                ' underscore and the file counter, then the last four characters.
                                ' For example, out.txt for the second input file becomes
                                ' out_2.txt.
                                oBabel.VB_Format_ID = aExportInformation(0, i)
                                oBabel.ExportFormat = Val(aExportInformation(1, i))
                                oBabel.VB_MultiFiles = aExportInformation(2, i)

                                'Get the filenames from the Fileoutsetup
                                oBabel.FILE_Name = Left(aExportInformation(3, i), InStr(1, aExportInformation(3, i), ".", CompareMethod.Text) - 1) & "_" & Trim$(Str(iFileCounter)) & Right(aExportInformation(3, i), 4)

                                oBabel.VB_I_Account = aExportInformation(4, i)
                                oBabel.VB_REF_Own = aExportInformation(5, i)
                                oBabel.FILE_OverWrite = aExportInformation(6, i)
                                oBabel.FILE_WarningIfExists = aExportInformation(7, i)
                                oBabel.VB_FilenameInNo = aExportInformation(8, i)
                                oBabel.VB_ClientNo = aExportInformation(9, i)
                                oBabel.VB_CompanyNo = aExportInformation(10, i)
                                oBabel.VB_AdditionalID = aExportInformation(11, i)
                                oBabel.VB_AccountIDAdd = aExportInformation(12, i)
                                oBabel.VB_Branch = aExportInformation(13, i)
                                oBabel.Version = aExportInformation(14, i)
                                oBabel.Special = sSpecial
                                oBabel.Bank_Renamed = CShort(aExportInformation(18, i))

                                oBabel.VB_PostAgainstObservationAccount = bPostAgainstObservationAccount
                                ' bJustKIDTransactions is declared Object, so with Option Strict
                                ' Off it is converted to Boolean when tested here.
                                If bJustKIDTransactions Then
                                    oBabel.TypeofRecords = TypeofRecords.Kid
                                End If

                                ' oBabelLog must be supplied whenever bLog is True, because it is
                                ' used here without a Nothing check.
                                If bLog Then
                                    oBabelLog.Heading = "PelnoVik info: "
                                    oBabelLog.AddLogEvent(LRS(60030) & vbCrLf & "-" & Space(17) & aExportInformation(3, i), 8)
                                End If


                                ' The return value is False once any Export call fails and stays
                                ' False if no row is exported. Exit For ends only the setup loop for
                                ' the current input file.
                                If Not oBabel.Export() Then
                                    bExportFailed = True
                                    TempExportVitalSkade = False
                                    Exit For
                                Else
                                    TempExportVitalSkade = Not bExportFailed
                                End If
                            End If
                        End If
                    End If


                Next i
            Next oVBFile
        End If

        oBabel = Nothing

    End Function

    Public Function TreatBAFO(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Any runtime error jumps to errTreatBAFO and returns False. Client numbers already set on
        ' earlier payments stay as they are.
        On Error GoTo errTreatBAFO

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    '99...... 105....... 108.....
                    'ClientNo  File 2         File 3
        
                    For Each oInvoice In oPayment.Invoices
                        ' Trimmed Unique_Id matches if it has 15 characters starting with 99 (e.g.
                        ' 990000000000001) or 18 characters starting with 105. One matching
                        ' invoice sets the payment's client to 200, and non-matching invoices
                        ' never reset it.
                        If Left(Trim(oInvoice.Unique_Id), 2) = "99" And _
                            Len(Trim(oInvoice.Unique_Id)) = 15 Then
                            oPayment.VB_ClientNo = "200"
                        End If
                        If Left(Trim(oInvoice.Unique_Id), 3) = "105" And _
                            Len(Trim(oInvoice.Unique_Id)) = 18 Then
                            oPayment.VB_ClientNo = "200"
                        End If
                    Next oInvoice
                Next
            Next
        Next
        TreatBAFO = True
        Exit Function

errTreatBAFO:
        TreatBAFO = False
        
    End Function
End Module
