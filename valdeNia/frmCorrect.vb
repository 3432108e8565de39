' Runs a modal correction dialog for one payment record, whose buttons close the form and leave a
' numeric outcome in iReturnValue for the caller to read. The bank, "other" and name/address
' sub-dialogs are handed in through the Pass methods and shown modally from the buttons. Only the
' name/address dialog's edited text is copied back into this form. When any text field gets focus,
' its Tag text is put in lblErrMessage, and PrepareErrorMessage turns a leading E or W into an
' icon and red text before removing that character. Option Compare Text makes the "E"/"W" tests
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmCorrect
	Inherits System.Windows.Forms.Form
	
	Public BabelFiles_Renamed As BabelFiles
	Public Filename As String
	''' <summary>
	''' Outcome code set by the buttons: 1 next, 2 delete, 3 cancel, 4 cancel this, 5 print. It
	''' holds 0 by default until one of those buttons sets it.
	''' </summary>
	Public iReturnValue As Short
	''' <summary>
	''' The three sub-dialogs must be supplied through the matching Pass method before the button
	''' that shows them is clicked.
	''' </summary>
	Private frmCorrectBank As frmCorrectBank
	Private frmCorrectOther As frmCorrectOther
	Private frmCorrectNameAddress As frmCorrectNameAddress
	
	Private Sub thisForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Draws four orange separator lines across the form, from x 9 to x 701, at fixed pixel
        ' heights. They are redrawn on every paint.
        e.Graphics.DrawLine(Pens.Orange, 9, 106, 701, 106)
        e.Graphics.DrawLine(Pens.Orange, 9, 160, 701, 160)
        e.Graphics.DrawLine(Pens.Orange, 9, 283, 701, 283)
        e.Graphics.DrawLine(Pens.Orange, 9, 304, 701, 304)
    End Sub
	
	Public Sub PassfrmCorrectBank(ByVal frm As frmCorrectBank)
		frmCorrectBank = frm
	End Sub
	
	Public Sub PassfrmCorrectOther(ByVal frm As frmCorrectOther)
		frmCorrectOther = frm
	End Sub
	
	Public Sub PassfrmCorrectNameAddress(ByVal frm As frmCorrectNameAddress)
		frmCorrectNameAddress = frm
	End Sub
	
    Private Sub cmdBankInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBankInfo.Click
        ' Mode 1 shows the bank dialog modally, with this form as owner.
        VB6.ShowForm(frmCorrectBank, 1, Me)
    End Sub
	
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' DefaultButton2 makes No the default, so pressing Enter does not cancel. Answering No
        ' leaves the form open and iReturnValue unchanged.
        If MsgBox(LRS(60119), MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
            Me.Close()
            iReturnValue = 3
        Else
        End If
    End Sub
	
    Private Sub cmdCancelThis_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancelThis.Click
        ' Same confirmation as cmdCancel, but a Yes records 4 instead of 3.
        If MsgBox(LRS(60119), MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
            Me.Close()
            iReturnValue = 4
        Else
        End If
    End Sub
	
    Private Sub cmdDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Click
        ' Unlike the cancel buttons, delete closes without asking.
        Me.Close()
        iReturnValue = 2
    End Sub
	

    Private Sub cmdENameAdress_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdENameAdress.Click
        Dim sString1 As String

        ' The offsets are added in twips and converted back to pixels. At 96 DPI (15 twips per
        ' pixel), 3000 twips places the dialog 200 pixels below this form's top and 100 twips
        ' about 7 pixels right of its left edge.
        frmCorrectNameAddress.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + 3000)
        frmCorrectNameAddress.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + 100)
        ' Each selection length is set to its box's full text length, so if the selection starts
        ' at 0 the existing value is highlighted and can be typed over.
        frmCorrectNameAddress.txtName.SelectionLength = Len(frmCorrectNameAddress.txtName.Text)
        frmCorrectNameAddress.txtAdr1.SelectionLength = Len(frmCorrectNameAddress.txtAdr1.Text)
        frmCorrectNameAddress.txtAdr2.SelectionLength = Len(frmCorrectNameAddress.txtAdr2.Text)
        frmCorrectNameAddress.txtAdr3.SelectionLength = Len(frmCorrectNameAddress.txtAdr3.Text)
        frmCorrectNameAddress.txtZIP.SelectionLength = Len(frmCorrectNameAddress.txtZIP.Text)
        frmCorrectNameAddress.txtCity.SelectionLength = Len(frmCorrectNameAddress.txtCity.Text)

        ' The modal show blocks until the dialog closes, so the lines below read the values as the
        ' user left them.
        VB6.ShowForm(frmCorrectNameAddress, 1, Me)

        ' Builds five lines: name, three address lines, then ZIP and city on one line separated by
        ' a space. For example, "Ann", "Road 1", "", "", "0150" and "Oslo" give Ann / Road 1 /
        ' blank / blank / "0150 Oslo".
        sString1 = frmCorrectNameAddress.txtName.Text & vbNewLine & frmCorrectNameAddress.txtAdr1.Text & vbNewLine & frmCorrectNameAddress.txtAdr2.Text
        sString1 = sString1 & vbNewLine & frmCorrectNameAddress.txtAdr3.Text & vbNewLine & frmCorrectNameAddress.txtZIP.Text
        sString1 = sString1 & " " & frmCorrectNameAddress.txtCity.Text
        Me.txtE_Name_Adress.Text = sString1
    End Sub
	
    Private Sub cmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        Me.Close()
        iReturnValue = 1
    End Sub
	
    Private Sub cmdOtherInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOtherInfo.Click
        ' At 96 DPI, 1500 twips is 100 pixels, so this dialog opens higher than the name/address
        ' one.
        frmCorrectOther.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + 1500)
        frmCorrectOther.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + 100)
        VB6.ShowForm(frmCorrectOther, 1, Me)
    End Sub
	
    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click
        Me.Close()
        iReturnValue = 5
    End Sub
	
    Private Sub frmCorrect_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "", 0, 110)
        FormLRSCaptions(Me)

    End Sub
	
	Private Sub sprInvoices_GotFocus()


		' Handles whatever is already in lblErrMessage, without first loading any Tag text.
		PrepareErrorMessage()
		
	End Sub
    Private Sub cmdCancel_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Enter

        ' Eighty spaces clear the message. PrepareErrorMessage then matches neither marker and
        ' only drops one space, so the icons keep whatever visibility they had before.
        lblErrMessage.Text = Space(80)
        PrepareErrorMessage()

    End Sub

    Private Sub cmdCancelThis_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancelThis.Enter
        lblErrMessage.Text = Space(80)
        PrepareErrorMessage()

    End Sub

    Private Sub cmdDelete_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDelete.Enter
        lblErrMessage.Text = Space(80)
        PrepareErrorMessage()

    End Sub

    Private Sub cmdNext_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Enter
        lblErrMessage.Text = Space(80)

        PrepareErrorMessage()

    End Sub

    Private Sub txtFilename_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFilename.Enter
        ' The Tag text is expected to start with a one-character severity marker, which
        ' PrepareErrorMessage removes.
        lblErrMessage.Text = txtFilename.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtTotalAmount_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTotalAmount.Enter
        lblErrMessage.Text = txtTotalAmount.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtNoOfpayments_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtNoOfPayments.Enter
        lblErrMessage.Text = txtNoOfPayments.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtI_Name_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtI_Name.Enter
        lblErrMessage.Text = txtI_Name.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtI_Account_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtI_Account.Enter
        lblErrMessage.Text = txtI_Account.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtCompanyNo_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCompanyNo.Enter
        lblErrMessage.Text = txtCompanyNo.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtPayOwnRef_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPayOwnRef.Enter
        lblErrMessage.Text = txtPayOwnRef.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtE_Name_Adress_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtE_Name_Adress.Enter
        lblErrMessage.Text = txtE_Name_Adress.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtE_Account_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtE_Account.Enter
        lblErrMessage.Text = txtE_Account.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtPayMON_InvoiceAmount_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPayMON_InvoiceAmount.Enter
        lblErrMessage.Text = txtPayMON_InvoiceAmount.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtMON_InvoiceCurrency_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMON_InvoiceCurrency.Enter
        lblErrMessage.Text = txtMON_InvoiceCurrency.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtPayType_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPayType.Enter
        lblErrMessage.Text = txtPayType.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtInvMON_InvoiceAmount_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInvMON_InvoiceAmount.Enter
        lblErrMessage.Text = txtInvMON_InvoiceAmount.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtInvMON_InvoiceAmount_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtInvMON_InvoiceAmount.Validating

        Dim Cancel As Boolean = eventArgs.Cancel
        eventArgs.Cancel = Cancel

        ' Declares two Double locals; the handler leaves Cancel as it was, so validation never
        ' blocks the focus change.
        Dim ua, ub As Double

    End Sub

    Private Sub txtInvOwnRef_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInvOwnRef.Enter
        lblErrMessage.Text = txtInvOwnRef.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

    Private Sub txtFreetext_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFreetext.Enter
        lblErrMessage.Text = txtFreetext.Tag
        PrepareErrorMessage()

        SelectAllText()

    End Sub

	Public Sub sprInvoices_LeaveRow(ByVal Row As Integer, ByVal RowWasLast As Boolean, ByVal RowChanged As Boolean, ByVal AllCellsHaveData As Boolean, ByVal NewRow As Integer, ByVal NewRowIsLast As Integer, ByRef Cancel As Boolean)
		
		Dim oSpread As Object
		
		' Only a positive NewRow is handled; a row of 0 or less leaves the three boxes untouched.
		' Columns 1, 2 and 3 of the new row go to the invoice amount, own reference and free text
		' boxes.
		If NewRow > 0 Then
			oSpread.Col = 1
			oSpread.Row = NewRow
			txtInvMON_InvoiceAmount.Text = oSpread.Text
			oSpread.Col = 2
			txtInvOwnRef.Text = oSpread.Text
			oSpread.Col = 3
			txtFreetext.Text = oSpread.Text
		End If
		
		oSpread = Nothing
		
	End Sub
	
	''' <summary>
	''' Reads the first character of lblErrMessage: "E" shows Image2(19) and hides the exclamation
	''' image, "W" does the reverse, and both turn the text red. Any other first character leaves
	''' the images and colour as they were. For example, "WCheck amount" shows the exclamation image
	''' and leaves "Check amount".
	''' </summary>
	Private Function PrepareErrorMessage() As Object
		
		If Strings.Left(lblErrMessage.Text, 1) = "E" Then
			Image2(19).Visible = True
			imgExclamation(19).Visible = False
			
			lblErrMessage.ForeColor = System.Drawing.Color.Red
		ElseIf Strings.Left(lblErrMessage.Text, 1) = "W" Then 
			Image2(19).Visible = False
			imgExclamation(19).Visible = True
			
			lblErrMessage.ForeColor = System.Drawing.Color.Red
		End If
		' The first character is removed whether or not it was a marker, so every message put here
		' must carry a leading character. Mid on an empty string returns an empty string.
		lblErrMessage.Text = Mid(lblErrMessage.Text, 2)
		
	End Function
End Class
