' Handles start-form actions: picking input files, choosing the database, editing four custom
' profile values, running a matching query and a statistics report, writing the imported payment
' hierarchy to a text file, and creating a desktop shortcut. Picked files go into the shared array
' aFilesArray, one column per file with thirteen rows of per-file settings. The custom-value and
' query handlers read and write the shared profile oProfile, which SelectDatabase_Click replaces
' with a freshly loaded one before refilling the list boxes. WriteCollections walks files,
' batches, payments, invoices and free texts depth first and writes one property per line in a
' fixed order.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices

Partial Friend Class frmStart
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when the picker gave back at least one file and no picked file was
    ''' detected as format "0". The first such file ends the loop at once and returns False, so
    ''' aFilesArray is left with columns only up to that file.
    ''' </summary>
    Public Function PickAFile() As Boolean

        Dim i As Short
        Dim sFiles() As String
        Dim eFileType As valdeNia.BabelFiles.FileType

        ' With nothing picked yet the picker gets an empty string. Otherwise it is handed the path
        ' of the first previously picked file, taken from row 1, column 0.
        If Array_IsEmpty(aFilesArray) Then
			sFiles = Filenamepicker(dlgFileNameOpen, True, "", "", "")
		Else
			sFiles = Filenamepicker(dlgFileNameOpen, True, "", aFilesArray(1, 0), "")
		End If

		If Not Array_IsEmpty(sFiles) Then
			' Set as soon as the picker returns anything, even if a file later in the loop ends
			' the pick with False.
			bFilesPicked = True
			
			For i = 0 To UBound(sFiles)
				' Under Preserve only the last dimension may change, so rows 0 to 12 stay fixed
				' and one column is added per file. After a full pass the array has exactly one
				' column per picked file, and any extra columns left from an earlier, longer pick
				' are dropped.
				ReDim Preserve aFilesArray(12, i)
				' Str puts a leading space before non-negative numbers and Trim removes it. A
				' detected format of 0 is therefore stored as the text "0" that the check below
				' compares against.
				aFilesArray(0, i) = Trim(Str(DetectFileFormat(sFiles(i), True, "")))
				aFilesArray(1, i) = sFiles(i)
                aFilesArray(2, i) = "" 'Account #.
                aFilesArray(3, i) = 0 ' Count records
                aFilesArray(4, i) = 1 ' from record
                aFilesArray(5, i) = 0 'Count this session
                aFilesArray(6, i) = ""
                aFilesArray(7, i) = "" ' Version 
                aFilesArray(8, i) = ""
                aFilesArray(9, i) = 0 ' Sum amount
                aFilesArray(10, i) = "" 'Exportfilename
                aFilesArray(11, i) = ""
                aFilesArray(12, i) = ""
				' Both bounds are exclusive: 501 and 999 get a version lookup, while 500 and 1000
				' do not. Row 0 holds text, so it is converted with CDbl before comparing.
				If CDbl(aFilesArray(0, i)) > 500 And CDbl(aFilesArray(0, i)) < 1000 Then
					' Acceptgiro, BanaPS or OCR
					eFileType = CInt(aFilesArray(0, i))
					aFilesArray(7, i) = DetectVersion(eFileType, sFiles(i))
				End If
                ' The comparison is on the stored text, not on a number.
                If aFilesArray(0, i) = "0" Then
                    'Cancel.
                    PickAFile = False
                    Exit Function
                Else
                    PickAFile = True
                End If
            Next i
        Else
            PickafilE = False
        End If

    End Function
    ''' <summary>
    ''' The order of steps matters. The database path is resolved first, then a new profile is
    ''' loaded with id 1, and only then are the list boxes refilled, so they show the newly selected
    ''' database's profile. The caption combines a text from LRS, the license name and the database
    ''' path.
    ''' </summary>
    Private Sub SelectDatabase_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SelectDatabase.Click
        Dim sDB As String
        sDB = ""

        sDB = BB_DatabasePathInitiate(bDEBUG, 0)

        oProfile = New valdeNia.Profile()

        oProfile.Load(1, False)

        Dim oLicense As valdeNia.License
        oLicense = New valdeNia.License

        Me.Text = "PelnoVik " & LRS(62013, Nothing, Nothing, Nothing) & ": " & oLicense.LicName & " Database: " & sDB

        ' The license object is needed only to read LicName for the caption, so it is released
        ' straight away.
        oLicense = Nothing

        Call FillListboxes()
    End Sub

    ''' <summary>
    ''' When the profile's Custom1Text equals the literal checked here, this menu runs the
    ''' statistics report instead of the edit dialog.
    ''' </summary>
    Public Sub mnuSetupCustom1Std_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSetupCustom1Std.Click
        If oProfile.Custom1Text = "Statistikk" Then
            Call BB_Statistics()
        Else
            ' Alternative text-box
            frmCustom1.lblCustom.Text = oProfile.Custom1Text
            ' The dialog is filled with the trimmed value, and the whole value is selected, so
            ' typing replaces it.
            frmCustom1.txtCustom.Text = Trim(oProfile.Custom1Value)
            frmCustom1.Text = Trim(oProfile.Custom1Text)
            frmCustom1.txtCustom.SelectionStart = 0
            frmCustom1.txtCustom.SelectionLength = Len(Trim(oProfile.Custom1Value))
            frmCustom1.cmdCancel.Text = LRS(55006, Nothing, Nothing, Nothing)

            frmCustom1.ShowDialog()
            ' The value is stored only when the dialog's bSave flag is set. The status is marked
            ' changed before Save(1), the same order the other three custom handlers use.
            If frmCustom1.bSave Then
                oProfile.Custom1Value = frmCustom1.txtCustom.Text
                oProfile.Status = valdeNia.Profile.CollectionStatus.bbChanged
                oProfile.Save(1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works like the Custom1 handler for the second custom field, with no report branch. The
    ''' edited text is stored untrimmed even though the dialog showed a trimmed value.
    ''' </summary>
    Public Sub mnuSetupCustom2Std_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSetupCustom2Std.Click
        ' Alternative text-box
        frmCustom2.lblCustom.Text = oProfile.Custom2Text
        frmCustom2.txtCustom.Text = Trim(oProfile.Custom2Value)
        frmCustom2.Text = Trim(oProfile.Custom2Text)
        frmCustom2.txtCustom.SelectionStart = 0
        frmCustom2.txtCustom.SelectionLength = Len(Trim(oProfile.Custom2Value))
        frmCustom2.cmdCancel.Text = LRS(55006, Nothing, Nothing, Nothing)

        frmCustom2.ShowDialog()
        If frmCustom2.bSave Then
            oProfile.Custom2Value = frmCustom2.txtCustom.Text
            oProfile.Status = valdeNia.Profile.CollectionStatus.bbChanged
            oProfile.Save(1)
        End If
    End Sub

    ''' <summary>
    ''' Same edit-and-save sequence for the third custom field of the shared profile.
    ''' </summary>
    Public Sub mnuSetupCustom3Std_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSetupCustom3Std.Click
        ' Alternative text-box
        frmCustom3.lblCustom.Text = oProfile.Custom3Text
        frmCustom3.txtCustom.Text = Trim(oProfile.Custom3Value)
        frmCustom3.Text = Trim(oProfile.Custom3Text)
        frmCustom3.txtCustom.SelectionStart = 0
        frmCustom3.txtCustom.SelectionLength = Len(Trim(oProfile.Custom3Value))
        frmCustom3.cmdCancel.Text = LRS(55006, Nothing, Nothing, Nothing)

        frmCustom3.ShowDialog()
        If frmCustom3.bSave Then
            oProfile.Custom3Value = frmCustom3.txtCustom.Text
            oProfile.Status = valdeNia.Profile.CollectionStatus.bbChanged
            oProfile.Save(1)
        End If
    End Sub

    ''' <summary>
    ''' Same edit-and-save sequence for the fourth custom field. Cancelling leaves the profile
    ''' unchanged and unsaved.
    ''' </summary>
    Public Sub mnuSetupCustom4Std_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSetupCustom4Std.Click
        ' Alternative text-box
        frmCustom4.lblCustom.Text = oProfile.Custom4Text
        frmCustom4.txtCustom.Text = Trim(oProfile.Custom4Value)
        frmCustom4.Text = Trim(oProfile.Custom4Text)
        frmCustom4.txtCustom.SelectionStart = 0
        frmCustom4.txtCustom.SelectionLength = Len(Trim(oProfile.Custom4Value))
        frmCustom4.cmdCancel.Text = LRS(55006, Nothing, Nothing, Nothing)

        frmCustom4.ShowDialog()
        If frmCustom4.bSave Then
            oProfile.Custom4Value = frmCustom4.txtCustom.Text
            oProfile.Status = valdeNia.Profile.CollectionStatus.bbChanged
            oProfile.Save(1)
        End If
    End Sub

    ''' <summary>
    ''' The query setup works on the shared profile itself. On success the profile is saved and then
    ''' reloaded from id 1. On failure it is only reloaded, without saving first.
    ''' </summary>
    Public Sub MatchingSQL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MatchingSQL.Click
        Dim oQuery As New BabelSetup.Query
        Dim bOK As Boolean
        oQuery.Profile = oProfile
        bOK = oQuery.Start()
        If bOK Then
            oProfile.Save(1)
            oProfile.Load(1, False)
        Else
            oProfile.Load(1, False)
        End If

    End Sub

    ''' <summary>
    ''' Sets up report 952 for on-screen preview only: no printing, no printer prompt, no e-mail and
    ''' no export file. It reads from the database without saving first, and the wait cursor is
    ''' shown while RunReport runs.
    ''' </summary>
    Private Sub BB_Statistics()

        Dim oReport As New valdeNia.BabelReport
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        oReport.ReportNumber = 952
        oReport.Heading = "Statistikk posteringer"
        oReport.Preview = True
        oReport.ToPrint = False
        oReport.AskForPrinter = False
        oReport.ToEmail = False
        oReport.ExportType = ""
        oReport.ExportFilename = ""
        oReport.ReportOnDatabase = True
        oReport.SavebeforeReport = False
        oReport.PrinterName = ""
        oReport.UseLongDate = False

        oReport.Special = ""

        oReport.RunReport()
        System.Windows.Forms.Cursor.Current = Cursors.Default
        oReport = Nothing
    End Sub
    ''' <summary>
    ''' Returns True if iId is already listed in aFilesetupsHandled. It also returns True if the
    ''' filesetup with id iId has all three input file names empty, so both cases count as found.
    ''' That emptiness test does not use iCounter, so it decides the result at the first element
    ''' that differs from iId. A zero-length array skips the loop and returns False.
    ''' </summary>
    Private Function FoundInFilesetupArray(ByRef oFilesetups As valdeNia.FileSetups, ByRef aFilesetupsHandled() As Short, ByRef iId As Short) As Boolean
        Dim iCounter As Short

        ' Run through vector to see if id has been run already
        For iCounter = 0 To UBound(aFilesetupsHandled)
            If aFilesetupsHandled(iCounter) = iId Then
                FoundInFilesetupArray = True
                Exit For
            Else
                'The filesetup have to be in the collection
                If EmptyString(oFilesetups.Item(iId).FileNameIn1) And EmptyString(oFilesetups.Item(iId).FileNameIn2) And EmptyString(oFilesetups.Item(iId).FileNameIn3) Then
                    FoundInFilesetupArray = True
                    Exit For
                End If
            End If
        Next iCounter
    End Function
    ''' <summary>
    ''' A linear scan that stops at the first match. The function's default value, False, is
    ''' returned when no element equals iId.
    ''' </summary>
    Private Function FoundInClientArray(ByRef aClientsHandled() As Short, ByRef iId As Short) As Boolean
        Dim iCounter As Short

        ' Run through vector to see if id has been run already
        For iCounter = 0 To UBound(aClientsHandled)
            If aClientsHandled(iCounter) = iId Then
                FoundInClientArray = True
                Exit For
            End If
        Next iCounter
    End Function
    ''' <summary>
    ''' Returns True once every object has been written. On any error the stream is closed and a new
    ''' error is raised, so the caller never gets False.
    ''' </summary>
    Private Function WriteCollections(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef sFilename As String) As Boolean
        Dim fs As Scripting.FileSystemObject
        Dim oTxtS As Scripting.TextStream
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext

        On Error GoTo ErrorHandler

        fs = New Scripting.FileSystemObject

        ' ForWriting with Create set truncates an existing file or creates a new one.
        ' TristateFalse opens it in ASCII mode.
        oTxtS = fs.OpenTextFile(Filename:=sFilename, Mode:=Scripting.IOMode.ForWriting, Create:=True, Format:=Scripting.Tristate.TristateFalse)

        ' Layout per file: 16 file lines, then each batch's 14 lines followed by its payments.
        ' Each payment has 70 lines followed by its invoices at 17 lines each, and each invoice is
        ' followed by qualifier/text pairs for its free texts. No counts or separators are
        ' written, so the number of children at each level cannot be read back from the file
        ' itself.
        For Each oBabelFile In oBabelFiles
            With oBabelFile
                oTxtS.WriteLine((.FilenameIn))
                oTxtS.WriteLine((.File_id))
                oTxtS.WriteLine((.IDENT_Sender))
                oTxtS.WriteLine((.IDENT_Receiver))
                ' Str always uses a period as the decimal separator and adds a leading space for
                ' non-negative values. Fields passed without Str are converted implicitly under
                ' Option Strict Off, which follows the current culture.
                oTxtS.WriteLine(Str(.MON_TransferredAmount))
                oTxtS.WriteLine(Str(.MON_InvoiceAmount))
                oTxtS.WriteLine(Str(.No_Of_Transactions))
                oTxtS.WriteLine((.DATE_Production))
                oTxtS.WriteLine(Str(.ImportFormat))
                oTxtS.WriteLine((.RejectsExists))
                oTxtS.WriteLine((.FileFromBank))
                oTxtS.WriteLine((.Version))
                oTxtS.WriteLine((.EDI_MessageNo))
                oTxtS.WriteLine(Str(.Index))
                oTxtS.WriteLine(Str(.BankByCode))
                oTxtS.WriteLine((.StatusCode))
            End With
            ' Batch lines follow directly after their file's 16 lines. A file with no batches is
            ' followed straight away by the next file's name.
            For Each oBatch In oBabelFile.Batches
                With oBatch
                    oTxtS.WriteLine(Str(.SequenceNoStart))
                    oTxtS.WriteLine(Str(.SequenceNoEnd))
                    oTxtS.WriteLine((.StatusCode))
                    oTxtS.WriteLine((.Version))
                    oTxtS.WriteLine((.OperatorID))
                    oTxtS.WriteLine((.FormatType))
                    oTxtS.WriteLine((.I_EnterpriseNo))
                    oTxtS.WriteLine((.I_Branch))
                    oTxtS.WriteLine((.DATE_Production))
                    oTxtS.WriteLine((.REF_Own))
                    oTxtS.WriteLine((.REF_Bank))
                    oTxtS.WriteLine(Str(.MON_TransferredAmount))
                    oTxtS.WriteLine(Str(.MON_InvoiceAmount))
                    oTxtS.WriteLine(Str(.ImportFormat))
                End With
                For Each oPayment In oBatch.Payments
                    With oPayment
                        oTxtS.WriteLine((.StatusCode))
                        oTxtS.WriteLine((.Cancel))
                        oTxtS.WriteLine((.DATE_Payment))
                        oTxtS.WriteLine(Str(.MON_TransferredAmount))
                        oTxtS.WriteLine((.MON_TransferCurrency))
                        oTxtS.WriteLine((.REF_Own))
                        oTxtS.WriteLine((.REF_Bank1))
                        oTxtS.WriteLine((.REF_Bank2))
                        oTxtS.WriteLine((.E_Account))
                        oTxtS.WriteLine((.E_AccountPrefix))
                        oTxtS.WriteLine((.E_AccountSuffix))
                        oTxtS.WriteLine((.E_Name))
                        oTxtS.WriteLine((.E_Adr1))
                        oTxtS.WriteLine((.E_Adr2))
                        oTxtS.WriteLine((.E_Adr3))
                        oTxtS.WriteLine((.E_Zip))
                        oTxtS.WriteLine((.E_City))
                        oTxtS.WriteLine((.E_CountryCode))
                        oTxtS.WriteLine((.DATE_Value))
                        oTxtS.WriteLine((.Priority))
                        oTxtS.WriteLine((.I_Client))
                        oTxtS.WriteLine((.Text_E_Statement))
                        oTxtS.WriteLine((.Text_I_Statement))
                        oTxtS.WriteLine(Str(.Cheque))
                        oTxtS.WriteLine((.ToOwnAccount))
                        oTxtS.WriteLine((.PayCode))
                        oTxtS.WriteLine((.PayType))
                        oTxtS.WriteLine((.I_Account))
                        oTxtS.WriteLine((.I_Name))
                        oTxtS.WriteLine((.I_Adr1))
                        oTxtS.WriteLine((.I_Adr2))
                        oTxtS.WriteLine((.I_Adr3))
                        oTxtS.WriteLine((.I_Zip))
                        oTxtS.WriteLine((.I_City))
                        oTxtS.WriteLine((.I_CountryCode))
                        oTxtS.WriteLine((.Structured))
                        oTxtS.WriteLine((.VB_ClientNo))
                        oTxtS.WriteLine(Str(.MON_LocalAmount))
                        oTxtS.WriteLine((.MON_LocalCurrency))
                        oTxtS.WriteLine(Str(.MON_AccountAmount))
                        oTxtS.WriteLine((.MON_AccountCurrency))
                        oTxtS.WriteLine(Str(.MON_InvoiceAmount))
                        oTxtS.WriteLine((.MON_InvoiceCurrency))
                        oTxtS.WriteLine(Str(.MON_EuroAmount))
                        oTxtS.WriteLine(Str(.MON_AccountExchRate))
                        oTxtS.WriteLine(Str(.MON_LocalExchRate))
                        oTxtS.WriteLine(Str(.MON_EuroExchRate))
                        oTxtS.WriteLine(Str(.MON_ChargesAmount))
                        oTxtS.WriteLine((.MON_ChargesCurrency))
                        oTxtS.WriteLine((.MON_ChargeMeDomestic))
                        oTxtS.WriteLine((.MON_ChargeMeAbroad))
                        oTxtS.WriteLine(Str(.ERA_ExchRateAgreed))
                        oTxtS.WriteLine((.ERA_DealMadeWith))
                        oTxtS.WriteLine(Str(.FRW_ForwardContractRate))
                        oTxtS.WriteLine((.FRW_ForwardContractNo))
                        oTxtS.WriteLine((.NOTI_NotificationMessageToBank))
                        oTxtS.WriteLine((.NOTI_NotificationType))
                        oTxtS.WriteLine(Str(.NOTI_NotificationParty))
                        oTxtS.WriteLine((.NOTI_NotificationAttention))
                        oTxtS.WriteLine((.NOTI_NotificationIdent))
                        oTxtS.WriteLine((.BANK_SWIFTCode))
                        oTxtS.WriteLine((.BANK_BranchNo))
                        oTxtS.WriteLine((.BANK_Name))
                        oTxtS.WriteLine((.BANK_Adr1))
                        oTxtS.WriteLine((.BANK_Adr2))
                        oTxtS.WriteLine((.BANK_Adr3))
                        oTxtS.WriteLine((.BANK_CountryCode))
                        oTxtS.WriteLine((.BANK_SWIFTCodeCorrBank))
                        oTxtS.WriteLine(Str(.ImportFormat))
                        oTxtS.WriteLine((.Exported))
                    End With
                    ' Invoice blocks come right after the 70 payment lines, with nothing marking
                    ' where one payment's invoices end.
                    For Each oInvoice In oPayment.Invoices
                        With oInvoice
                            oTxtS.WriteLine((.StatusCode))
                            oTxtS.WriteLine((.Cancel))
                            oTxtS.WriteLine(Str(.MON_InvoiceAmount))
                            oTxtS.WriteLine(Str(.MON_TransferredAmount))
                            oTxtS.WriteLine(Str(.MON_AccountAmount))
                            oTxtS.WriteLine(Str(.MON_LocalAmount))
                            oTxtS.WriteLine((.REF_Own))
                            oTxtS.WriteLine((.REF_Bank))
                            oTxtS.WriteLine((.InvoiceNo))
                            oTxtS.WriteLine((.CustomerNo))
                            oTxtS.WriteLine((.Unique_Id))
                            oTxtS.WriteLine((.STATEBANK_Code))
                            oTxtS.WriteLine((.STATEBANK_Text))
                            oTxtS.WriteLine((.STATEBANK_DATE))
                            oTxtS.WriteLine((.MATCH_Original))
                            oTxtS.WriteLine((.MATCH_Final))
                            oTxtS.WriteLine((.MATCH_Matched))
                        End With
                        For Each oFreetext In oInvoice.Freetexts
                            ' The qualifier goes through Str, so non-negative values are written
                            ' with a leading space, while the free text itself is written as it
                            ' stands.
                            oTxtS.WriteLine(Str((oFreetext.Qualifier)))
                            oTxtS.WriteLine(oFreetext.Text)
                        Next oFreetext
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile
        ' The stream is closed before returning so the written lines are flushed and the file is
        ' released.
        If Not oTxtS Is Nothing Then
            oTxtS.Close()
            oTxtS = Nothing
        End If
        If Not fs Is Nothing Then
            fs = Nothing
        End If

        WriteCollections = True
        Exit Function

ErrorHandler:
        If Not oTxtS Is Nothing Then
            oTxtS.Close()
            oTxtS = Nothing
        End If
        If Not fs Is Nothing Then
            fs = Nothing
        End If
        ' Only the description of the original error survives. Callers see number 12345 with
        ' source "Test".
        Err.Raise(12345, "Test", Err.Description)

    End Function

    ''' <summary>
    ''' Stores b in the form field bLockPelnoVik. The function's own result is never assigned, so it
    ''' returns False.
    ''' </summary>
    Friend Function SetLockPelnoVik(ByRef b As Boolean) As Boolean
        bLockPelnoVik = b
    End Function

    ''' <summary>
    ''' Creates "&lt;sApplication&gt; &lt;sName&gt;.lnk" on the user's desktop. It starts the
    ''' running executable in a normal window (WindowStyle 1), with sName as its argument and the
    ''' startup folder as working directory. For example, sApplication "PelnoVik" and sName "Daily"
    ''' give "PelnoVik Daily.lnk", which runs the program with the argument "Daily". Returns 1 on
    ''' success, or -1 if any step throws.
    ''' </summary>
    Friend Function CreateShortcut(ByRef sName As String, ByRef sApplication As String) As Integer
        Dim lError As Integer = 1
        Dim sCreateShortcut As String
        Dim oWoShell As Object
        Dim oLink As IWshRuntimeLibrary.IWshShortcut
        Dim sDesktop As String
        Dim sExecutablePath As String
        Dim sStartUpPath As String

        sCreateShortcut = sApplication & " " & sName
        sDesktop = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
        sExecutablePath = System.Windows.Forms.Application.ExecutablePath
        sStartUpPath = System.Windows.Forms.Application.StartupPath
        Try
            If Not System.IO.Directory.Exists(sDesktop) Then
                ' If the user declines, the method still goes on and creates the shortcut in that
                ' folder.
                If MsgBox(sDesktop & " does not exist." & " Do you wish to create it?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = DialogResult.Yes Then
                    System.IO.Directory.CreateDirectory(sDesktop)
                End If
            End If
            ' WScript.Shell is created late-bound through COM. The returned shortcut object is
            ' assigned to the typed IWshShortcut variable under Option Strict Off.
            oWoShell = CreateObject("WScript.Shell")
            oLink = oWoShell.CreateShortcut(sDesktop & "\" & sCreateShortcut & ".lnk")
            oLink.TargetPath = sExecutablePath
            oLink.Arguments = sName
            oLink.WindowStyle = 1
            oLink.Description = sCreateShortcut
            oLink.WorkingDirectory = sStartUpPath
            oLink.Save()
        Catch ex As Exception
            lError = -1
        End Try
        Return lError
    End Function

    ''' <summary>
    ''' Runs the file analysis in PreProcessFiles.Analyze from the support menu. This form passes it
    ''' no arguments.
    ''' </summary>
    Private Sub _mnuSupportFIleAnalyzis_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _mnuSupportFIleAnalyzis.Click

        Dim oAnalyzis As PreProcessFiles
        oAnalyzis = New PreProcessFiles
        oAnalyzis.Analyze()

    End Sub

    Private Sub XLedgerTest()

    End Sub

End Class
