' Lets the user pick how sequence numbers are kept for one file setup of a profile: read from the
' file (SeqnoType 0), one number for the whole file (1), or one number per client shown in a grid
' (2). FillSpreadSequence loads the chosen file setup into the option buttons, textbox and grid,
' and SaveProfileSeq writes them back after a yes/no question. A shared dirty flag,
' bSomeThingChanged, is set by the option handlers and key presses, and decides whether a profile
' switch or OK saves first. bFormLoaded keeps the option handlers from marking changes while
' FillSpreadSequence first sets the buttons.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Friend Class frmSequence
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Dirty flag: set by the option handlers once bFormLoaded is True and by key presses; cleared
    ''' after a profile switch, on OK and on Cancel.
    ''' </summary>
    Private bSomeThingChanged As Boolean

    ''' <summary>
    ''' Taken from the loaded file setup's KeepBatch; when False, choosing per-client numbering
    ''' shows an information box.
    ''' </summary>
    Private bKeepBatch As Boolean
    Public bFormLoaded As Boolean 'Used to avoid saving when form is loaded
    Private bStatus As Boolean 'Gets the form's status when closed. True - OK. False - Cancel

    ''' <summary>
    ''' When True, FillSpreadSequence skips the lookup by list text and uses the FileSetup_ID the
    ''' caller set.
    ''' </summary>
    Private bCalledFromWizard As Boolean
    ''' <summary>
    ''' Key into oProfile.FileSetups for the setup being edited; FillSpreadSequence may overwrite it
    ''' with a setup's FileSetupOut.
    ''' </summary>
    Private iFileSetup_ID As Integer
    Private oProfile As valdeNia.Profile
    '15.10.2009 - Added next Private Property
    Private WithEvents dgvTxtBox As System.Windows.Forms.DataGridViewTextBoxEditingControl
    Public Property Profile() As valdeNia.Profile
        Get
            Profile = oProfile
        End Get
        Set(ByVal Value As valdeNia.Profile)
            oProfile = Value
        End Set
    End Property
    Public Property CalledFromWizard() As Boolean
        Get
            CalledFromWizard = bCalledFromWizard
        End Get
        Set(ByVal Value As Boolean)
            bCalledFromWizard = Value
        End Set
    End Property

    Public Property Status() As Boolean
        Get
            Status = bStatus
        End Get
        Set(ByVal Value As Boolean)
            bStatus = Value
        End Set
    End Property
    Public Property FileSetup_ID() As Integer
        Get
            FileSetup_ID = iFileSetup_ID
        End Get
        Set(ByVal Value As Integer)
            iFileSetup_ID = Value
        End Set
    End Property


    Private Sub DataGridView1_EditingControlShowing(ByVal sender As Object, _
       ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles gridClients.EditingControlShowing
        'Save the new editing control to a textbox for triggering the keypress event

        'find out the name of the control that cause the event.
        '--->Hint: name of editcontrol depends on the DataGridView column type
        '---->TextBox=DataGridViewTextBoxEditingControl, ComboBox= DataGridViewComboBoxEditingControl
        If TypeOf e.Control Is DataGridViewTextBoxEditingControl Then
            ' Keeps the grid's text editing control so its KeyPress can be filtered by
            ' dgvTxtBox_KeyPress; this handler and gridClients_EditingControlShowing both handle
            ' the same event.
            dgvTxtBox = DirectCast(e.Control, DataGridViewTextBoxEditingControl)
        End If
    End Sub
    '
    Private Sub frmSequence_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        vb_Utils.FormvbStyle(Me, "", 0, 110) 'Never updates the collection

    End Sub

    Private Sub optSequenceFromFile_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSequenceFromFile.CheckedChanged

        ' CheckedChanged fires for both the button being checked and the one being unchecked; only
        ' the newly checked one acts.
        If eventSender.Checked Then
            If optSequenceFromFile.Checked = True Then
                lblFileSequence.Enabled = False
                txtSequenceNumber.Enabled = False
                gridClients.Visible = False
            End If
            If bFormLoaded Then
                bSomeThingChanged = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called by FillSpreadSequence before it sets the option buttons, so the per-client message
    ''' below depends on the setup just loaded.
    ''' </summary>
    Friend Function SetKeepBatch(ByRef b As Boolean) As Boolean
        bKeepBatch = b
    End Function
    Private Sub optSequencePrClient_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSequencePrClient.CheckedChanged

        If eventSender.Checked Then
            If optSequencePrClient.Checked = True Then
                If Not bKeepBatch Then
                    ' Also fires when FillSpreadSequence checks this button for a setup with
                    ' SeqnoType 2, not only on a user click.
                    MsgBox(Replace(Replace(Replace(LRS(60461, LRS(60063), LRS(55008)), "%3", LRS(60108)), "%4", LRS(60239)), "&", ""), MsgBoxStyle.Information, LRS(60462))
                End If
                lblFileSequence.Enabled = False
                txtSequenceNumber.Enabled = False
                gridClients.Visible = True
            Else
                gridClients.Visible = False
            End If
            If bFormLoaded Then
                bSomeThingChanged = True
            End If
        End If

    End Sub

    Private Sub optSequencePrFile_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optSequencePrFile.CheckedChanged
        If eventSender.Checked Then
            If optSequencePrFile.Checked = True Then
                lblFileSequence.Enabled = True
                txtSequenceNumber.Enabled = True
                gridClients.Visible = False
                'Added bFormLoaded to avoid focus set to the textbox when system is still loading
                If bFormLoaded And txtSequenceNumber.Visible() = True Then
                    txtSequenceNumber.Focus()
                    txtSequenceNumber.SelectionStart = 0
                    txtSequenceNumber.SelectionLength = 4
                End If
            Else
                lblFileSequence.Enabled = False
                txtSequenceNumber.Enabled = False

            End If
            If bFormLoaded Then
                bSomeThingChanged = True
            End If
        End If

    End Sub

    Private Sub lstProfiles_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstProfiles.SelectedIndexChanged

        'Save last selected profile before letting the user select a new one
        If bSomeThingChanged Then
            SaveProfileSeq()
        End If

        lblFileSequence.Enabled = True
        txtSequenceNumber.Enabled = True
        ' The textbox is reset before FillSpreadSequence, which only refills it for SeqnoType 1 or
        ' 2.
        txtSequenceNumber.Text = CStr(0)
        gridClients.Visible = False

        cmdOK.Enabled = True

        FillSpreadSequence()

        If optSequencePrFile.Checked And txtSequenceNumber.Visible() = True Then
            txtSequenceNumber.Focus()
        End If
        ' Cleared after FillSpreadSequence because checking the option buttons there runs the
        ' handlers, which mark the form changed once bFormLoaded is True.
        bSomeThingChanged = False
    End Sub

    Private Sub txtSequencenumber_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtSequenceNumber.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        ' Keys outside the ASCII digits 48 to 57 ('0' to '9') are turned into 0, beeped and marked
        ' handled so they never reach the textbox.
        If KeyAscii < 48 Or KeyAscii > 57 Then
            KeyAscii = 0
            Beep()
        End If
        bSomeThingChanged = True
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub


    Private Sub dgvTxtBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dgvTxtBox.KeyPress
        ' Same digit-only rule for grid cells being edited; only an accepted digit marks the form
        ' changed.
        If e.KeyChar < Chr(48) Or e.KeyChar > Chr(57) Then
            Beep()
            e.Handled = True
        Else
            bSomeThingChanged = True
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' DefaultButton2 makes No the default, so pressing Enter does not discard the edits.
        If MsgBox(LRS(60011), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, LRS(60025)) = MsgBoxResult.Yes Then
            bStatus = False
            bSomeThingChanged = False
            Me.Close()
        End If

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        If bSomeThingChanged Then
            ' Status is True whenever changes existed, even if the user answers No to the save
            ' question inside SaveProfileSeq.
            bStatus = True
            SaveProfileSeq()
        Else
            bStatus = False
        End If
        bSomeThingChanged = False
        Me.Hide()

    End Sub

    Public Function FillSpreadSequence() As Boolean
        '10.12.2009 Changed from bObjectNew to bCalledFromWizard
        Dim sName As String
        Dim iFSIndex As Short
        Dim oFileSetup As Object
        Dim oRow As DataGridViewRow
        Dim oCell As DataGridViewCell
        Dim oClient As Object

        ' Outside the wizard, the file setup is found by matching each setup's ShortName to the
        ' list text, and its FileSetupOut becomes iFileSetup_ID; with no match the previous ID
        ' stays.
        If Not bCalledFromWizard Then
            If lstProfiles.Items.Count = 1 Then
                If lstProfiles.Items.Count > 0 Then
                    lstProfiles.SelectedIndex = 0
                End If
            End If

            iFSIndex = -1
            sName = lstProfiles.Text
            For Each oFileSetup In oProfile.FileSetups
                If oFileSetup.ShortName = sName Then
                    iFileSetup_ID = oFileSetup.FileSetupOut
                    Exit For
                End If
            Next
        End If
        ' This lookup runs on both paths, so iFileSetup_ID must already name an existing setup
        ' here.
        oFileSetup = oProfile.FileSetups(iFileSetup_ID)

        'UPGRADE_WARNING: Couldn't resolve default property of object oFileSetup.KeepBatch. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        SetKeepBatch(oFileSetup.KeepBatch)

        With gridClients
            .Rows.Clear()
            ' Each client gets one row with two cells, name and SeqNoTotal; SaveProfileSeq later
            ' reads column 1 back by row position, so row order must follow the Clients collection
            ' order.
            For Each oClient In oFileSetup.Clients
                oRow = New System.Windows.Forms.DataGridViewRow
                oRow.Height = 18


                oRow.DefaultCellStyle.SelectionBackColor = Color.White 'Remove the highlight-color
                oRow.DefaultCellStyle.SelectionForeColor = Color.Black

                oCell = New System.Windows.Forms.DataGridViewTextBoxCell
                oCell.Value = oClient.name
                oRow.Cells.Add(oCell)

                'SeqNoTotal
                oCell = New System.Windows.Forms.DataGridViewTextBoxCell
                oCell.Value = oClient.SeqNoTotal
                oRow.Cells.Add(oCell)

                .Rows.Add(oRow)

                ' Every listed client is marked with SeqNoChange as it is added, whether or not
                ' its number is later edited.
                oClient.Status = valdeNia.Profile.CollectionStatus.SeqNoChange
            Next oClient

            If .RowCount = 0 Then
                gridClients.Visible = False
            Else
                gridClients.CurrentCell = gridClients(0, 0)
            End If

        End With

        ' Any SeqnoType other than 0 or 1 is shown as per-client numbering. Setting Checked runs
        ' the matching CheckedChanged handler only if the button's state changes.
        If oFileSetup.SeqnoType = 0 Then
            optSequenceFromFile.Checked = True
            lblFileSequence.Enabled = False
            txtSequenceNumber.Enabled = False
            gridClients.Visible = False
        ElseIf oFileSetup.SeqnoType = 1 Then
            optSequencePrFile.Checked = True
            lblFileSequence.Enabled = True
            txtSequenceNumber.Enabled = True
            txtSequenceNumber.Text = oFileSetup.SeqNoTotal
            txtSequenceNumber.SelectionStart = 0
            txtSequenceNumber.SelectionLength = 4
            gridClients.Visible = False
        Else
            optSequencePrClient.Checked = True
            lblFileSequence.Enabled = False
            txtSequenceNumber.Enabled = False
            txtSequenceNumber.Text = oFileSetup.SeqNoTotal
            gridClients.Visible = True
        End If
        ' From here on the option handlers set bSomeThingChanged; the flag stays True for later
        ' reloads.
        bFormLoaded = True

        Return True

    End Function
    Private Function SaveProfileSeq() As Boolean
        Dim iClientCounter As Short
        Dim iSeqNumber As Short
        Dim oFileSetup As valdeNia.FileSetup
        Dim sOutName As String

        If oProfile.FileSetups(iFileSetup_ID).FileSetupOut <> -1 Then
            sOutName = oProfile.FileSetups.Item(oProfile.FileSetups(iFileSetup_ID).FileSetupOut).ShortName
        Else
            sOutName = " "
        End If

        ' Nothing is written unless the user answers Yes; the file setup is then marked Changed
        ' and the profile ChangeUnder.
        If MsgBox(LRS(60146), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then
            oFileSetup = oProfile.FileSetups(iFileSetup_ID)
            oFileSetup.Status = valdeNia.Profile.CollectionStatus.Changed
            oProfile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder

            If optSequenceFromFile.Checked = True Then
                oFileSetup.SeqnoType = 0
            ElseIf optSequencePrFile.Checked = True Then
                oFileSetup.SeqnoType = 1
                ' Val reads leading digits, so "0123" gives 123 and an empty box gives 0.
                oFileSetup.SeqNoTotal = Val(txtSequenceNumber.Text)
            Else
                oFileSetup.SeqnoType = 2
                ' Grid row iClientCounter - 1 is copied to Clients.Item(iClientCounter), a 1-based
                ' index, e.g. the first row goes to item 1.
                For iClientCounter = 1 To gridClients.RowCount
                    iSeqNumber = Val(gridClients.Rows(iClientCounter - 1).Cells(1).Value)
                    oFileSetup.Clients.Item(iClientCounter).SeqNoTotal = iSeqNumber
                Next iClientCounter
            End If
        End If


    End Function
    Private Sub gridClients_EditingControlShowing(ByVal sender As Object, _
       ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles gridClients.EditingControlShowing

        ' Allow only digits in the Sum-field
        If TypeOf e.Control Is TextBox Then RemoveHandler DirectCast(e.Control, TextBox).KeyPress, AddressOf TextBox_KeyPress
        If Me.gridClients.CurrentCell.ColumnIndex = 1 And Not e.Control Is Nothing Then
            Dim txt As TextBox = CType(e.Control, TextBox)
            ' Only the number column (index 1) gets the digit filter; the name column accepts any
            ' key here.
            AddHandler txt.KeyPress, AddressOf TextBox_KeyPress
            If Me.gridClients.CurrentCell.Value < 0 And Me.gridClients.CurrentCell.Value > 9999 Then
                Me.gridClients.CurrentCell.Value = 9999
            End If
        End If

    End Sub

    Private Sub TextBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)

        ' Char.IsDigit also blocks control keys, since they are not digits.
        If Not Char.IsDigit(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub
    ' Forhindrer brukeren å inputte tekst
    Private Sub gridClients_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs) Handles gridClients.CellValidating
        Dim cell As DataGridViewCell = Me.gridClients(e.ColumnIndex, e.RowIndex)
        ' Only cells the user is editing are checked; values set in code pass through untouched.
        If cell.IsInEditMode Then ' Ensures validation only happens on a user valued cell.
            Dim edCtl As Control = Me.gridClients.EditingControl
            ' Validate the value for cell in column "Sum"
            If e.ColumnIndex = 1 Then
                edCtl.Text = CleanInputNumber(edCtl.Text)
                ' Between 0 and 9999
                If Val(edCtl.Text) < 0 Then edCtl.Text = "0"
                ' Values above 9999 are cut to their first four characters, not clamped: "123456"
                ' becomes "1234".
                If Val(edCtl.Text) > 9999 Then edCtl.Text = Mid$(edCtl.Text, 1, 4)
            End If
        End If
    End Sub


End Class
