' Wizard step for choosing the file format that is imported to accounting. On load, the window is
' styled and the heading is placed on the picture box at its top-left corner. FillListbox lists
' ordinary or special formats and pre-selects those matching the profile's send file setups. Text
' typed in txtFlere is kept after a " *" marker in the selected entry's text. Next, Back and
' Cancel hide the form and pass direction 1, -1 or -99 to WizardMove.
Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Friend Class frmWiz12_FormatToAccount
    Inherits System.Windows.Forms.Form

    Private listitem As _MyListBoxItem

    Private Sub frmWiz12_FormatToAccount_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ctl As System.Windows.Forms.Control
        FormvbStyle(Me, "dollar.jpg", 0, 110)

        For Each ctl In Me.Controls
            'UPGRADE_WARNING: TypeName has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
            If TypeName(ctl) = "PictureBox" Then
                ' Only the picture box at the form's origin gets the heading, so the transparent
                ' label shows that picture behind it.
                If ctl.Left = 0 And ctl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblheading.BackColor = System.Drawing.Color.Transparent
                    lblheading.Parent = ctl
                End If
            End If
        Next


    End Sub
    Private Sub cmdFlere_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFlere.Click
        txtFlere.Visible = True
        ' Toggles the suffix. For example, "Telepay *abc" becomes "Telepay", and "Telepay" becomes
        ' "Telepay *" plus the trimmed txtFlere text.
        If InStr(lstFormats.Text, "*") > 0 Then
            lstFormats.Text = RTrim(VB.Left(lstFormats.Text, InStr(lstFormats.Text, "*") - 1))
        Else
            lstFormats.Text = lstFormats.Text & " *" & Trim(txtFlere.Text)
            lstFormats.Refresh()
        End If

    End Sub


    Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click

    End Sub

    Private Sub frmWiz12_FormatToAccount_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' A hidden form reports CloseReason.None, so only a user closing the visible window is
        ' routed to cancel.
        Select Case If(Me.Visible, eventArgs.CloseReason, System.Windows.Forms.CloseReason.None)
            Case System.Windows.Forms.CloseReason.UserClosing
                cmdCancel_Click(CmdCancel, New System.EventArgs())
        End Select

    End Sub


    Private Sub txtFlere_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFlere.TextChanged
        Dim sBase As String
        sBase = lstFormats.Text
        ' Replaces any earlier suffix rather than stacking it. "Telepay *old" with "new" typed
        ' gives "Telepay *new".
        If InStr(sBase, " *") > 0 Then sBase = VB.Left(sBase, InStr(sBase, " *") - 1)
        lstFormats.Text = sBase & " *" & Trim(txtFlere.Text)
    End Sub
    Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click

        Dim iDir As Short

        Me.Hide()
        iDir = -1
        ' set the next form in sequence
        WizardMove((iDir))

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click

        Me.Hide()
        WizardMove((-99))


    End Sub


    Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
        Dim iDir As Short

        Me.Hide()

        iDir = 1
        ' set the next form in sequence
        WizardMove((iDir))
    End Sub

    Private Sub cmdSpecialFormats_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSpecialFormats.Click
        Dim bSpecial As Boolean


        ' When the button shows the LRS(60124) caption, special formats are on screen, so ordinary
        ' ones are loaded. FillListbox then flips the caption.
        If cmdSpecialFormats.Text = LRS(60124) Then
            'Special formats
            bSpecial = False
            FillListbox(bSpecial)
        Else
            bSpecial = True
            FillListbox(bSpecial)
        End If
        lstFormats.Focus()

    End Sub

    Public Sub FillListbox(ByRef bSpecialFormats As Boolean)

        Dim arFormats(,) As Object
        Dim i, j As Short

        ' True if format to account, False if format to Bank
        arFormats = LoadFormatsAndProfiles(True, bSpecialFormats, False)

        lstFormats.Items.Clear()

        ' Each column of arFormats is one format. Row 0 holds the name and row 1 is appended after
        ' 100 spaces.
        For i = 0 To UBound(arFormats, 2)
            ' The field is reused, and each loop pass puts a new item into it.
            listitem = New _MyListBoxItem("", 0)
            listitem.ItemString = CStr(arFormats(0, i) + Space(100) + Str((arFormats(1, i))))

            'Update the interface to show a status for each item
            lstFormats.Items.Add(listitem)
            ' Walks every send setup from Setup_GotoInitSend until Setup_GoToNextSend returns -1.
            ' Each setup whose Enum_ID equals row 11 selects the item and records that setup's
            ' FileSetup_ID.
            oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend)
            Do
                If arFormats(11, i) = oFilesetup.Enum_ID Then
                    lstFormats.SetSelected(lstFormats.Items.Count - 1, True)
                    ' The list was cleared before the loop, so index i is the item just added.
                    lstFormats.Items.Item(i).itemdata = oFilesetup.FileSetup_ID
                End If
                j = oProfile.FileSetups.Setup_GoToNextSend(Nothing)
                If j = -1 Then Exit Do
                oFilesetup = oProfile.FileSetups(j)
            Loop
            ' Resets oFilesetup to the first send setup for the next format and for later code.
            oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend)
        Next i
        If bSpecialFormats Then
            cmdSpecialFormats.Text = LRS(60124) 'Vanlige formater
        Else
            cmdSpecialFormats.Text = LRS(60123) '&Special formats
        End If

    End Sub

End Class
