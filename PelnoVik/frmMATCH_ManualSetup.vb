Option Strict Off
Option Explicit On

''' <summary>
''' Setup of manual matching: whether the payments are matched against the open items in the ERP
''' system (ManMatchFromERP), and the base of the unique ERP id given to each payment. The caller
''' reads chkMatchARItem and txtERPID when WasFormCanceled is False, and stores them on the profile.
''' </summary>
Friend Class frmMATCH_ManualSetup
    Inherits System.Windows.Forms.Form

    Public WasFormCanceled As Boolean = True

    Private Sub frmMATCH_ManualSetup_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim bJumpToNext As Boolean
        Dim sMatchedColumns As String = ""
        Dim sColumnsToEnterData As String = ""
        Dim bOmitPayments As Boolean
        Dim bDeductMatched As Boolean
        Dim bAllowDifferenceInCurrency As Boolean
        Dim sERPPaymentID As String = ""
        Dim bManMatchFromERP As Boolean

        WasFormCanceled = True
        bb_utils.RestoreManualSetup(bJumpToNext, sMatchedColumns, sColumnsToEnterData, bOmitPayments, bDeductMatched, bAllowDifferenceInCurrency, sERPPaymentID, bManMatchFromERP, , , , , , , True)
        If bManMatchFromERP Then
            chkMatchARItem.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            chkMatchARItem.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
        txtERPID.Text = sERPPaymentID
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        WasFormCanceled = False
        Me.Hide()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        WasFormCanceled = True
        Me.Hide()
    End Sub

End Class
