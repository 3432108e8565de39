' Lets the user view, choose, preview and save the folder path for reports, which is stored in the
' bbSetup table of a per-system database named PelnoVik_ followed by the system database value.
' Load copies the command-line values into fields and then restores the stored path, so sVBSys
' must be set before any database call. Save checks that the path is a drive or UNC path, then
' updates bbSetup inside a transaction. Closing the form only hides it, so the same instance and
' its fields survive between showings.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports Microsoft.Win32

Friend Class frmVisma_ReportSetup
    Inherits System.Windows.Forms.Form


    Private Declare Function DestroyCaret Lib "user32" () As Integer


    Dim sUID As String
    Dim sPWD As String
    Dim sVBSys As String
    Dim sUser As String
    ''' <summary>
    ''' Filled once in Load from the command line. sVBSys forms the database name, and sUser is
    ''' written as ChUsr on save.
    ''' </summary>
    Dim sInstance As String

    ''' <summary>
    ''' Mirrors txtReportPath after a restore or a browse.
    ''' </summary>
    Dim sReportPath As String

    ''' <summary>
    ''' Only the first picked file is used, and the dialog starts in the current report path. It is
    ''' opened with the "OPEN" verb, so the program registered for its type shows it, and show
    ''' command 1 gives a normal window.
    ''' </summary>
    Private Sub cmdShow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShow.Click
        Dim sPath As String = ""
        Dim myFilename As String() = Nothing

        myFilename = vb_Utils.Filenamepicker(frmStart.dlgFileNameOpen, False, "", Me.txtReportPath.Text, "Apps (*.pdf)|*.pdf|All files (*.*)|*.*")
        If Not myFilename Is Nothing Then
            sPath = myFilename(0)
            If Not vb_Utils.EmptyString(sPath) Then
                ' open the report with its associated program
                Dim hwnd As Integer
                Dim szQ As String
                Dim szP As String

                hwnd = 0
                szQ = "OPEN"
                szP = ""
                Dim direct As String = ""

                bb_utils.ShellExecute(hwnd, szQ, sPath, szP, direct, 1)

            End If
        End If
    End Sub

    Private Sub frmVisma_ReportSetup_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load
        Dim oVismaCommandLine As New VismaCommandLine

        sUID = oVismaCommandLine.UID
        sPWD = oVismaCommandLine.PWD
        sUser = oVismaCommandLine.User
        sVBSys = oVismaCommandLine.SystemDatabase
        sInstance = oVismaCommandLine.Instance

        oVismaCommandLine = Nothing

        vb_Utils.FormLRSCaptions(Me)
        vb_Utils.FormVismaStyle(Me, "", 650)

        ' Runs after the fields are filled, because the SELECT uses sVBSys.
        RestoreReportPathFromDatabase()
    End Sub

    ''' <summary>
    ''' sErrorString is set to a step label as the method goes, but error 30008 only carries that
    ''' label and not the underlying error text.
    ''' </summary>
    Private Sub RestoreReportPathFromDatabase()
        Dim oDAL As valdeNia.DAL = Nothing
        Dim sMySQL As String
        Dim sErrorString As String = ""
        Dim sSystemDatabase As String
        Dim oVismaCommandLine As New VismaCommandLine

        sSystemDatabase = oVismaCommandLine.SystemDatabase
        oVismaCommandLine = Nothing

        On Error GoTo CatchError

        oDAL = Start.ConnectToVismaBusinessDB(False, sErrorString, True, "")

        sErrorString = "Before SELECT"
        ' Doubling "]" keeps the value inside the bracketed name, so "A]B" gives [PelnoVik_A]]B].
        sMySQL = "SELECT * FROM [PelnoVik_" & Replace(sVBSys, "]", "]]") & "].dbo.bbSetup"

        oDAL.SQL = sMySQL
        sErrorString = "Find reportpath"
        ' If the read fails without raising, nothing is shown and the textbox keeps its text.
        If oDAL.Reader_Execute(-1) Then
            If Not oDAL.Reader_HasRows Then
                MsgBox("frmVisma_ReportSetup.RestoreReportPathFromDatabase: No info info bbSetup table", vbInformation, "Visma Payment (PelnoVik)")
            Else
                ' Only the first row is read.
                oDAL.Reader_ReadRecord()
                sReportPath = oDAL.Reader_GetString("ReportPath", True)
                If vb_Utils.EmptyString(sReportPath) Then
                    ' If ReportPath is empty, the value from
                    ' Start.Visma_RetrieveProgramDataPelnoVik is used instead.
                    sReportPath = Start.Visma_RetrieveProgramDataPelnoVik(oDAL, sSystemDatabase)
                End If
                oDAL.Close()
                ' Clearing oDAL here stops the check below from closing it a second time.
                oDAL = Nothing

                txtReportPath.Text = sReportPath

            End If

        End If
        If Not oDAL Is Nothing Then
            oDAL.Close()
            oDAL = Nothing
        End If
        Exit Sub

