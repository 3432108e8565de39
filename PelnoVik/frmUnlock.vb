' Shows a list of locked payments found by frmMATCH_Manual and lets the user unlock them. Load and
' refresh each build one list entry per payment, joining its first two fields with a space, or
' show a placeholder when nothing is locked. OK unlocks through the matching form and then
' refreshes the list.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Windows.Forms
Friend Class frmUnlock
	Inherits System.Windows.Forms.Form
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
		
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        frmMATCH_Manual.UnlockPayment(1, 1, 1, True)
		
        ' Rerunning the refresh handler rebuilds the list so it shows what is still locked after
        ' the unlock.
        cmdRefresh_Click(cmdRefresh, New System.EventArgs())
		
	End Sub
	
	Private Sub cmdRefresh_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefresh.Click
		Dim iCounter As Short
		
        Dim aLockedPayments(,) As Object
        aLockedPayments = frmMATCH_Manual.FindPaymentsLocked(True, False)
		
		' Clearing first keeps repeated refreshes from stacking entries, while the load handler
		' adds to the list without clearing.
		lstUsers.Items.Clear()
		If Not Array_IsEmpty(aLockedPayments) Then
			' Each payment sits in one column of the array's second dimension, so three payments
			' give indexes 0 To 2.
			For iCounter = 0 To UBound(aLockedPayments, 2)
				lstUsers.Items.Add(aLockedPayments(0, iCounter) & " " & aLockedPayments(1, iCounter))
			Next iCounter
		Else
			lstUsers.Items.Add("No payments locked")
		End If
		
	End Sub
	
	Private Sub frmUnlock_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim sMsg As String
		Dim iCounter As Short
		
        Call FormvbStyle(Me, "dollar.jpg", 0, 110)
        Call FormLRSCaptions(Me)

        sMsg = LRS(60185, Nothing, Nothing, Nothing)
        ' The first two strings are joined with no separator, and a blank line comes before the
        ' third.
        sMsg = sMsg & LRS(60186, Nothing, Nothing, Nothing) & vbCrLf & vbCrLf
        sMsg = sMsg & LRS(60187, Nothing, Nothing, Nothing) & vbCrLf
        lblCustom.Text = sMsg

        ' Fill Operator-listbox
        Dim aLockedPayments(,) As Object
        aLockedPayments = frmMATCH_Manual.FindPaymentsLocked(True, False)
		
		If Not Array_IsEmpty(aLockedPayments) Then
			For iCounter = 0 To UBound(aLockedPayments, 2)
				lstUsers.Items.Add(aLockedPayments(0, iCounter) & " " & aLockedPayments(1, iCounter))
			Next iCounter
		Else
			lstUsers.Items.Add(LRS(60188, Nothing, Nothing, Nothing))
		End If
		
	End Sub
End Class
