Option Strict Off
Option Explicit On
''' <summary>
''' Printer of a report: the installed printers to choose from, or a choice at each run. The
''' report takes the selected printer when DialogResult is OK.
''' </summary>
Friend Class frmReportPrinter
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Lists the installed printers and selects sName, else the first one.
	''' </summary>
	Public Sub SelectPrinter(ByVal sName As String)
		Dim sPrinter As String

		lstPrinters.Items.Clear()
		For Each sPrinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
			lstPrinters.Items.Add(sPrinter)
		Next
		lstPrinters.SelectedIndex = lstPrinters.FindStringExact(sName)
		If lstPrinters.SelectedIndex = -1 And lstPrinters.Items.Count > 0 Then
			lstPrinters.SelectedIndex = 0
		End If
	End Sub
	Private Sub frmReportPrinter_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
		Me.Text = LRS(60275)
		lblPrinters.Text = LRS(60288)
		chkSelectPrinter.Text = LRS(60272)
		cmdCancel.Text = LRS(55002)
		If lstPrinters.Items.Count = 0 Then
			SelectPrinter("")
		End If
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Without a printer to store there is nothing to accept.
		If lstPrinters.SelectedIndex > -1 Then
			Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Else
			Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		End If
		Me.Hide()
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Hide()
	End Sub
End Class
