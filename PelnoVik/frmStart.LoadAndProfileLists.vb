' Builds the start form's profile lists and the actions hung on them. On load it adds a
' right-click support-mail item, loads the profile setup once into the shared oProfile, fills the
' send and return list boxes from its file setups, and shows, hides, enables or disables menus and
' buttons from profile settings and license services. Selecting in one list clears the other and
' records the chosen profile id and short name in shared fields, and a double click passes the
' selected names to ImportExport. A right click records sProfileName, which the support-mail
' handler uses to find the file setup, gather its existing input and output files by wildcard and
' hand them to SendSupportMail. LoadProfile must have filled oProfile before any handler here
' reads it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports valdeNia
Imports vbLog
Imports Scripting
Partial Friend Class frmStart
    Inherits System.Windows.Forms.Form

    Public WithEvents mnuSetupCustom1 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSetupCustom2 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSetupCustom3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSetupCustom4 As System.Windows.Forms.ToolStripMenuItem


    ''' <summary>
    ''' Finds the file setup whose ShortName equals sProfileName, which the right-click handlers
    ''' set. It collects every existing file matching that setup's three input names, then the three
    ''' output names of the setup that FileSetupOut points to, and mails them under a localized
    ''' subject followed by the profile name.
    ''' </summary>
    Sub mnulstSendProfiles_SupportMail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnulstSendProfiles_SupportMail.Click
        Dim sFilename As String
        Dim aFilesArray(,) As String
        Dim iCounter As Integer
        Dim iMarkerPos1 As Integer
        Dim iMarkerPos2 As Integer
        Dim iCount As Integer
        Dim aFiles() As String

        ' Exit For leaves oFilesetup on the matching setup, and everything below reads from it.
        For Each oFilesetup In oProfile.FileSetups
            If oFilesetup.ShortName = sProfileName Then
                Exit For
            End If
        Next oFilesetup

        ' Set Inn - Use file
        ' Lag AFilesarray ;
        For iCounter = 1 To 3
            ' The three input names are tried in turn, and an empty name is skipped.
            If iCounter = 1 Then
                sFilename = oFilesetup.FileNameIn1
            ElseIf iCounter = 2 Then
                sFilename = oFilesetup.FileNameIn2
            ElseIf iCounter = 3 Then
                sFilename = oFilesetup.FileNameIn3
            End If
            If sFilename <> "" Then
                ' Reduce all filenames with %
                If sFilename.IndexOf("%") > 0 Then
                    ' When the name holds a %...% placeholder, the first pair of markers and the
                    ' text between them become *. For example, C:\in\pay%DATE%.txt becomes
                    ' C:\in\pay*.txt, so every dated variant matches.
                    iMarkerPos1 = sFilename.IndexOf("%", 0)
                    iMarkerPos2 = sFilename.IndexOf("%", iMarkerPos1 + 1)
                    sFilename = sFilename.Substring(0, iMarkerPos1) & "*" & sFilename.Substring(iMarkerPos2 + 1)
                End If
                ' Find filename
                If Dir(sFilename) <> "" Then

                    ' Dir first checks that at least one file matches. GetFiles then lists them
                    ' all by splitting the pattern into the folder and the file-name mask.
                    aFiles = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(sFilename), System.IO.Path.GetFileName(sFilename))
                    For Each sFile As String In aFiles
                        Console.WriteLine(sFile)
                        ' The array has 13 rows and one column per file, because ReDim Preserve
                        ' can only grow the last dimension. The first file creates column 0, and
                        ' after three files UBound(aFilesArray, 2) is 2.
                        If aFilesArray Is Nothing Then
                            ReDim aFilesArray(12, 0)
                        Else
                            ReDim Preserve aFilesArray(12, UBound(aFilesArray, 2) + 1)
                        End If
                        ' Row 0 is left empty and row 1 holds the full path, while the other rows
                        ' stay Nothing.
                        aFilesArray(0, UBound(aFilesArray, 2)) = ""
                        aFilesArray(1, UBound(aFilesArray, 2)) = sFile
                    Next
                End If
            End If
        Next iCounter

        ' Out - only if seperate files
        oFilesetup = oProfile.FileSetups.Item(oFilesetup.FileSetupOut)

        ' Set Out
        ' Lag AFilesarray ;

        For iCounter = 1 To 3
            ' The second pass runs the same collection over the output names and appends its
            ' columns after the input files.
            If iCounter = 1 Then
                sFilename = oFilesetup.FileNameOut1
            ElseIf iCounter = 2 Then
                sFilename = oFilesetup.FileNameOut2
            ElseIf iCounter = 3 Then
                sFilename = oFilesetup.FileNameOut3
            End If
            If sFilename <> "" Then
                ' Reduce all filenames with %
                If sFilename.IndexOf("%") > 0 Then
                    iMarkerPos1 = sFilename.IndexOf("%", 0)
                    iMarkerPos2 = sFilename.IndexOf("%", iMarkerPos1 + 1)
                    sFilename = sFilename.Substring(0, iMarkerPos1) & "*" & sFilename.Substring(iMarkerPos2 + 1)
                End If
                ' Find filename
                If Dir(sFilename) <> "" Then

                    aFiles = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(sFilename), System.IO.Path.GetFileName(sFilename))
                    For Each sFile As String In aFiles
                        Console.WriteLine(sFile)
                        If aFilesArray Is Nothing Then
                            ReDim aFilesArray(12, 0)
                        Else
                            ReDim Preserve aFilesArray(12, UBound(aFilesArray, 2) + 1)
                        End If
                        aFilesArray(0, UBound(aFilesArray, 2)) = ""
                        ' If no file matched in either pass, aFilesArray is still Nothing when it
                        ' reaches SendSupportMail.
                        aFilesArray(1, UBound(aFilesArray, 2)) = sFile
                    Next
                End If
            End If
        Next iCounter


        ' Sjekk om vi har noen filer som skal sendes;

        SendSupportMail(aFilesArray, LRS(62100) & " " & sProfileName, "")


    End Sub
    ''' <summary>
    ''' The context menu is rebuilt with a single item wired to the support-mail handler. The form
    ''' is shown before loading so the wait cursor is visible during LoadProfile. Captions and
    ''' styling are applied after the lists are filled.
    ''' </summary>
    Public Sub frmStart_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim mnuTemp As ToolStripMenuItem = New ToolStripMenuItem

        lstSendProfiles.ContextMenuStrip = Me.mnuRightClick
        Me.mnuRightClick.Items.Clear()
        ' Items.Add with a string returns a ToolStripItem, which is cast so its Click event can be
        ' handled. The instance created in the declaration is replaced.
        mnuTemp = CType(Me.mnuRightClick.Items.Add(LRS(62010)), ToolStripMenuItem)

        AddHandler mnuTemp.Click, AddressOf mnulstSendProfiles_SupportMail_Click

        Me.Show()
        If bDEBUG Then MsgBox("I frmStart, Form_Load, top", MsgBoxStyle.Information, "DEBUG")
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


        LoadProfile()
        If bDEBUG Then MsgBox("I frmStart, Form_Load, FØR FormLRSCaptions", MsgBoxStyle.Information, "DEBUG")
        FormLRSCaptions(Me)
        If bDEBUG Then MsgBox("I frmStart, Form_Load, etter FormLRSCaptions", MsgBoxStyle.Information, "DEBUG")
        FormvbStyle(Me, "dollar.jpg", 1050, 110)
        If bDEBUG Then MsgBox("I frmStart, Form_Load, etter Formvbstyle", MsgBoxStyle.Information, "DEBUG")


    End Sub
    ''' <summary>
    ''' All the setup work happens only while oProfile is Nothing, so repeated calls keep the
    ''' existing profile. Any error closes the profile connection and clears oProfile so a later
    ''' call starts over, then re-raises the error with source LoadProfile.
    ''' </summary>
    Private Sub LoadProfile()

        '/////////////////////////////////////////////////////////////////////////
        ' Name:     LoadProfile
        ' Purpose:  Loads profilesetup.
        ' Returns:    -
        ' Created:	Sep 2000
        ' Changed:	- First Release Version '1.00'
        '/////////////////////////////////////////////////////////////////////////
        Dim lLicense As Long
        Dim oLicense As valdeNia.License

        ' From here on, any runtime error jumps to Load_Error.
        On Error GoTo Load_Error

        ' nProfiles is reset on every call, even when the profile is already loaded.
        nProfiles = 0
        If oProfile Is Nothing Then

            oProfile = New valdeNia.Profile
            oProfile.Load((1))
            ' FillListboxes reads oProfile.FileSetups, so it must follow Load.
            Call FillListboxes()

            ' By default, set all customenues to invisible;
            mnuSetupCustom1Std.Visible = False
            mnuSetupCustom2Std.Visible = False
            mnuSetupCustom3Std.Visible = False
            mnuSetupCustom4Std.Visible = False
            ' Each of the four custom menus starts hidden. One becomes visible, captioned with the
            ' profile's text, only when that text is non-blank after trimming.
            If Len(Trim(oProfile.Custom1Text)) > 0 Then
                mnuSetupCustom1Std.Text = oProfile.Custom1Text
                mnuSetupCustom1Std.Visible = True
            End If
            If Len(Trim(oProfile.Custom2Text)) > 0 Then
                mnuSetupCustom2Std.Text = oProfile.Custom2Text
                mnuSetupCustom2Std.Visible = True
            End If
            If Len(Trim(oProfile.Custom3Text)) > 0 Then
                mnuSetupCustom3Std.Text = oProfile.Custom3Text
                mnuSetupCustom3Std.Visible = True
            End If
            If Len(Trim(oProfile.Custom4Text)) > 0 Then
                mnuSetupCustom4Std.Text = oProfile.Custom4Text
                mnuSetupCustom4Std.Visible = True
            End If

            ' When the profile does not allow manual matching from the ERP system, both matching
            ' entries are disabled.
            If Not oProfile.ManMatchFromERP Then
                'Manual matching not enabled, disable this window.
                frmStart.Instance.ManualMatching.Enabled = False
                frmStart.Instance.AutomaticMatching.Enabled = False
            End If

            'Disable option to print from this program, the user can do this from
            ' import under the menu View
            frmStart.Instance.PrintOmittedPayments.Enabled = False

            ' Services are found by substring in LicServicesAvailable. InStr returns 0 when a code
            ' is absent, so a non-zero result counts as present. The first branch shows
            ' cmdNewFIProfile, the second shows the two special menus, and otherwise the button is
            ' hidden.
            oLicense = New valdeNia.License
            If CInt(InStr(oLicense.LicServicesAvailable, "T")) Or CInt(InStr(oLicense.LicServicesAvailable, "DNBX")) Then
                '20.9.2011: Added the BGP-module
                cmdNewFIProfile.Visible = True 'New special FI module
            ElseIf InStr(oLicense.LicServicesAvailable, "SEB") Then
                mnuSEBISO20022.Visible = True 'New special FI module
                mnuSEBISO20022_MiscSetup.Visible = True 'New special FI module
            Else
                cmdNewFIProfile.Visible = False
            End If

            ' Because And binds tighter than Or, the support tools become visible whenever
            ' RunTime() is False, whatever the license says. Nothing here hides them.
            If CInt(InStr(oLicense.LicServicesAvailable, "S")) And (Not CInt(InStr(oLicense.LicServicesAvailable, "SEB"))) Or (Not RunTime()) Then
                mnuSupportTool.Visible = True
                _mnuSupportFIleAnalyzis.Visible = True  'Support file analyzis
                Toolbar_SupportTools.Visible = True
            End If

            ' Added 13.10.09 - If in safe mode, don't disable BB;
            If Not oProfile Is Nothing Then
                ' When the first custom text is SAFE MODE and its value is AKTIV or ACTIVE
                ' (trimmed, case-insensitive), both the lock flag and the disable flag are
                ' cleared. In every other case bDisablePelnoVik copies DisableAdminMenus, and
                ' bLockPelnoVik keeps its existing value.
                If oProfile.Custom1Text.Trim.ToUpper = "SAFE MODE" Then
                    If oProfile.Custom1Value.Trim.ToUpper = "AKTIV" Or oProfile.Custom1Value.Trim.ToUpper = "ACTIVE" Then
                        bLockPelnoVik = False
                        bDisablePelnoVik = False
                    Else
                        bDisablePelnoVik = oProfile.DisableAdminMenus
                    End If
                Else
                    bDisablePelnoVik = oProfile.DisableAdminMenus
                End If

                ' A full lock needs both the profile's LockPelnoVik and the shared bLockPelnoVik.
                ' It disables the lists and the run, setup and matching commands, then warns the
                ' user, and it takes precedence over the admin-disable branch below.
                If oProfile.LockPelnoVik = True And bLockPelnoVik = True Then
                    frmStart.Instance.lstReturnprofiles.Enabled = False
                    frmStart.Instance.lstSendProfiles.Enabled = False
                    frmStart.Instance.RenameFiles.Enabled = False
                    frmStart.Instance.mnuImportFiles.Enabled = False
                    frmStart.Instance.AutomaticMatching.Enabled = False
                    frmStart.Instance.ManualMatching.Enabled = False
                    frmStart.Instance.PrintOmittedPayments.Enabled = False
                    frmStart.Instance.ExportPayments.Enabled = False
                    frmStart.Instance.MatchingSQL.Enabled = False
                    frmStart.Instance.MatchingClients.Enabled = False
                    frmStart.Instance.MatchingManualSetup.Enabled = False
                    frmStart.Instance.ArchiveSetup.Enabled = False
                    frmStart.Instance.CleanUpDatabase.Enabled = False
                    frmStart.Instance.MatchUnlock.Enabled = False
                    frmStart.Instance.mnuSpecial.Enabled = False

                    frmStart.Instance.SetupClients.Enabled = False
                    frmStart.Instance.SetupNewProfile.Enabled = False
                    frmStart.Instance.SetupChangeProfile.Enabled = False
                    frmStart.Instance.SetupDeleteProfile.Enabled = False
                    frmStart.Instance.SetupCompanyInfo.Enabled = False
                    frmStart.Instance.SetupSequence.Enabled = False
                    frmStart.Instance.SetupClientSplit.Enabled = False
                    frmStart.Instance.SetupDocumentation.Enabled = False

                    frmStart.Instance.cmdClients.Enabled = False
                    frmStart.Instance.cmdDeleteProfile.Enabled = False
                    frmStart.Instance.cmdNewProfile.Enabled = False
                    frmStart.Instance.cmdRun.Enabled = False
                    frmStart.Instance.cmdChangeProfile.Enabled = False
                    MsgBox(LRS(15021), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, LRS(15022))
                ElseIf oProfile.DisableAdminMenus And bDisablePelnoVik = True Then
                    ' The admin-disable branch turns off import, automatic matching, printing and
                    ' the profile buttons. Export, and for one company name also import and manual
                    ' matching, stay enabled, chosen by a substring of the upper-cased
                    ' CompanyName.
                    frmStart.Instance.mnuImportFiles.Enabled = False
                    frmStart.Instance.AutomaticMatching.Enabled = False
                    frmStart.Instance.PrintOmittedPayments.Enabled = False
                    If InStr(1, UCase(oProfile.CompanyName), "QUANERIA") > 0 Then
                        frmStart.Instance.ExportPayments.Enabled = True
                    ElseIf InStr(1, UCase(oProfile.CompanyName), "ZENLATO") > 0 Then
                        ' New 13.02.2019
                        frmStart.Instance.mnuImportFiles.Enabled = True
                        frmStart.Instance.ExportPayments.Enabled = True
                        frmStart.Instance.ManualMatching.Enabled = True
                    Else
                        frmStart.Instance.ExportPayments.Enabled = False
                    End If
                    frmStart.Instance.CleanUpDatabase.Enabled = False
                    frmStart.Instance.cmdChangeProfile.Enabled = False
                    frmStart.Instance.cmdClients.Enabled = False
                    frmStart.Instance.cmdDeleteProfile.Enabled = False
                    frmStart.Instance.cmdNewProfile.Enabled = False
                    frmStart.Instance.cmdRun.Enabled = False

                End If
            End If

            ' This runs after both lock branches, so for a matching company name it re-enables
            ' documentation setup even on a locked profile.
            If InStr(1, UCase(oProfile.CompanyName), "GALRATOR") > 0 Then
                frmStart.Instance.SetupDocumentation.Enabled = True
            End If


            ' The default cursor is restored only on the first-load path. When oProfile already
            ' exists, the wait cursor set in Form_Load is not reset here.
            Me.Cursor = System.Windows.Forms.Cursors.Default
            oLicense = Nothing

        End If

        Exit Sub

