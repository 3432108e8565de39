' Gathers the files of a backup folder into a two-dimensional array and shows them in a grid
' dialog. The row the user picks is copied back to its target. The dialog can be reopened again
' and again to mail the ticked files. BackupPath, SetMode and Profile must be set before Show,
' which reads them to filter the files and resolve targets; ReturnValue gives the outcome
' afterwards. eMailBackup reads the mail settings from Company row 1 and sends the database copy,
' the license file and the ticked backups. Option Compare Text makes = and Like ignore case, so
' "database" mode and "XPROFILE_" names also match.
Option Compare Text

<Runtime.InteropServices.ProgId("BackupView_NET.BackupView")>  Public Class BackupView
    Private sBackUpPath As String
    Private oProfile As Profile
    Private iReturn As Short
    Private sPickedFile As String
    Private eImportFormat As BabelFiles.FileType
    ''' <summary>
    ''' Files run along the second dimension, because ReDim Preserve can only grow the last one.
    ''' Column 0 holds the tick flag "TRUE"/"FALSE", 1 the date, 2 the time, 3 and 4 the third and
    ''' fourth name parts, 5 the format id, 6 the file name and 7 the full path.
    ''' </summary>
    Private aFileArray(,) As Object
    Private iElementNo As String
    Private sMode As String

    Public WriteOnly Property BackupPath() As String
        Set(ByVal Value As String)
            sBackUpPath = Value
        End Set
    End Property

    Public WriteOnly Property SetMode() As String
        Set(ByVal Value As String)
            sMode = Value
        End Set
    End Property

    Public WriteOnly Property Profile() As Profile
        Set(ByVal Value As Profile)
            oProfile = Value
        End Set
    End Property

    Public ReadOnly Property ReturnValue() As Short
        Get
            ReturnValue = iReturn
        End Get
    End Property

    ''' <summary>
    ''' Lists the backups of the backup path in frmBackupView: in DATABASE mode the copies of the
    ''' database (xprofile_<n>), else the backed-up files (yyyymmdd_hhmm_<setup><I/O>..._<client>_<name>).
    ''' Copy puts the chosen one back: the database copy over the database, a file into the folder
    ''' of its file setup's file names. eMail mails the ticked ones. ReturnValue: -1 no backups, 0
    ''' nothing copied, 1 copied.
    ''' </summary>
    Public Sub Show()
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.File
        Dim frm As frmBackupView
        Dim sParts() As String
        Dim sTarget As String
        Dim i As Integer
        Dim j As Integer

        iReturn = -1
        aFileArray = Nothing
        ' A missing folder leaves ReturnValue at -1 and the array empty.
        If Not oFs.FolderExists(sBackUpPath) Then Exit Sub
        i = -1
        For Each oFile In oFs.GetFolder(sBackUpPath).Files
            ' In DATABASE mode only names beginning with xprofile_ are taken; in any other mode
            ' every file is.
            If sMode <> "DATABASE" Or oFile.Name Like "xprofile_*" Then
                i = i + 1
                ReDim Preserve aFileArray(7, i)
                aFileArray(0, i) = "FALSE"
                ' The date and time come from the file's modification time by default. They are
                ' overwritten when the name follows the backup pattern.
                aFileArray(1, i) = Format(oFile.DateLastModified, "yyyyMMdd")
                aFileArray(2, i) = Format(oFile.DateLastModified, "HHmm")
                aFileArray(3, i) = ""
                aFileArray(4, i) = ""
                aFileArray(5, i) = -1 ' shown as text
                aFileArray(6, i) = oFile.Name
                aFileArray(7, i) = oFile.Path
                ' A limit of 5 keeps any further underscores in the last part. For example,
                ' "11112233_0930_2I_c7_pay_file.txt" splits into "11112233", "0930", "2I", "c7"
                ' and "pay_file.txt".
                sParts = Split(oFile.Name, "_", 5)
                ' Names that do not give exactly five parts with an eight-character first part
                ' keep the timestamp values, empty parts 3 and 4, and the whole name.
                If sMode <> "DATABASE" And UBound(sParts) = 4 And Len(sParts(0)) = 8 Then
                    aFileArray(1, i) = sParts(0)
                    aFileArray(2, i) = sParts(1)
                    aFileArray(3, i) = sParts(2)
                    aFileArray(4, i) = sParts(3)
                    aFileArray(6, i) = sParts(4)
                    ' Val reads the leading digits, so "2I" gives setup 2. Without a profile, or
                    ' with a number outside 1 to FileSetups.Count, the format stays -1.
                    If Not oProfile Is Nothing AndAlso Val(sParts(2)) > 0 AndAlso Val(sParts(2)) <= oProfile.FileSetups.Count Then
                        aFileArray(5, i) = oProfile.FileSetups(CInt(Val(sParts(2)))).Enum_ID
                    End If
                End If
            End If
        Next oFile
        ' No matching file at all also leaves ReturnValue at -1.
        If i < 0 Then Exit Sub

        iReturn = 0
        frm = New frmBackupView
        frm.lblBackupPath.Text = sBackUpPath
        frm.SetMode(sMode)
        frm.SendFilesArray(aFileArray)
        ' Grid column 0 is a checkbox column, followed by c1 to c7. Hidden column 7 holds the
        ' array index j, so the chosen grid row can be mapped back to its array entry.
        frm.gridFiles.Columns.Add(New System.Windows.Forms.DataGridViewCheckBoxColumn)
        For j = 1 To 7
            frm.gridFiles.Columns.Add("c" & j, "")
        Next j
        frm.gridFiles.Columns(7).Visible = False
        For j = 0 To i
            frm.gridFiles.Rows.Add(False, aFileArray(1, j), aFileArray(2, j), aFileArray(3, j), aFileArray(4, j), aFileArray(5, j), aFileArray(6, j), j)
        Next j
        frm.iRow = 0
        ' After each close, the grid ticks are copied into column 0. A return of 4 mails the
        ' ticked files and shows the dialog again; any other return ends the loop.
        Do
            frm.ifrmReturn = 0
            frm.ShowDialog()
            For j = 0 To i
                aFileArray(0, j) = IIf(frm.gridFiles.Rows(j).Cells(0).Value = True, "TRUE", "FALSE")
            Next j
            If frm.ifrmReturn = 4 Then
                eMailBackup(aFileArray)
            End If
        Loop While frm.ifrmReturn = 4

        ' Only a dialog return of 1 copies anything; other returns leave ReturnValue at 0.
        If frm.ifrmReturn = 1 Then
            iElementNo = Val(frm.gridFiles.Rows(frm.iRow).Cells(7).Value)
            sPickedFile = aFileArray(7, iElementNo)
            eImportFormat = aFileArray(5, iElementNo)
            If sMode = "DATABASE" Then
                sTarget = BB_DatabasePath(False, True, True)
            Else
                ' The file goes back to the folder of its setup's FileNameIn1, or of FileNameOut1
                ' when the third part contains "O". For example, "2O" uses setup 2's output
                ' folder, and the file is written there under its name part from column 6.
                sTarget = oProfile.FileSetups(CInt(Val(aFileArray(3, iElementNo)))).FileNameIn1
                If InStr(aFileArray(3, iElementNo), "O") > 0 Then
                    sTarget = oProfile.FileSetups(CInt(Val(aFileArray(3, iElementNo)))).FileNameOut1
                End If
                sTarget = oFs.GetParentFolderName(sTarget) & "\" & aFileArray(6, iElementNo)
            End If
            ' Passing True overwrites a file already at the target.
            oFs.CopyFile(sPickedFile, sTarget, True)
            iReturn = 1
        End If
        frm.Close()
    End Sub

    Public Sub Class_Terminate_Renamed()

    End Sub
