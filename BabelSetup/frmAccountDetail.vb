' Edits one account's detail fields in a form that is hidden rather than closed, so the instance
' stays alive for the caller to query afterwards. Every tracked text box's TextChanged sets one
' shared dirty flag. Load clears that flag last. Cancel and the window's close button ask for
' confirmation only when the flag is set, while OK hides without clearing it, so AnythingChanged
' still reports edits. The account and client ids must be set through the setters before the
' OCR-settings or dimensions buttons are used, because those buttons pass the ids on to child
' forms they create and close.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports Microsoft.VisualBasic.Compatibility.VB6.Support
Friend Class frmAccountDetail
    Inherits System.Windows.Forms.Form
    Dim frmAccountOCRSettings As frmAccountOCRSettings
    ''' <summary>
    ''' Dirty flag shared by all TextChanged handlers and read by the Cancel path and by
    ''' AnythingChanged.
    ''' </summary>
    Dim bAnythingChanged As Boolean
    ''' <summary>
    ''' Stays 0 until SetAccount_ID is called, and 0 is what the child forms receive if it never is.
    ''' </summary>
    Dim iAccount_ID As Integer
    Dim iClient_ID As Integer

    Sub SetAccount_ID(ByVal iA_Id As Integer)
        iAccount_ID = iA_Id
    End Sub
    Sub SetClient_ID(ByVal iC_Id As Integer)
        iClient_ID = iC_Id
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click

        If bAnythingChanged = True Then
            ' On No nothing changes: the form stays visible and the flag stays set, so the next
            ' Cancel asks again.
            If MsgBox(LRS(60011) & " " & Trim(txtAccountNo.Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "PelnoVik") = MsgBoxResult.Yes Then
                bAnythingChanged = False
                Me.Hide()
            End If
        Else
            bAnythingChanged = False
            Me.Hide()
        End If


    End Sub
    Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click

    End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click

        Me.Hide()

	End Sub
    Private Sub cmdOCRSettings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOCRSettings.Click
        ' A fresh instance is built on each click, so nothing from an earlier opening carries
        ' over.
        frmAccountOCRSettings = New frmAccountOCRSettings
        frmAccountOCRSettings.SetAccount_ID(iAccount_ID)
        frmAccountOCRSettings.SetClient_ID(iClient_ID)
        ShowForm(frmAccountOCRSettings, 1, Me)
        ' Runs once ShowForm returns, and the reference is then dropped.
        frmAccountOCRSettings.Close()
        frmAccountOCRSettings = Nothing
    End Sub
	
	Public Sub frmAccountDetail_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Dim oControl As System.Windows.Forms.Control

		FormvbStyle(Me, "dollar.jpg", 500, 110)
		FormLRSCaptions(Me)

        For Each oControl In Me.Controls
            If TypeName(oControl) = "PictureBox" Then
                ' Only a PictureBox at the form's origin is used. If several qualify, the last one
                ' found becomes the label's parent.
                If oControl.Left = 0 And oControl.Top = 0 Then
                    'Have to change position to be able to set transparent
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    lblHeading.Parent = oControl
                End If
            End If
        Next oControl

        FormSelectAllTextboxs(Me)
		
		' Cleared last so that TextChanged events raised while the form was filled or styled do
		' not count as user edits.
		bAnythingChanged = False
	End Sub
	
	Private Sub frmAccountDetail_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		
		' Only a user close on a visible form is intercepted. The close is cancelled and routed
		' through the Cancel logic, so the form is hidden instead of disposed, and closes for
		' other reasons pass through.
		If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
			Cancel = True 'DON'T LET THE USER UNLOAD
			cmdCancel_Click(CmdCancel, New System.EventArgs())
		End If
		
		' The local copy must be written back, since changing it alone would not cancel the close.
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub txtAccountCountryCode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAccountCountryCode.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtAccountNo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAccountNo.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtAvtalegiro_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAvtalegiro.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtBankGL_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBankGL.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtContractNo_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtContractNo.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtConverted_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtConverted.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtResultGL_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtResultGL.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtSWIFTAdr_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSWIFTAdr.TextChanged
		bAnythingChanged = True
	End Sub
	
	Private Sub txtCurrencyCode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrencyCode.TextChanged
		bAnythingChanged = True
	End Sub
	
    Private Sub txtDebitAccountCountryCode_TextChanged(sender As Object, e As EventArgs) Handles txtDebitAccountCountryCode.TextChanged
        bAnythingChanged = True
    End Sub

    Private Sub txtDebitAccountCountryCode_Change()
        bAnythingChanged = True
    End Sub
	''' <summary>
	''' Still true after OK, because cmdOK_Click hides the form without clearing the flag.
	''' </summary>
	Public Function AnythingChanged() As Boolean
		AnythingChanged = bAnythingChanged
	End Function
	Public Function ResetAnythingChanged()
		bAnythingChanged = False
	End Function

    Private Sub cmdDimensionsBank_Click(sender As System.Object, e As System.EventArgs) Handles cmdDimensionsBank.Click
        Dim frmDimensions As New frmDimensions
        frmDimensions.SetAccount_ID(iAccount_ID)
        frmDimensions.SetClient_ID(iClient_ID)
        frmDimensions.ShowDialog()
        frmDimensions.Close()
        frmDimensions = Nothing
    End Sub

    Private Sub cmdDimensionsResult_Click(sender As System.Object, e As System.EventArgs) Handles cmdDimensionsResult.Click
        Dim frmDimensions As New frmDimensions
        ' Differs from the bank button only in which setter receives the account id.
        frmDimensions.SetResultAccount_ID(iAccount_ID)
        frmDimensions.SetClient_ID(iClient_ID)
        frmDimensions.ShowDialog()
        frmDimensions.Close()
        frmDimensions = Nothing
    End Sub
End Class