Load_Error:
        If Not oProfile Is Nothing Then
            oProfile.CloseConnection()
            oProfile = Nothing
        End If
        If Not oLicense Is Nothing Then
            oLicense = Nothing
        End If
        ' Feilmelding rutine -> Error.vb
        Err.Raise(Err.Number, "LoadProfile", Err.Description)

    End Sub
    ''' <summary>
    ''' Rebuilds both lists from oProfile.FileSetups. A setup that comes from the accounting system
    ''' and whose id differs from its FileSetupOut goes to the send list, every other setup goes to
    ''' the return list, and a setup with all three input names empty goes to neither. Each item
    ''' carries ShortName as its text and FileSetup_ID as item data, which the selection handlers
    ''' read back.
    ''' </summary>
    Public Sub FillListboxes()
        Dim hKey As Integer
        Dim i As Short
        Dim sVersion As String
        Dim sItemData As String
        Dim bKeep As Boolean
        Dim sImportFormat As String
        Dim sExportFormat As String
        Dim g_bShortdatesTemp As Boolean

        lstSendProfiles.Items.Clear()
        lstReturnprofiles.Items.Clear()

        Dim j As Short
        For Each oFilesetup In oProfile.FileSetups
            j = j + 1
            ' aFilenameData is sized by j, which counts from 1, so after three setups its upper
            ' bound is 3. Names are stored at i, which counts from 0, and the slot of a skipped
            ' setup stays empty.
            ReDim Preserve aFilenameData(j)
            If oFilesetup.FromAccountingSystem = True And oFilesetup.FileSetup_ID <> oFilesetup.FileSetupOut Then
                ' OUT - check if empty filenames
                If oFilesetup.FileNameIn1 = "" And oFilesetup.FileNameIn2 = "" And oFilesetup.FileNameIn3 = "" Then
                    ' do not put out in sendprofiles
                Else
                    lstSendProfiles.Items.Add(New _MyListBoxItem(oFilesetup.ShortName, oFilesetup.FileSetup_ID))
                    aFilenameData(i) = oFilesetup.ShortName
                End If
            Else
                ' IN - check if empty filenames
                If oFilesetup.FileNameIn1 = "" And oFilesetup.FileNameIn2 = "" And oFilesetup.FileNameIn3 = "" Then
                    ' do not put in returnprofiles
                Else
                    lstReturnprofiles.Items.Add(New _MyListBoxItem(oFilesetup.ShortName, oFilesetup.FileSetup_ID))
                    aFilenameData(i) = oFilesetup.ShortName
                End If
            End If

            i = i + 1
        Next oFilesetup

        lstSendProfiles.Refresh()
        lstReturnprofiles.Refresh()

    End Sub

    ''' <summary>
    ''' A click re-enables cmdRun only when the profile does not disable admin menus, so a disabled
    ''' profile keeps Run off.
    ''' </summary>
    Private Sub lstSendProfiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSendProfiles.Click

        If Not cmdRun.Enabled Then
            If Not oProfile.DisableAdminMenus Then
                cmdRun.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' bCut prevents re-entry. Clearing the other list fires that list's SelectedIndexChanged,
    ''' which returns at once while bCut is True, so the two lists never keep clearing each other.
    ''' </summary>
    Private Sub lstSendProfiles_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstSendProfiles.SelectedIndexChanged
        Dim i As Short

        'bCut is used to avoid multiple execution
        If bCut = True Then
            Exit Sub
        End If

        bCut = True
        ' When nothing is selected (index -1), iSelectedProfile and sSelectedShortname keep their
        ' previous values.
        If lstSendProfiles.SelectedIndex > -1 Then
            iSelectedProfile = lstSendProfiles.Items.Item(lstSendProfiles.SelectedIndex).itemdata
            sSelectedShortname = lstSendProfiles.Items.Item(lstSendProfiles.SelectedIndex).itemstring
        End If
        'Unselect any selected profiles in the other list
        For i = 0 To lstReturnprofiles.Items.Count - 1
            lstReturnprofiles.SetSelected(i, False)
        Next i
        bCut = False

    End Sub

    ''' <summary>
    ''' The right-clicked item is selected before Text is read, so sProfileName names that profile.
    ''' A click on empty space keeps the previous selection and uses its name, and the shared
    ''' context menu then opens at the pointer.
    ''' </summary>
    Private Sub lstSendProfiles_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstSendProfiles.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim i As Integer
                i = lstSendProfiles.IndexFromPoint(e.X, e.Y)
                If Not i = ListBox.NoMatches Then
                    lstSendProfiles.SelectedIndex = i
                End If
            End If
            sProfileName = lstSendProfiles.Text

            mnuRightClick.Show(Control.MousePosition)
        End If

    End Sub
    ''' <summary>
    ''' Mirrors the send-list handler; both lists share mnuRightClick, whose support-mail item reads
    ''' sProfileName.
    ''' </summary>
    Private Sub lstReturnprofiles_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstReturnprofiles.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then

            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim i As Integer
                i = lstReturnprofiles.IndexFromPoint(e.X, e.Y)
                If Not i = ListBox.NoMatches Then
                    lstReturnprofiles.SelectedIndex = i
                End If
            End If
            sProfileName = lstReturnprofiles.Text

            mnuRightClick.Show(Control.MousePosition)

        End If
    End Sub

    ''' <summary>
    ''' Uses the same rule as the send-list click: Run is re-enabled only when admin menus are not
    ''' disabled.
    ''' </summary>
    Private Sub lstReturnprofiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstReturnprofiles.Click


        If Not cmdRun.Enabled Then
            If Not oProfile.DisableAdminMenus Then
                cmdRun.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the send-list selection handler and uses the same bCut guard, clearing the send list
    ''' instead.
    ''' </summary>
    Private Sub lstReturnProfiles_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstReturnprofiles.SelectedIndexChanged
        Dim i As Short

        'bCut is used to avoid multiple execution
        If bCut = True Then
            Exit Sub
        End If

        bCut = True
        If lstReturnprofiles.SelectedIndex > -1 Then
            iSelectedProfile = lstReturnprofiles.Items.Item(lstReturnprofiles.SelectedIndex).itemdata
            sSelectedShortname = lstReturnprofiles.Items.Item(lstReturnprofiles.SelectedIndex).itemstring
        End If
        'Unselect any selected profiles in the other list
        For i = 0 To lstSendProfiles.Items.Count - 1
            lstSendProfiles.SetSelected(i, False)
        Next i
        bCut = False


    End Sub

    ''' <summary>
    ''' Runs only when admin menus are not disabled. The Boolean returned by ImportExport is kept in
    ''' bVoid and not used.
    ''' </summary>
    Private Sub lstSendProfiles_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstSendProfiles.DoubleClick
        Dim i As Short
        Dim iCounter As Short
        Dim aSelectedProfile() As String
        Dim bCRFileFound As Boolean
        Dim bVoid As Boolean

        If Not oProfile.DisableAdminMenus Then

            iCounter = 0
            ' Selected names are collected into an array; with nothing selected nothing is run.
            For i = 0 To lstSendProfiles.Items.Count - 1
                If lstSendProfiles.GetSelected(i) Then
                    ' The array grows by one slot per selected item, so its length equals iCounter
                    ' when ImportExport is called.
                    ReDim Preserve aSelectedProfile(iCounter)
                    aSelectedProfile(iCounter) = lstSendProfiles.Items.Item(lstSendProfiles.SelectedIndex).itemstring
                    iCounter = iCounter + 1
                End If
            Next i
            If iCounter > 0 Then bVoid = ImportExport(aSelectedProfile, oProfile, 1, True, True, Nothing, False, False, False, Me, "", False, True, True)

        End If
    End Sub
    ''' <summary>
    ''' Mirrors the send-list double click for the return list, under the same admin-menu condition.
    ''' </summary>
    Private Sub lstReturnprofiles_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstReturnprofiles.DoubleClick
        Dim i As Short
        Dim iCounter As Short
        Dim aSelectedProfile() As String
        Dim bCRFileFound As Boolean
        Dim bVoid As Boolean

        If Not oProfile.DisableAdminMenus Then

            iCounter = 0
            For i = 0 To lstReturnprofiles.Items.Count - 1
                If lstReturnprofiles.GetSelected(i) Then
                    ReDim Preserve aSelectedProfile(iCounter)
                    aSelectedProfile(iCounter) = lstReturnprofiles.Items.Item(lstReturnprofiles.SelectedIndex).itemstring
                    iCounter = iCounter + 1
                End If
            Next i
            If iCounter > 0 Then bVoid = ImportExport(aSelectedProfile, oProfile, 1, True, True, Nothing, False, False, False, Me, "", False, True, True)

        End If
    End Sub

    ''' <summary>
    ''' Asks a localized yes/no question, and only on Yes calls SendSupportMail with sMsg and no
    ''' third argument text.
    ''' </summary>
    Public Sub SupportMail(ByRef aF As String(,), Optional ByVal sMsg As String = "")
        Dim bMailSentOK As Boolean
        Dim nRet As Integer

        nRet = MsgBox(LRS(60070), MsgBoxStyle.Question + MsgBoxStyle.YesNo, LRS(60040)) 'Meldingen vil bli sendt til support
        If nRet = MsgBoxResult.Yes Then
            SendSupportMail(aFilesArray, sMsg, "")
        End If

    End Sub
    ''' <summary>
    ''' When RunTime() is False, it opens the support-mail form modally with localized labels and
    ''' the current profile. Otherwise it sends the given file array and message straight through
    ''' SendSupportMail without a form.
    ''' </summary>
    Public Sub HelpSupportmail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs, Optional ByVal aFilesArray(,) As String = Nothing, Optional ByVal sMsg As String = "") Handles HelpSupportmail.Click

        If Not RunTime() Then
            Dim frmSendSupportMailNew As frmSupportMail_New
            frmSendSupportMailNew = New frmSupportMail_New
            frmSendSupportMailNew.lblComments.Text = LRS(61001)
            frmSendSupportMailNew.lblName.Text = LRS(61002)
            frmSendSupportMailNew.lblPhone.Text = LRS(61003)

            frmSendSupportMailNew.lblSendProfiles.Text = LRS(60001)
            frmSendSupportMailNew.lblPhone.Text = LRS(60002)
            ' The profile is handed over before the form's own FillListboxes call and before
            ' ShowDialog.
            frmSendSupportMailNew.oProfile = oProfile
            frmSendSupportMailNew.FillListboxes()
            frmSendSupportMailNew.ShowDialog()
        Else
            SendSupportMail(aFilesArray, sMsg, "")
        End If

    End Sub
    ''' <summary>
    ''' When PickAFile returns True, it imports the form-level aFilesArray into BabelFiles under a
    ''' progress window and opens a viewer on the result. Every exit path calls ProgressStop, so the
    ''' progress window closes whether the import succeeds or throws.
    ''' </summary>
    Public Sub View_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles View.Click
        Dim bReturnValue As Boolean
        Dim oBabelFile As BabelFiles
        ' Open 1 file and display it;

        Try
            bReturnValue = PickAFile()
            If bReturnValue Then
                ProgressStart(False)
                ProgressText(LRS(62032))
                ProgressPos(5)

                oBabelFile = ImportBabel(aFilesArray, oProfile, False, False, Nothing, False)

                ' These progress texts and positions are set after the import has already
                ' returned, with a half-second pause between them.
                ProgressText(LRS(60004)) 'Initiating. . .
                ProgressPos(50)
                Pause(0.5)

                ProgressText(LRS(60005)) ' Matching payments
                ProgressPos(60)
                ProgressPos(90)

                'VisImportfil oViser display
                Dim objbbViewer As bbViewer
                objbbViewer = New bbViewer
                objbbViewer.BabelFiles = oBabelFile
                ' Show is non-modal, so ProgressStop runs at once while the viewer stays open.
                objbbViewer.Show()

                ProgressStop()

            End If
        Catch ex As valdeNia.Payment.PaymentException
            ProgressStop()
            ' A PaymentException goes to the payment error handler together with the files that
            ' were being imported. Any other exception is logged through ErrorHandling and then
            ' offered as a support mail carrying the error text.
            ExPaymentErrorHandling(ex, "PelnoVik", False, False, Nothing, aFilesArray)

        Catch ex As System.Exception
            ProgressStop()
            ErrorHandling(Err, Err.Description, "PelnoVik", False, False, Nothing, Nothing)
            SupportMail(aFilesArray, Err.Description)
        End Try

    End Sub

End Class
