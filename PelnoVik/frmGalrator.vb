''' <summary>
''' Galrator's account search: finds the clients of the company set by SetCompanyID whose
''' accounts hold the digits typed, and lists each with its file setup.
''' </summary>
Friend Class frmGalrator
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the company whose profile each search loads, so SetCompanyID must run before a search.
    ''' </summary>
    Private iCompany_ID As Short

    Friend Function SetCompanyID(ByVal lID As Integer) As Boolean
        ' CShort throws an OverflowException for IDs outside -32768 to 32767, so the function then
        ' fails instead of returning True.
        iCompany_ID = CShort(lID)
        Return True
    End Function

    Private Sub frmGalrator_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "dollar.jpg", 0, 110)
        FormLRSCaptions(Me)
    End Sub

    Private Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSearch.Click
        Dim oProfile As New valdeNia.Profile
        ' Dots and spaces are removed, so "1234.56 789" searches as "123456789".
        Dim sSearch As String = Replace(Replace(Trim(txtAccount.Text), ".", ""), " ", "")

        lstResult.Items.Clear()
        ' Empty input leaves the list cleared and skips loading the profile.
        If EmptyString(sSearch) Then Exit Sub
        oProfile.Load(iCompany_ID)
        For Each oFileSetup As valdeNia.FileSetup In oProfile.FileSetups
            For Each oClient As valdeNia.Client In oFileSetup.Clients
                For Each oAccount As valdeNia.Account In oClient.Accounts
                    ' InStr tests for a substring, so the digits may match anywhere in the account
                    ' number.
                    If InStr(oAccount.Account, sSearch) > 0 Then
                        lstResult.Items.Add(oAccount.Account & "  " & oClient.ClientNo & " " & oClient.Name & "  (" & oFileSetup.ShortName & ")")
                    End If
                Next oAccount
            Next oClient
        Next oFileSetup
        ' Added only when no account matched.
        If lstResult.Items.Count = 0 Then lstResult.Items.Add("Ingen treff")
    End Sub

End Class
