Option Strict Off
Option Explicit On

Partial Friend Class frmMATCH_DiffNew

    ''' <summary>
    ''' Lists the client's quick posting accounts (GetQuickPostingAccounts: 0 Name, 1 Pattern,
    ''' 2 Type, 3 Txt, 4 Function), at most 24 of them.
    ''' </summary>
    Public Sub QuickPostingAccounts(ByRef aAccounts(,) As String)
        Dim i As Integer

        aQuickPostings = aAccounts
        lstQuickPostings.Items.Clear()
        lstToAccount.Items.Clear()
        If Not Array_IsEmpty(aAccounts) Then
            For i = 0 To Math.Min(UBound(aAccounts, 2), 23)
                lstQuickPostings.Items.Add(aAccounts(0, i))
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Takes the choice: a quick posting gives Action 2 with its account, type and text, or 3 for
    ''' the observation account (Function NOMATCH); a customer gives Action 4 with the customer as
    ''' Account; nothing chosen gives 0. The dialog is then closed.
    ''' </summary>
    Private Sub TheChoiceIsMade()
        Dim i As Integer

        lAction = 0
        If lstQuickPostings.SelectedIndex > -1 Then
            i = lstQuickPostings.SelectedIndex
            sAccount = aQuickPostings(1, i)
            sAccountType = aQuickPostings(2, i)
            sSpreadText = aQuickPostings(3, i)
            If aQuickPostings(4, i) = "NOMATCH" Then
                lAction = 3
            Else
                lAction = 2
            End If
        ElseIf lstToAccount.SelectedIndex > -1 Then
            sAccount = CStr(lstToAccount.SelectedItem)
            sAccountType = "1"
            sSpreadText = ""
            lAction = 4
        End If

        Me.Close()
    End Sub

End Class