CatchError:
        If Not oDAL Is Nothing Then
            oDAL.Close()
            oDAL = Nothing
        End If

        Err.Raise(30008, "frmVisma_ReportSetup.RestoreReportPathFromDatabase", sErrorString)

    End Sub
    Private Sub cmdFileOpen_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdFileOpen.Click
        Dim sPath As String = ""
        sPath = vb_Utils.BrowseForFilesOrFolders(sPath, Me, lrs_BBExe.LRS(35212, Nothing, Nothing, Nothing), True)
        ' A cancelled browse returns an empty string, which leaves both the textbox and the field
        ' unchanged.
        If Len(sPath) > 0 Then
            txtReportPath.Text = sPath
            sReportPath = sPath
        End If
    End Sub
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim sMySQL As String
        Dim oDAL As valdeNia.DAL = Nothing
        Dim sSystemDatabase As String
        Dim sErrorString As String = ""

        On Error GoTo CatchError

        Dim bOK As Boolean
        bOK = True
        If Len(txtReportPath.Text) = 0 Then
            bOK = False
        Else
            ' A path is accepted if it starts with a drive such as "C:\Reports" or a UNC prefix
            ' such as "\\srv\x". "Reports\x" matches neither, so bOK is False.
            If Mid(txtReportPath.Text, 2, 2) <> ":\" And Mid(txtReportPath.Text, 1, 2) <> "\\" Then
                bOK = False
            End If
        End If

        If Not bOK Then
            'Path not OK
            If vb_Utils.EmptyString(txtReportPath.Text) Then
                MsgBox(lrs_BBExe.LRS(35230, "-", Nothing, Nothing), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, lrs_BBExe.LRS(35213, Nothing, Nothing, Nothing))
                RestoreReportPathFromDatabase()
            Else
                MsgBox(lrs_BBExe.LRS(35230, txtReportPath.Text, Nothing, Nothing), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, lrs_BBExe.LRS(35213, Nothing, Nothing, Nothing))
            End If
        Else
            sSystemDatabase = "[PelnoVik_" & Replace(sVBSys, "]", "]]") & "]"
            oDAL = Start.ConnectToVismaBusinessDB(False, sErrorString, True, "")

            ' There is no WHERE clause, so every row is updated. ChDt uses style 112 (yyyymmdd),
            ' and ChTm takes hh:mi from style 114 and drops the colon, so 14:05 becomes "1405".
            sMySQL = "UPDATE " & sSystemDatabase & ".dbo.bbSetup SET ReportPath = '" & Replace(Me.txtReportPath.Text, "'", "''") & "', ChUsr = '" & Replace(Me.sUser, "'", "''") & "', ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', '')"

            ' The transaction is committed below only after the row count is checked.
            oDAL.TEST_UseCommitFromOutside = True
            oDAL.TEST_BeginTrans()
            oDAL.SQL = sMySQL
            If oDAL.ExecuteNonQuery() Then
                ' Any count other than one raises, which jumps to CatchError and rolls the update
                ' back.
                If oDAL.RecordsAffected <> 1 Then
                    Err.Raise(35006, "frmVisma_ReportSetup, cmdOK_Click", "Error in updating reportpath" & vbNewLine & sMySQL)
                End If
                oDAL.TEST_CommitTrans()
                frmVisma_SelectProfile = Nothing
                oDAL.Close()
                oDAL = Nothing
            Else
                Err.Raise(35006, "frmVisma_ReportSetup, cmdOK_Click", "Error in updating reportpath")
            End If

        End If

        ' An invalid path leaves the form open.
        If bOK Then Me.Hide()

        Exit Sub

' Rolls back, then re-raises the same error number with the SQL appended when there is any.
CatchError:
        If Not oDAL Is Nothing Then
            oDAL.TEST_Rollback()
            oDAL.Close()
            oDAL = Nothing
        End If
        If Not vb_Utils.EmptyString(sMySQL) Then
            Err.Raise(Err.Number, "frmVisma_ReportSetup, cmdOK_Click", Err.Description & vbNewLine & "SQL: " & sMySQL)
        Else
            Err.Raise(Err.Number, "frmVisma_ReportSetup, cmdOK_Click", Err.Description)
        End If

    End Sub
    Private Sub frmVisma_ReportSetup_FormClosing(eventSender As Object, eventArgs As FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' Every close request is cancelled and turned into a hide, so the form is never disposed
        ' here.
        Cancel = True
        cmdClose_Click(cmdClose, New System.EventArgs())
        ' Hide, don't close
        eventArgs.Cancel = Cancel

    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Hides without saving, so unsaved edits stay in the textbox.
        Me.Hide()
    End Sub
End Class
