''' <summary>
''' Dialog that shows caller-supplied client, bank partner and account values and lets the user pick
''' a profile from a list. After it hides, the caller reads the chosen index and its text, where -1
''' means cancelled.
''' </summary>
Friend Class frmVisma_SelectProfile
	Dim sClientNumber As String
	Dim sBankPartnerID As String
	Dim sAccountNumber As String
	Dim iSelected As Short

	Private Sub frmVisma_SelectProfile_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormLRSCaptions(Me)
		FormVismaStyle(Me, "", 650)
		' Reset on each load so an earlier choice never carries over.
		iSelected = -1
	End Sub
	Public Sub SetClientNumber(ByRef sCN As String)
		Dim oClientNumber As Object = sCN
		txtClientNumber.Text = sCN
	End Sub
	Public Sub SetBankPartnerID(ByRef sBP As String)
		sBankPartnerID = sBP
		txtBankPartner.Text = sBP
	End Sub
    Public Sub SetAccountNumber(ByRef sAC As String)
        sAccountNumber = sAC
        txtAccountNumber.Text = sAC
    End Sub
    Public Function GetSelected() As Short
        GetSelected = iSelected
    End Function
    Public Function GetSelectedProfileGroupName() As String
        GetSelectedProfileGroupName = lstProfiles.Text
    End Function

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        iSelected = -1
        ' Hiding keeps the form and its list available to the caller's getters.
        Me.Hide()
    End Sub
    Private Sub cmdSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSelect.Click
        ' SelectedIndex is -1 when no row is highlighted, so Select without a choice reads like
        ' Cancel.
        iSelected = CShort(lstProfiles.SelectedIndex)
        Me.Hide()
    End Sub
End Class
