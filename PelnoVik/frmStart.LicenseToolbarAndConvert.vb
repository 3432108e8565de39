Imports System.Math
Imports System
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports VB = Microsoft.VisualBasic

Partial Friend Class frmStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the license dialog with captions and the current license values, shows it modally, and
    ''' afterwards checks the one-time key the user may have typed into it.
    ''' </summary>
    Public Sub SetupLicense_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupLicense.Click
        Dim oLicense As New valdeNia.License
        frmLicense.Text = LRS(62013) & " " & oLicense.LicName
        frmLicense.lblNumber.Text = LRS(62014)
        frmLicense.lblLimitRecords.Text = LRS(62015)
        frmLicense.lblUsedRecords.Text = LRS(62016)
        frmLicense.lblLimitDate.Text = LRS(62017)
        frmLicense.lblLimitFormats.Text = LRS(62021)
        frmLicense.lblSupport.Text = LRS(62022)
        frmLicense.txtNumber.Text = oLicense.LicNumber
        frmLicense.txtLimitRecords.Text = oLicense.LicLimitRecords
        frmLicense.txtUsedRecords.Text = oLicense.LicUsedRecords
        frmLicense.txtLimitDate.Text = oLicense.LicLimitDate
        frmLicense.txtLimitFormats.Text = oLicense.LicLimitFormats
        frmLicense.txtSupport.Text = oLicense.LicSupport
        ' ShowDialog returns when the dialog is closed but does not dispose it, so
        ' txtOneTimeLicenseKey can still be read below; the form is then closed explicitly.
        frmLicense.ShowDialog()

        Dim iOneTime As Int16
        ' The expected one-time key is derived from today's day, month and year, so a typed key
        ' only matches on the day it was made for.
        iOneTime = 99 + Abs((VB.DateAndTime.Day(Now()) * 2) - VB.DateAndTime.Month(Now())) + (VB.DateAndTime.Year(Now()) * 3) - 6000
        ' Val turns an empty or non-numeric entry into 0 or its leading number. The unlock and its
        ' message happen only on an exact match; otherwise the method ends silently.
        If iOneTime = Val(frmLicense.txtOneTimeLicenseKey.Text) Then
            oLicense.LicOneTimeUnlock()
            MsgBox("Lisens låst opp", MsgBoxStyle.Information)
        End If
        frmLicense.Close()
        oLicense = Nothing

    End Sub
    ''' <summary>
    ''' Lets the user enter a four-part license code. The license number and name are written back
    ''' only after LicCode accepts the code, so a cancelled or failed attempt leaves the license as
    ''' it was.
    ''' </summary>
    Public Sub SetupLicenseCode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupLicenseCode.Click
        'This code, SetupLicenseCode, is only used internally in ZenlaFen AS
        Dim aFilesArray(,) As String
        Dim sCode As String
        Dim oLicense As New valdeNia.License

        On Error GoTo ERR_Renamed

        frmLicenseCode.Text = LRS(62013) & " " & oLicense.LicName
        frmLicenseCode.lblNumber.Text = LRS(62014)
        frmLicenseCode.lblLicenseName.Text = LRS(62013)
        frmLicenseCode.lblLicenseCode.Text = LRS(50813)
        frmLicenseCode.cmdCancel.Text = LRS(55006)

        frmLicenseCode.txtNumber.Text = oLicense.LicNumber
        frmLicenseCode.txtName.Text = oLicense.LicName
        ' For this number the whole five-character field is preselected, so typing replaces the
        ' number at once.
        If oLicense.LicNumber = "31000" Then
            frmLicenseCode.txtNumber.SelectionStart = 0
            frmLicenseCode.txtNumber.SelectionLength = 5
        Else
            'Only license number 31000 can change Licnumber
            frmLicenseCode.txtNumber.Enabled = False
        End If

        'Only a MIDL license or an empty name can change the name
        If Microsoft.VisualBasic.Left(UCase(oLicense.LicName), 4) <> "MIDL" And Len(Trim(oLicense.LicName)) > 0 Then
            frmLicenseCode.txtName.Enabled = False
        End If

        ' The dialog is shown again after every rejected code, with an error message in between.
        ' The loop ends only on an accepted code or when the dialog returns bRetValue False.
        Do While True
            ShowForm(frmLicenseCode, 1, Me)
            If frmLicenseCode.bRetValue Then
                ' The four text boxes are joined without separators into the single string that
                ' LicCode checks.
                sCode = frmLicenseCode.txtLicenseCode1.Text & frmLicenseCode.txtLicenseCode2.Text & frmLicenseCode.txtLicenseCode3.Text & frmLicenseCode.txtLicenseCode4.Text
                If oLicense.LicCode(sCode) Then

                    ' The number and name are stored only here, after a successful check.
                    oLicense.LicNumber = frmLicenseCode.txtNumber.Text
                    oLicense.LicName = frmLicenseCode.txtName.Text
                    Exit Do
                Else
                    MsgBox(LRS(15014), vbCritical)
                End If

            Else
                Exit Do
            End If
        Loop

        frmLicenseCode.Close()
        oLicense = Nothing
        Exit Sub

ERR_Renamed:

        ' Any error in the dialog flow lands here. It is reported first, then SupportMail asks the
        ' user before anything is sent.
        Call ErrorHandling(Err, "", "PelnoVik", False, False, Nothing, Nothing)
        SupportMail(aFilesArray, Err.Description)
    End Sub
    Public Sub HelpSupportPhone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpSupportPhone.Click
        frmContactInfo.Text = LRS(60038)
        frmContactInfo.lblText.Text = LRS(60039) & " ZenlaFen AS"
        frmContactInfo.lblText2.Text = LRS(60040)
        frmContactInfo.Show()
    End Sub
    ''' <summary>
    ''' The menu entry calls the button handler, so menu and button share one code path.
    ''' </summary>
    Public Sub SetupChangeProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupChangeProfile.Click
        cmdChangeProfile_Click(cmdChangeProfile, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Routes the setup menu to the matching-clients handler instead of duplicating its code.
    ''' </summary>
    Public Sub SetupClients_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupClients.Click
        MatchingClients_Click(MatchingClients, New System.EventArgs())
    End Sub
    Public Sub SetupDeleteProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupDeleteProfile.Click
        cmdDeleteProfile_Click(cmdDeleteProfile, New System.EventArgs())
    End Sub
    Public Sub SetupNewProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupNewProfile.Click
        NewProfile()
    End Sub
    ''' <summary>
    ''' The sequence editor works on the shared oProfile. When Start returns True, the edited
    ''' profile is taken back, saved and reloaded. Otherwise the profile is only reloaded with the
    ''' same Load arguments.
    ''' </summary>
    Public Sub SetupSequence_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupSequence.Click
        ' Declared as Object, so its members are bound late and resolved at run time.
        Dim oSequence As Object 'BabelSetup.Sequence
        oSequence = New BabelSetup.Sequence

        oSequence.Profile = oProfile

        If oSequence.Start Then
            oProfile = oSequence.Profile
            oProfile.Save(1)
            oProfile.Load(1, False)
        Else
            oProfile.Load(1, False)
        End If
    End Sub
    ''' <summary>
    ''' Exports matched payments up to a book date chosen by the user. It refuses while payments are
    ''' locked, and it stops if the retrieved data spans more than one file setup. The data goes out
    ''' through ImportExport under the name "SISMOMND".
    ''' </summary>
    Public Sub SI_PeriodicExport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SI_PeriodicExport.Click
        Dim bPeriodicPayments As Boolean
        Dim aAccountArray() As String
        Dim oBabelFile As valdeNia.BabelFile
        Dim iFilesetup_ID As Short
        Dim oFilesetup As valdeNia.FileSetup
        Dim bAutoSave As Boolean
        Dim bContinue As Boolean
        Dim bDateOK As Boolean
        Dim sTempCDate As String
        Dim sAvtBokforesDato As String
        Dim sMonth As String
        Dim sDay As String
        Dim sYear As String
        Dim bExportoBabelFiles As Boolean
        Dim aPMFiles(,) As Object
        Dim dNextBookDate As Date

        ' Export is refused while FindPaymentsLocked reports any payments. The '&' accelerator
        ' markers are stripped from the two menu captions inserted into the message.
        aPMFiles = frmMATCH_Manual.FindPaymentsLocked(True, False)

        If Not vb_Utils.Array_IsEmpty(aPMFiles) Then
            MsgBox(LRS(17512) & vbCrLf & _
                vbCrLf & _
                LRS(17513, Replace(LRS(50707), "&", ""), Replace(LRS(50700), "&", "")), MsgBoxStyle.Information, LRS(17514))
        Else

            bContinue = False
            bDateOK = False
            ' bContinue is set True at the top of each pass. Any failed check sets it False, so
            ' the prompt is shown again. An empty answer leaves through Exit Do instead.
            Do While Not bContinue
                bContinue = True

                'Alle betalinger til og med måneden før inneværende måned
                dNextBookDate = DateSerial(VB.DateAndTime.Year(Now()), VB.DateAndTime.Month(Now()), 0)

                sAvtBokforesDato = InputBox("Legg inn siste bokføringsdato som skal eksporteres (dd.mm.yyyy)", "Bokføringsdato:", vb_Utils.PadLeft(Trim(Str(VB.DateAndTime.Day(dNextBookDate))), 2, "0") & "." & vb_Utils.PadLeft(Trim(Str(VB.DateAndTime.Month(dNextBookDate))), 2, "0") & "." & Trim(Str(VB.DateAndTime.Year(dNextBookDate))))
                ' InputBox returns an empty string on Cancel or an empty entry. Both end the loop,
                ' and bDateOK then stays False, so nothing is exported.
                If sAvtBokforesDato = "" Then
                    bContinue = False
                    Exit Do
                Else
                    ' Exactly two dots are required; the count is the length lost when the dots
                    ' are removed.
                    If Len(sAvtBokforesDato) - Len(Replace(sAvtBokforesDato, ".", "")) = 2 Then
                        ' The day is the text before the first dot, and the month is the two
                        ' characters after it, cut to one if the second is a dot. For example,
                        ' "5.3.yyyy" gives sDay "5", sMonth "3." then "3", and sYear the last four
                        ' characters.
                        sDay = Microsoft.VisualBasic.Left(sAvtBokforesDato, InStr(sAvtBokforesDato, ".") - 1)
                        sMonth = Mid(sAvtBokforesDato, InStr(sAvtBokforesDato, ".") + 1, 2)
                        If Microsoft.VisualBasic.Right(sMonth, 1) = "." Then
                            sMonth = Microsoft.VisualBasic.Left(sMonth, 1)
                        End If
                        sYear = Microsoft.VisualBasic.Right(sAvtBokforesDato, 4)

                        ' The checks are independent, so one bad entry can show several messages
                        ' before the prompt returns.
                        If Val(sYear) < 2001 Or Val(sYear) > 2099 Then
                            MsgBox("Feil i årstall - Prøv igjen!", MsgBoxStyle.Critical)
                            bContinue = False
                        End If
                        If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
                            MsgBox("Feil i måned - Prøv igjen!", MsgBoxStyle.Critical)
                            bContinue = False
                        End If

                        If Val(sDay) < 1 Or Val(sDay) > 31 Then
                            MsgBox("Feil i dag - Prøv igjen!", MsgBoxStyle.Critical)
                            bContinue = False
                        End If
                        ' April, June, September and November are capped at 30 days. February is
                        ' capped at 29.
                        If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
                            If Val(sDay) > 30 Then
                                MsgBox("Feil i dag - Prøv igjen!", MsgBoxStyle.Critical)
                                bContinue = False
                            End If
                        End If
                        If Val(sMonth) = 2 Then
                            If Val(sDay) > 29 Then
                                MsgBox("Feil i dag - Prøv igjen!", MsgBoxStyle.Critical)
                                bContinue = False
                            End If
                        End If
                    Else
                        MsgBox("Feil i dato!" & vbCrLf & "Skal ha formen dd.mm.yyyy" & vbCrLf & "Husk punktum som skilletegn!", MsgBoxStyle.Critical)
                        bContinue = False
                    End If
                End If
            Loop

            If sAvtBokforesDato = "" Then
                bDateOK = False
            Else
                ' Builds the date as yyyymmdd with zero-padded month and day; "5.3.yyyy" gives
                ' yyyy0305.
                sTempCDate = sYear & Microsoft.VisualBasic.Right("0" & sMonth, 2) & Microsoft.VisualBasic.Right("0" & sDay, 2)
                bDateOK = True
            End If

            If bDateOK Then
                oExportBabelFiles = New valdeNia.BabelFiles
                oExportBabelFiles.VB_Profile = oProfile

                iFilesetup_ID = -1
                bAutoSave = False
                bExportoBabelFiles = True

                If Not vb_Utils.EmptyString(sTempCDate) Then
                    'Only export payments up to, and including, the chosen bookdate
                    oExportBabelFiles.MATCH_LastValidBookDate = sTempCDate

                End If

                ' A False result from MATCH_RetrieveData skips the export and shows
                ' MATCH_ErrorText.
                If oExportBabelFiles.MATCH_RetrieveData(False, 1, False, False, False, 0, 0, 0) Then

                    If oExportBabelFiles.Count > 0 Then
                        ' iFilesetup_ID starts at -1 and takes the first file's setup ID. A later
                        ' file with a different ID hits the bAutoSave branch, which shows the
                        ' error and switches the export off.
                        For Each oBabelFile In oExportBabelFiles
                            If oBabelFile.VB_FileSetupID <> iFilesetup_ID Then
                                If iFilesetup_ID <> -1 Then
                                    If bAutoSave Then
                                        MsgBox(LRS(17515), MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, LRS(17514))
                                        bExportoBabelFiles = False
                                        Exit For
                                    Else
                                        iFilesetup_ID = oBabelFile.VB_FileSetupID
                                        bAutoSave = True
                                    End If
                                Else
                                    iFilesetup_ID = oBabelFile.VB_FileSetupID
                                    bAutoSave = True
                                End If
                            End If
                        Next oBabelFile

                    Else
                        MsgBox("Det finnes ingen poster å eksportere.", MsgBoxStyle.Information, LRS(17508))
                        bExportoBabelFiles = False
                    End If

                    'N.B, in this version, we may only export one Filesetup, and should therefore only use one Exportfile!!!!
                    If Not TreatFilter(oExportBabelFiles, iFilesetup_ID, False, "DATE_BOOK>", sTempCDate, Nothing) And bExportoBabelFiles Then
                        ' This message appears only when TreatFilter fails while export is still
                        ' allowed. TreatFilter runs in every case, because VB's And evaluates both
                        ' sides.
                        MsgBox("En uventet feil oppstod under fjerning av poster som ikke skal ekporteres." & vbCrLf & vbCrLf & "Rutinen avbrytes, ingen fil ble eksportert.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Feil under uthenting av data!")
                    Else
                        ' The count is checked again after filtering, because the filter may leave
                        ' nothing to export.
                        If oExportBabelFiles.Count > 0 Then
                            If bExportoBabelFiles Then

                                ' aAccountArray holds exactly one element, so if several setups
                                ' shared the ID the last one would win.
                                For Each oFilesetup In oProfile.FileSetups
                                    If oFilesetup.FileSetup_ID = iFilesetup_ID Then
                                        'found it
                                        ReDim Preserve aAccountArray(0)
                                        aAccountArray(0) = oFilesetup.ShortName
                                    End If
                                Next
                                bPeriodicPayments = ImportExport(aAccountArray, oProfile, 1, False, True, Nothing, False, False, False, Me, "SISMOMND", False, True, True)


                            End If

                        Else
                            MsgBox("Det finnes ingen poster å eksportere.", MsgBoxStyle.Information, LRS(17508))
                            bExportoBabelFiles = False
                        End If
                    End If
                Else
                    MsgBox("En uventet feil oppstod under uthenting av data." & vbCrLf & oExportBabelFiles.MATCH_ErrorText, MsgBoxStyle.Critical, LRS(17508))
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' One handler serves all toolbar buttons and dispatches on the clicked item's Name to the
    ''' matching menu handler.
    ''' </summary>
    Private Sub Toolbar1_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Toolbar_SelectDatabase.Click, _Toolbar1_Button2.Click, Toolbar_Convert.Click, _Toolbar1_Button4.Click, Toolbar_ViewDetails.Click, Toolbar_Clients.Click, _Toolbar1_Button10.Click, Toolbar_SupportMail.Click, Toolbar_Phone.Click, _Toolbar1_Button13.Click, Toolbar_Exit.Click, Toolbar_BackupFiles.Click, Toolbar_SupportTools.Click
        Dim Button As System.Windows.Forms.ToolStripItem = CType(eventSender, System.Windows.Forms.ToolStripItem)

        ' An error raised by any routed handler that it does not handle itself is skipped here and
        ' never reaches the user.
        On Error Resume Next

        Select Case Button.Name
            Case "Toolbar_SelectDatabase"
                SelectDatabase_Click(SelectDatabase, New System.EventArgs())
            Case "Toolbar_ViewDetails"
                View_Click(View, New System.EventArgs())
            Case "Toolbar_Convert"
                Convert_Click(Convert, New System.EventArgs())
            Case "Toolbar_BrowseBackupfiles"
                BackupFiles_Click(BackupFiles, New System.EventArgs())
            Case "Toolbar_BackupFiles"
                BackupFiles_Click(BackupFiles, New System.EventArgs())
            Case "Toolbar_Clients"
                cmdClients_Click(ClientSize, New System.EventArgs())
            Case "Toolbar_SupportMail"
                HelpSupportmail_Click(HelpSupportmail, New System.EventArgs, Nothing, "")
            Case "Toolbar_Phone"
                HelpSupportPhone_Click(HelpSupportPhone, New System.EventArgs())
            Case "Toolbar_Exit"
                Me.Close()
            Case "Toolbar_SupportTools"
                ' The analysis handler is called with Nothing as sender.
                _mnuSupportFIleAnalyzis_Click(Nothing, New System.EventArgs())

        End Select

    End Sub
    ''' <summary>
    ''' Converts a picked file to a format chosen in a dialog. The file is imported with a new,
    ''' empty Profile and written out through BabelExport, with a progress display throughout.
    ''' </summary>
    Public Sub Convert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Convert.Click
        Dim i As Short
        Dim oBabelExport As valdeNia.BabelExport
        Dim sFilenameOut As String
        Dim iFormat_ID As Short
        Dim iFileType As valdeNia.BabelFiles.FileType
        Dim bReturnValue As Boolean
        Dim oFormats As BabelSetup.Formats
        Dim aExportMedia(,) As String
        Dim oProfile As valdeNia.Profile


        On Error GoTo ERR_Renamed

        bReturnValue = PickAFile()

        If bReturnValue Then
            oFormats = New BabelSetup.Formats
            ' i is still 0 here, so the format list is built from the first picked file's detected
            ' format.
            aExportMedia = oFormats.ReturnFormats(DetectFormatInOut(aFilesArray(0, i)))

            frmExportInfo.Text = LRS(60034)
            frmExportInfo.lblExportformat.Text = LRS(60036)
            frmExportInfo.lblFilename.Text = LRS(60035)
            frmExportInfo.cmdCancel.Text = LRS(55006)

            ' Row 0 of each column is the display name. Items are added in column order, so the
            ' list's SelectedIndex is also the column index used below.
            For i = 0 To UBound(aExportMedia, 2)
                frmExportInfo.lstFormats.Items.Add((aExportMedia(0, i)))
            Next i
            frmExportInfo.ShowDialog()
            If frmExportInfo.Status Then
                sFilenameOut = frmExportInfo.txtFilename.Text
                ' Row 1 holds the format ID and row 14 the file type; only the file type is handed
                ' to the exporter.
                iFormat_ID = aExportMedia(1, frmExportInfo.lstFormats.SelectedIndex)
                iFileType = aExportMedia(14, frmExportInfo.lstFormats.SelectedIndex)
            Else
                bReturnValue = False
            End If
            frmExportInfo.Close()
        Else
            bReturnValue = False
        End If

        If bReturnValue Then
            ProgressStart(False)
            ProgressText(LRS(60003))
            ProgressPos(5)

            ' This local oProfile hides the form's loaded profile, so the import runs against a
            ' fresh Profile.
            oProfile = New valdeNia.Profile
            oBabelFiles = ImportBabel(aFilesArray, oProfile, False, False, Nothing, False)

            'Verfications before starting import etc.
            ProgressText(LRS(60004))
            ProgressPos(50)
            vb_Utils.Pause(0.5)
            ' *********************************************
            ' The Export of BabelFile to OutFilename *
            ' *********************************************
            ProgressText(LRS(60030))
            ProgressPos(60)
            'Export the collection to EDI-file
            oBabelExport = New valdeNia.BabelExport
            oBabelExport.BabelFiles = oBabelFiles
            ' The export goes to a single file named in the dialog, with format ID 0 and the type
            ' taken from row 14.
            oBabelExport.VB_Format_ID = 0
            oBabelExport.ExportFormat = iFileType
            oBabelExport.VB_MultiFiles = False
            oBabelExport.FILE_Name = sFilenameOut
            oBabelExport.VB_Version = GetVersion(False)

            oBabelExport.Export()

            oBabelExport = Nothing
            oBabelFiles = Nothing
            ProgressText(LRS(60030))
            ProgressPos(100)
            vb_Utils.Pause(0.5)
            ProgressText(LRS(60056))
            vb_Utils.Pause(1)


        End If
        ProgressStop()

        Exit Sub
' The progress display is stopped first so it is not left open over the error message and the
' support-mail question.
ERR_Renamed:
        ProgressStop()

        Call ErrorHandling(Err, "", "PelnoVik", False, False, Nothing, Nothing)
        SupportMail(aFilesArray, Err.Description)

    End Sub

    ''' <summary>
    ''' Writes a decrypted copy of a picked file, but only for the OCR, SEPA, ISO20022, SWIFT and
    ''' CREMUL file types.
    ''' </summary>
    Public Sub mnuDecrypt_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDecrypt.Click
        Dim sFilenameOut As String
        Dim bReturnValue As Boolean
        Dim iFormatID As valdeNia.BabelFiles.FileType
        Dim sFilename As String = ""
        Dim sPath As String = ""

        On Error GoTo ERR_RENAMED

        bReturnValue = PickAFile()
        ' The type is read from row 0 of the first picked file before bReturnValue is checked.
        iFormatID = aFilesArray(0, 0)

        If Not (iFormatID = valdeNia.BabelFiles.FileType.OCR Or _
                iFormatID = valdeNia.BabelFiles.FileType.SEPA Or _
                iFormatID = valdeNia.BabelFiles.FileType.ISO20022 Or _
                iFormatID = valdeNia.BabelFiles.FileType.SWIFT Or _
                iFormatID = valdeNia.BabelFiles.FileType.CREMUL) Then
            bReturnValue = False
        End If

        If bReturnValue Then
            sFilename = aFilesArray(1, 0)
            sPath = System.IO.Path.GetDirectoryName(sFilename)
            sFilename = System.IO.Path.GetFileName(sFilename)

            ' The copy goes into the same folder with a prefix; for example, "C:\In\pay.dat"
            ' becomes "C:\In\Decrypted_pay.dat".
            sFilenameOut = sPath & "\" & "Decrypted_" & sFilename
        Else
            bReturnValue = False
        End If

        If bReturnValue Then
            ' The source path is passed unchanged, and the output goes to the prefixed name beside
            ' it.
            valdeNia.bb_utils.ExportDecryptedFile(aFilesArray(1, 0), sFilenameOut, False)
        End If

        Exit Sub
ERR_RENAMED:
        ProgressStop()

        Call ErrorHandling(Err, "", "PelnoVik", False, False, Nothing, Nothing)
        SupportMail(aFilesArray, Err.Description)

    End Sub
    Public Sub Exit_Renamed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Exit_Renamed.Click
        Me.Close()
    End Sub

End Class
