' Wizard page that collects up to three file paths and opens modal dialogs for filter,
' special-treatment and matching setup, then moves the wizard on with WizardMove. The three child
' dialogs are created once with the page and reused, so what they show lasts between openings.
' SetfrmFilter_11 can swap in another filter dialog before the Filter button shows it. Each browse
' button builds a filter from the box's current text, so picking a folder keeps the typed file
' name. Next moves on only when every non-blank path passes the absolute-path check.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Friend Class frmWiz11_FilenameFromBank
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Replaced through SetfrmFilter_11, so the Filter button shows whichever instance was set
    ''' last.
    ''' </summary>
    Dim frmFilter As New frmFilter
    Dim frmSpecial As New frmSpecial
    Dim frmMatch As New frmMatch
    '
    Private Sub cmdFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFilter.Click
        ' Mode 1 shows the dialog modally, owned by this page.
        VB6.ShowForm(frmFilter, 1, Me)
    End Sub

    Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click

    End Sub

    Private Sub frmWiz11_FilenameFromBank_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Ctl As System.Windows.Forms.Control

        FormvbStyle(Me, "dollar.jpg", 550, 110)
        FormLRSCaptions(Me)

        ' Looks for a PictureBox at the form's top-left corner and moves the heading onto it, so
        ' its transparent back colour shows the picture. The point (180, 18) is then measured from
        ' the picture box.
        For Each Ctl In Me.Controls
            If TypeName(Ctl) = "PictureBox" Then
                If Ctl.Left = 0 And Ctl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    lblHeading.Parent = Ctl
                End If
            End If
        Next Ctl

    End Sub

    Public Sub SetfrmFilter_11(ByVal frm As frmFilter)

        frmFilter = frm

    End Sub
    Private Sub cmdSpecial_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecial.Click

        ' Mid from position 2 drops the first character of the localized text, used both as title
        ' and label.
        frmSpecial.Text = Mid(LRS(60137), 2)
        frmSpecial.lblSpecial.Text = Mid(LRS(60137), 2)
        frmSpecial.cmdCancel.Text = LRS(55002) '"55002 &Avbryt"
        ' A Nothing value joins to the spaces as an empty string, so after Trim the box shows an
        ' empty string instead of failing.
        frmSpecial.txtSpecial.Text = Trim(Setup.oFilesetup.TreatSpecial + Space(100))

        VB6.ShowForm(frmSpecial, 1, Me)

    End Sub

    Private Sub cmdMatch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMatch.Click

        frmMatch.Text = LRS(60157) '"Avansert oppsett for matching"
        frmMatch.chkAutoMatch.Text = LRS(60158) '"Autoregnskap"
        frmMatch.chkMatchOCR.Text = LRS(60163) '"Ikke match OCR"
        frmMatch.cmdCancel.Text = LRS(55002) '"55002 &Avbryt"

        ' The three check boxes are loaded from the current file setup before the dialog opens.
        frmMatch.chkAutoMatch.CheckState = bVal(Setup.oFilesetup.AutoMatch)
        frmMatch.chkMatchOCR.CheckState = bVal(Setup.oFilesetup.MatchOCR)
        frmMatch.chkValidate.CheckState = bVal(Setup.oFilesetup.ValidateFormatAtImport)
        ' The company is fixed at 1, and the setup ID is narrowed to Integer with CInt.
        frmMatch.Company_ID(1)
        frmMatch.FileSetup_ID(CInt(Setup.oFilesetup.FileSetup_ID))

        VB6.ShowForm(frmMatch, 1, Me)

    End Sub
    Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click

        Me.Hide()
        ' Hiding comes first, so this page is gone before WizardMove shows the previous step (-1).
        Call WizardMove(-1)

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click

        Me.Hide()
        ' -99 is the value passed for Cancel, unlike -1 for Back and 0 for Next.
        Call WizardMove(-99)

    End Sub
    Private Sub cmdFileOpen1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen1.Click

        Dim sName As String
        Dim sFilter As String

        ' The filter keeps the last separator, so "C:\in\bank.txt" gives "\bank.txt". "bank.txt"
        ' alone gets a separator added, giving the same filter. Text with no dot gives an empty
        ' filter.
        If InStr(txtFilename1.Text, "\") > 0 And InStr(txtFilename1.Text, ".") > 0 Then
            sFilter = Mid(txtFilename1.Text, InStrRev(txtFilename1.Text, "\"))
        ElseIf InStr(txtFilename1.Text, ".") > 0 Then
            sFilter = "\" & txtFilename1.Text
        Else
            sFilter = ""
        End If

        ' The browse starts from the box's current text. An empty result leaves the box unchanged.
        sName = vb_Utils.BrowseForFilesOrFolders(txtFilename1.Text, Me, LRS(60010), True)

        If Len(sName) > 0 Then
            ' A result with no dot, or an existing folder, is taken as a folder, so the saved
            ' file name is appended. The doubled separator is collapsed, so "C:\in\" &
            ' "\bank.txt" becomes "C:\in\bank.txt".
            txtFilename1.Text = vb_Utils.FolderPickToFilename(sName, sFilter)
        End If


    End Sub

    Private Sub cmdFileOpen2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen2.Click

        Dim sName As String
        Dim sFilter As String

        ' Same filter derivation as the first browse button, applied to the second box.
        If InStr(txtFilename2.Text, "\") > 0 And InStr(txtFilename2.Text, ".") > 0 Then
            sFilter = Mid(txtFilename2.Text, InStrRev(txtFilename2.Text, "\"))
        ElseIf InStr(txtFilename2.Text, ".") > 0 Then
            sFilter = "\" & txtFilename2.Text
        Else
            sFilter = ""
        End If

        sName = vb_Utils.BrowseForFilesOrFolders(txtFilename2.Text, Me, LRS(60010), True)

        If Len(sName) > 0 Then
            txtFilename2.Text = vb_Utils.FolderPickToFilename(sName, sFilter)
        End If


    End Sub
    Private Sub cmdFileOpen3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen3.Click

        Dim sName As String
        Dim sFilter As String

        ' Same filter derivation as the first browse button, applied to the third box.
        If InStr(txtFilename3.Text, "\") > 0 And InStr(txtFilename3.Text, ".") > 0 Then
            sFilter = Mid(txtFilename3.Text, InStrRev(txtFilename3.Text, "\"))
        ElseIf InStr(txtFilename3.Text, ".") > 0 Then
            sFilter = "\" & txtFilename3.Text
        Else
            sFilter = ""
        End If

        sName = vb_Utils.BrowseForFilesOrFolders(txtFilename3.Text, Me, LRS(60010), True)

        If Len(sName) > 0 Then
            txtFilename3.Text = vb_Utils.FolderPickToFilename(sName, sFilter)
        End If

    End Sub

    Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click

        Dim bOK As Boolean

        bOK = True
        If Len(Trim(txtFilename1.Text)) > 0 Then
            ' A path needs a drive part ":\", a UNC prefix "\\" or "//" to pass. So "in\bank.txt"
            ' is rejected and "C:\in\bank.txt" accepted. Blank boxes are not checked.
            If InStr(txtFilename1.Text, ":\") = 0 And InStr(txtFilename1.Text, "\\") = 0 And InStr(txtFilename1.Text, "//") = 0 Then
                MsgBox(LRS(60193) & " " & txtFilename1.Text, MsgBoxStyle.Exclamation)
                bOK = False
                txtFilename1.Focus()
            End If
        End If
        ' Later boxes are checked only while earlier ones pass, so at most one message appears and
        ' focus lands on the first bad box.
        If bOK Then
            If Len(Trim(txtFilename2.Text)) > 0 Then
                If InStr(txtFilename2.Text, ":\") = 0 And InStr(txtFilename2.Text, "\\") = 0 And InStr(txtFilename2.Text, "//") = 0 Then
                    MsgBox(LRS(60193) & " " & txtFilename2.Text, MsgBoxStyle.Exclamation)
                    bOK = False
                    txtFilename2.Focus()
                End If
            End If
        End If
        If bOK Then
            If Len(Trim(txtFilename3.Text)) > 0 Then
                If InStr(txtFilename3.Text, ":\") = 0 And InStr(txtFilename3.Text, "\\") = 0 And InStr(txtFilename3.Text, "//") = 0 Then
                    MsgBox(LRS(60193) & " " & txtFilename3.Text, MsgBoxStyle.Exclamation)
                    bOK = False
                    txtFilename3.Focus()
                End If
            End If
        End If
        If bOK Then
            Me.Hide()
            Call WizardMove(0)
        End If

    End Sub
    Private Sub frmWiz11_FilenameFromBank_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing by the user while the page is visible is routed through Cancel. The Cancel flag
        ' is written back unchanged, so the close itself goes ahead. Other close reasons, or a
        ' hidden page, skip the wizard call.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            cmdCancel_Click(CmdCancel, New System.EventArgs())
        End If
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub cmdSecurity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSecurity.Click
        ' The Security button hands all its work to LoadfrmSecurityReturn.
        Call LoadfrmSecurityReturn()
    End Sub
End Class
