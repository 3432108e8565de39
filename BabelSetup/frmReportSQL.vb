Public Class frmReportSQL
	''' <summary>
	''' Report number, sort order and OCR flag are set through the Pass methods before the form is
	''' shown, and are handed to RetrieveSQLForReports when the standard SQL is rebuilt.
	''' </summary>
	Dim sReportNo As String
	Dim iSortOrder As Short
	Dim bIncludeOCR As Boolean
	''' <summary>
	''' Snapshot of the SQL parts and the activate flag, taken on load and on Save, and restored by
	''' Cancel.
	''' </summary>
	Dim sSavedSelect As String
	Dim sSavedWhere As String
	Dim sSavedOrderBy As String
	Dim bSavebeforeReport As Boolean
	Dim bActivateSpecialReport As Boolean
	Private Sub frmReportSQL_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		vb_Utils.FormvbStyle((Me), "", 400, 110)
		FormLRSCaptions((Me))

        sSavedSelect = txtSelect.Text
        sSavedWhere = txtWhere.Text
        sSavedOrderBy = txtOrderBy.Text
        bActivateSpecialReport = chkActivateSQL.Checked
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' When all three snapshots are empty (after a reset, or when the form opened blank), the
        ' text boxes are left as typed and the caller gets DialogResult.None.
        If sSavedSelect = "" And sSavedWhere = "" And sSavedOrderBy = "" Then
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            ' Otherwise the edits are rolled back to the last snapshot, and OK is still returned
            ' so the caller takes the restored values.
            Me.txtSelect.Text = sSavedSelect
            Me.txtWhere.Text = sSavedWhere
            Me.txtOrderBy.Text = sSavedOrderBy
            Me.chkActivateSQL.Checked = bActivateSpecialReport
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        ' The form is only hidden, so its fields and text survive for the next ShowDialog.
        Me.Hide()
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub
    Public Sub PassReportNo(ByVal sNo As String)
        sReportNo = sNo
    End Sub
    Public Sub PassSortOrder(ByVal iSort As Short)
        iSortOrder = iSort
    End Sub
    Public Sub PassIncludeOCR(ByVal bInclude As Boolean)
        bIncludeOCR = bInclude
    End Sub
    Public Sub PassSavebeforeReport(ByVal bSavebefore As Boolean)
        bSavebeforeReport = bSavebefore
    End Sub
    Public Sub PassReport(ByVal oRp As valdeNia.Report)
        ' Stores the report in the shared Setup.oReport rather than on this form.
        Setup.oReport = oRp
    End Sub
    Private Sub cmdResetStandard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResetStandard.Click
        Dim sSelect As String = ""
        Dim sWhere As String = ""
        Dim sOrderBy As String = ""
        Dim sNoCommand As String

        sNoCommand = Replace(RetrieveSQLForReports(BB_UseSQLServer(), sReportNo, iSortOrder, bIncludeOCR, bActivateSpecialReport, "",
                                                sSelect, sWhere, sOrderBy, ""), "@?@", "'")
        txtSelect.Text = sSelect
        txtWhere.Text = sWhere
        txtOrderBy.Text = sOrderBy
        ' Resetting also switches the special SQL off.
        chkActivateSQL.Checked = False

        ' Clearing the snapshots makes a later Cancel return None instead of restoring the
        ' previous custom SQL.
        sSavedSelect = ""
        sSavedWhere = ""
        sSavedOrderBy = ""

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Later Cancels restore these values.
        sSavedSelect = txtSelect.Text
        sSavedWhere = txtWhere.Text
        sSavedOrderBy = txtOrderBy.Text
        bActivateSpecialReport = chkActivateSQL.Checked

    End Sub
End Class
