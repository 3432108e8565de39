' Edits a name and postal address for a person or a firm, keeping a trimmed snapshot of the field
' values so Cancel can detect edits and restore them. StoreLocalVariables records the snapshot,
' ResetVariables writes it back, and CheckIfChangesAreDone compares the snapshot against the
' controls and asks before discarding. OK and Use set the public bStoreInfo flag. OK and a
' confirmed Cancel hide the form rather than closing it. When sSpecial is NORSK_FENRATIA, a gender
' box replaces the company-type list for persons, and the change check follows whichever field is
' shown.
Option Strict Off
Option Explicit On 
Friend Class frmDRADERANameAddress
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Set by OK and Use and never cleared in this form, so it stays True once either button has
	''' been pressed.
	''' </summary>
	Public bStoreInfo As Boolean
	Private bChangesDone As Boolean
	''' <summary>
	''' Trimmed snapshot from StoreLocalVariables; it is the baseline for the change check and what
	''' ResetVariables restores on a confirmed cancel.
	''' </summary>
	Private sLocalName, sLocalAdr1, sLocalAdr2, sLocalAdr3, sLocalZip, sLocalCity As String
	Private iLocalType As Short
	Private iLocalCompanyType As Short
	''' <summary>
	''' Cleared by CheckIfChangesAreDone when the user declines to discard, which keeps the form
	''' open.
	''' </summary>
	Private bExit As Boolean
    ''' <summary>
    ''' Only the exact value NORSK_FENRATIA changes behaviour in this form.
    ''' </summary>
    Public sSpecial As String
    Private sLocalGender As String 'Added 09.10.2018

    Private Sub cmbType_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbType.SelectedIndexChanged

        ' Index 0 is a person. For NORSK_FENRATIA the company-type label is reused as the gender
        ' label instead of being hidden.
        If cmbType.SelectedIndex = 0 Then
            'Person
            If sSpecial = "NORSK_FENRATIA" Then
                ' Enabled and Visible are switched together so the hidden control cannot take
                ' focus.
                cmbCompanyType.Enabled = False
                cmbCompanyType.Visible = False
                ' The gender box becomes usable only on this branch; its Leave handler then
                ' insists on I, K or M.
                txtGender.Enabled = True
                txtGender.Visible = True
                lblCompanyType.Text = "Kjønn:"
            Else
                cmbCompanyType.Visible = False
                lblCompanyType.Visible = False
            End If
        Else
            'Firm
            If sSpecial = "NORSK_FENRATIA" Then
                'Added 09.10.2018
                cmbCompanyType.Enabled = True
                cmbCompanyType.Visible = True
                txtGender.Enabled = False
                txtGender.Visible = False
                lblCompanyType.Text = "Type bedrift:"
            Else
                cmbCompanyType.Visible = True
                lblCompanyType.Visible = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' bExit starts True so the form hides when nothing changed or the user confirms the discard;
    ''' CheckIfChangesAreDone clears it when the user chooses to keep editing.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		bExit = True
		CheckIfChangesAreDone()
		If bExit Then
			Me.Hide()
		End If
	End Sub
    ''' <summary>
    ''' OK does not call StoreLocalVariables; it only flags the values for storing and hides the
    ''' form.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        bStoreInfo = True
		Me.Hide()
	End Sub
	''' <summary>
	''' Use flags storing and refreshes the snapshot but leaves the form open, so a later Cancel
	''' compares against the values as they were when Use was pressed.
	''' </summary>
	Private Sub cmdUse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUse.Click
		StoreLocalVariables()
		bStoreInfo = True
	End Sub
	''' <summary>
	''' Public so values loaded into the controls can be recorded as the baseline; because of Trim,
	''' added leading or trailing spaces alone never count as a change.
	''' </summary>
	Public Sub StoreLocalVariables()
		sLocalName = Trim(txtName.Text)
		sLocalAdr1 = Trim(txtAddress1.Text)
		sLocalAdr2 = Trim(txtAddress2.Text)
		sLocalAdr3 = Trim(txtAddress3.Text)
		sLocalZip = Trim(txtZipCode.Text)
		sLocalCity = Trim(txtCity.Text)
        sLocalGender = Trim(txtGender.Text) 'Added 09.10.2018
		' SelectedIndex is narrowed to Short implicitly, which Option Strict Off allows; -1 means
		' nothing is selected.
		iLocalType = cmbType.SelectedIndex
		iLocalCompanyType = cmbCompanyType.SelectedIndex
	End Sub
	''' <summary>
	''' Reverse of StoreLocalVariables, called only after the user confirms discarding; the controls
	''' end up holding the trimmed values.
	''' </summary>
	Private Sub ResetVariables()
		txtName.Text = sLocalName
		txtAddress1.Text = sLocalAdr1
		txtAddress2.Text = sLocalAdr2
		txtAddress3.Text = sLocalAdr3
		txtZipCode.Text = sLocalZip
		txtCity.Text = sLocalCity
        txtGender.Text = sLocalGender
		' Setting the index raises SelectedIndexChanged when it differs, which reapplies the
		' person or firm layout for the restored type.
		cmbType.SelectedIndex = iLocalType
		cmbCompanyType.SelectedIndex = iLocalCompanyType
	End Sub
	
	''' <summary>
	''' Compares each trimmed control with its snapshot, and any difference sets bAskForDiscard.
	''' Example: snapshot name "Oslo AS" and box text " Oslo AS " are equal after Trim, so no prompt
	''' appears.
	''' </summary>
	Private Sub CheckIfChangesAreDone()
		Dim bAskForDiscard As Boolean
		Dim nReply As Short
		Dim bExitLoop As Boolean
		
		bAskForDiscard = False
		If sLocalName <> Trim(txtName.Text) Then
			bAskForDiscard = True
		End If
		If sLocalAdr1 <> Trim(txtAddress1.Text) Then
			bAskForDiscard = True
		End If
		If sLocalAdr2 <> Trim(txtAddress2.Text) Then
			bAskForDiscard = True
		End If
		If sLocalAdr3 <> Trim(txtAddress3.Text) Then
			bAskForDiscard = True
		End If
		If sLocalZip <> Trim(txtZipCode.Text) Then
			bAskForDiscard = True
		End If
		If sLocalCity <> Trim(txtCity.Text) Then
			bAskForDiscard = True
		End If

        'Changed 09.10.2018
        If sSpecial = "NORSK_FENRATIA" Then
            ' For NORSK_FENRATIA only the field shown for the chosen type counts: gender for a
            ' person (index 0), company type for a firm, so edits to the hidden one never prompt.
            If iLocalType <> cmbType.SelectedIndex Then
                bAskForDiscard = True
            End If
            If cmbType.SelectedIndex = 0 Then
                'Person
                If sLocalGender <> Trim(txtGender.Text) Then
                    bAskForDiscard = True
                End If
            Else
                'Firm
                If iLocalCompanyType <> cmbCompanyType.SelectedIndex Then
                    bAskForDiscard = True
                End If
            End If
        Else
            ' Without NORSK_FENRATIA, both type and company type count and gender is never
            ' compared.
            If iLocalType <> cmbType.SelectedIndex Then
                bAskForDiscard = True
            End If
            If iLocalCompanyType <> cmbCompanyType.SelectedIndex Then
                bAskForDiscard = True
            End If
        End If

		If bAskForDiscard Then
			' Yes restores the snapshot and lets Cancel hide the form; No keeps the edits on
			' screen and clears bExit so Cancel leaves the form open.
			nReply = MsgBox("Informasjonen er endret." & vbCrLf & "Ønsker du å avbryte uten å lagre informasjonen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "INFORMASJON ENDRET")
			If nReply = MsgBoxResult.Yes Then
				'Avbryte
				'cmdCancel
				Call ResetVariables()
				bExit = True
				
			Else
				'Lagre
				'cmdOK
				bExit = False
			End If
			
		End If
	End Sub


    Private Sub frmDRADERANameAddress_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call FormvbStyle(Me, "dollar.jpg", 550, 110)
        Call FormLRSCaptions(Me)

    End Sub
	
	''' <summary>
	''' Selecting the whole text on entry lets typing replace the old value; the Enter handlers
	''' below do the same for their boxes.
	''' </summary>
	Private Sub txtAddress1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAddress1.Enter
        txtAddress1.SelectionStart = 0
		txtAddress1.SelectionLength = Len(txtAddress1.Text)
	End Sub
	
	Private Sub txtAddress2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAddress2.Enter
        txtAddress2.SelectionStart = 0
		txtAddress2.SelectionLength = Len(txtAddress2.Text)
	End Sub
	
	Private Sub txtAddress3_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAddress3.Enter
        txtAddress3.SelectionStart = 0
		txtAddress3.SelectionLength = Len(txtAddress3.Text)
	End Sub
	
	Private Sub txtZipCode_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZipCode.Enter
        txtZipCode.SelectionStart = 0
		txtZipCode.SelectionLength = Len(txtZipCode.Text)
	End Sub
	
	Private Sub txtCity_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCity.Enter
        txtCity.SelectionStart = 0
		txtCity.SelectionLength = Len(txtCity.Text)
	End Sub
	
	Private Sub txtName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtName.Enter
        txtName.SelectionStart = 0
		txtName.SelectionLength = Len(txtName.Text)
	End Sub


    Private Sub txtGender_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtGender.Enter
        txtGender.SelectionStart = 0
        txtGender.SelectionLength = Len(txtGender.Text)
    End Sub

    ''' <summary>
    ''' The test is exact and case-sensitive, so "k", an empty box or "K " all fail. Focus then puts
    ''' the caret back in the box for correction.
    ''' </summary>
    Private Sub txtGender_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtGender.Leave
        If txtGender.Text <> "I" And txtGender.Text <> "K" And txtGender.Text <> "M" Then
            MsgBox("Ugyldig verdi lagt inn som kjønn." & vbCrLf & vbCrLf & "Gyldige verdier er:" & vbCrLf & _
                    "I = Kjønn ikke speisfisert/Not specified" & vbCrLf & _
                    "K = Kvinne/Female" & vbCrLf & _
                    "M = Mann/Male", MsgBoxStyle.Critical, "Feil verdi")
            txtGender.Focus()

        End If

    End Sub
End Class