''' <summary>
''' Sends one mail per Company row read. The array passed in is the one Show fills, so only rows
''' ticked in the dialog are attached.
''' </summary>
Public Sub eMailBackup(Optional ByVal aFilesArray As Object(,) = Nothing)
        Dim oMyMail As New vbMail
        Dim sCompanyName As String
        Dim sMessage As String
        Dim i As Integer
        Dim oDb As DAL = Nothing
        Dim sSQL As String = ""
        Dim sCompanyNo As String = ""

        Try

            ' Only the company with Company_ID 1 is queried.
            sCompanyNo = "1"
            'Get some info about EMail-address and CompanyName
            oDb = New DAL
            oDb.TypeOfDB = DAL.DatabaseType.BBDB
            ' A failed connection is thrown and ends up in the Catch below, which raises it as
            ' error 15011.
            If Not oDb.ConnectToDB() Then
                Throw New Exception(oDb.ErrorMessage)
            End If

            sSQL = "SELECT * FROM Company "
            sSQL = sSQL & "WHERE Company_ID = " & sCompanyNo

            oDb.SQL = sSQL
            If oDb.Reader_Execute() Then
                Do While oDb.Reader_ReadRecord
                    sCompanyName = oDb.Reader_GetString("Name")
                    If oDb.Reader_GetString("EmailSMTP") Then
                        oMyMail.EMail_SMTP = True
                    Else
                        oMyMail.EMail_SMTP = False
                    End If

                    ' The body begins with the company name, followed by program, database,
                    ' license and Windows details for support.
                    sMessage = sMessage & oDb.Reader_GetString("Name") & vbCrLf

                    sMessage = sMessage & vbCrLf & vbCrLf & "Backupfiles from PelnoVik"
                    sMessage = sMessage & vbCrLf & vbCrLf
                    sMessage = sMessage & "_____________________________________________________________________" & vbCrLf
                    sMessage = sMessage & "Systeminfo:" & vbCrLf
                    sMessage = sMessage & "Programfolder: " & Application.StartupPath & vbCrLf
                    sMessage = sMessage & "Programversion: " & Application.ProductVersion & vbCrLf
                    sMessage = sMessage & "Database: " & BB_DatabasePath() & vbCrLf
                    sMessage = sMessage & "License: " & BB_LicensePath() & vbCrLf & vbCrLf

                    sMessage = sMessage & "Windows version: " & My.Computer.Info.OSFullName & vbCrLf
                    sMessage = sMessage & "Windows version number: " & My.Computer.Info.OSVersion & vbCrLf
                    sMessage = sMessage & "Windows platform ID " & My.Computer.Info.OSPlatform & vbCrLf & vbCrLf

                    ' The mail is built and sent once a row is read, whatever EmailSMTP reports.
                    If (oDb.Reader_GetString("EmailSMTP")) And (Len(Trim$(oDb.Reader_GetString("eMailSMTPHost"))) > 0) Then
                        oMyMail.EMail_SMTP = True
                        oMyMail.eMailSMTPHost = oDb.Reader_GetString("eMailSMTPHost")
                    End If

                    oMyMail.eMailSender = oDb.Reader_GetString("eMailSender")
                    oMyMail.eMailSenderDisplayName = oDb.Reader_GetString("eMailDisplayName")
                    'Recipient
                    If Len(oDb.Reader_GetString("EMailSupport")) > 0 Then
                        oMyMail.AddReceivers(Trim$(oDb.Reader_GetString("EMailSupport")), oDb.Reader_GetString("eMailAutoDisplayName"))
                    Else
                        oMyMail.AddReceivers("support@vendor-help.example", oDb.Reader_GetString("eMailAutoDisplayName"))
                    End If
                    'Replyto
                    oMyMail.eMailReplyTo = oDb.Reader_GetString("eMailReplyAdress")

                    'Attachment
                    oMyMail.Subject = "Backupfiles PelnoVik " & sCompanyName
                    ' The database is attached under its path with "_copy" appended, next to the
                    ' license file.
                    oMyMail.AddAttachment(BB_DatabasePath() & "_copy")
                    oMyMail.AddAttachment(BB_LicensePath())

                    ' An array that was not passed, or is empty, adds no backup files; otherwise
                    ' each row flagged "TRUE" adds its full path from column 7.
                    If Not Array_IsEmpty(aFilesArray) Then
                        For i = 0 To UBound(aFilesArray, 2)
                            If aFilesArray(0, i) = "TRUE" Then
                                oMyMail.AddAttachment(CStr(aFilesArray(7, i)))
                            End If
                        Next i
                    End If

                    oMyMail.Body = sMessage

                    oMyMail.Send()

                    ' The confirmation text comes from LRS(60224) and is shown only when the send
                    ' reports success.
                    If oMyMail.Success Then
                        MsgBox(LRS(60224), MsgBoxStyle.Information)
                    End If
                    oMyMail = Nothing
                Loop
            End If
        Catch ex As Exception
            oMyMail = Nothing

            ' Any error, including a failed connection, is re-raised as error 15011 with the
            ' caught error's description.
            Err.Raise(15011, , Err.Description)
        End Try ' We had an error

    End Sub
End Class
