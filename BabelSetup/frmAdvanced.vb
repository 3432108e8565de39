' Advanced setup form: it opens modal dialogs for JCL text, codes and structured invoice search
' text, filling them from the shared oFilesetup object, keeps three log-level option buttons
' mutually exclusive and lets the user browse for a backup path. The caller should set the
' sequence-number type with SetSeqNoType before the user works the keep-clients box, because that
' value decides whether advice appears. OK hides the form and then calls SaveFormatAdvanced, while
' Cancel only hides it.
Option Strict Off
Option Explicit On
Friend Class frmAdvanced
    Inherits System.Windows.Forms.Form
    Dim iSeqNoType As Short
    ''' <summary>
    ''' The child forms are created once with this form and reused on every click, so their
    ''' instances survive between openings.
    ''' </summary>
    Private frmJCL As New frmJCL
    Private frmZenmeTro_TBIW_NBcodes As New frmZenmeTro_TBIW_NBcodes
    Private frmStructuredInvoice As New frmStructuredInvoice

    ''' <summary>
    ''' Stores the type that chkKeepClients_CheckStateChanged compares against 2; the ByRef argument
    ''' is only read.
    ''' </summary>
    Friend Function SetSeqNoType(ByRef i As Short) As Boolean
        iSeqNoType = i
    End Function

    Private Sub chkKeepClients_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkKeepClients.CheckStateChanged

        ' Advice appears only for type 2, and only when the box has just been cleared, not when it
        ' is set.
        If iSeqNoType = 2 Then
            ' Advice user to switch on chkKeepClients
            If chkKeepClients.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                ' Message 60461 gets two texts as arguments, then its %3 and %4 placeholders are
                ' replaced by two more texts, and every "&" is removed from the result.
                MsgBox(Replace(Replace(Replace(LRS(60461, LRS(60063), LRS(55008)), "%3", LRS(60108)), "%4", LRS(60239)), "&", ""), MsgBoxStyle.Information + MsgBoxStyle.OKOnly, LRS(60462))
            End If
        End If

    End Sub
    Private Sub cmdJCL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdJCL.Click

        frmJCL.Text = LRS(60133)
        frmJCL.lblPreJCL.Text = LRS(60134)
        frmJCL.lblPostJCL.Text = LRS(60135)
        frmJCL.lblCRLF.Text = LRS(60136)
        frmJCL.cmdCancel.Text = LRS(55002)
        frmJCL.txtPreJCL.Text = Trim(oFilesetup.PreJCL)
        frmJCL.txtPostJCL.Text = Trim(oFilesetup.PostJCL)
        ' The argument 1 shows the dialog modally, so this handler waits until it closes.
        Microsoft.VisualBasic.Compatibility.VB6.Support.ShowForm(frmJCL, 1, Me)
		
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        ' Just hide the form
        Me.Hide()

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Hide()
        SaveFormatAdvanced()
    End Sub
    Private Sub cmdNBCodes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNBCodes.Click

        Microsoft.VisualBasic.Compatibility.VB6.Support.ShowForm(frmZenmeTro_TBIW_NBcodes, 1, Me)

    End Sub

    Private Sub cmdStructuredText_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdStructuredText.Click

        frmStructuredInvoice.txtSearchText.Text = Trim(oFilesetup.StructText)
        ' Str puts a leading space before non-negative numbers, for example Str(5) gives " 5", so
        ' Trim is needed to get "5".
        frmStructuredInvoice.txtNoOfPos.Text = Trim(Str(oFilesetup.StructInvoicePos))

        frmStructuredInvoice.txtSearchTextNegative.Text = Trim(oFilesetup.StructTextNegative)
        frmStructuredInvoice.txtNoOfPosNegative.Text = Trim(Str(oFilesetup.StructInvoicePosNegative))

        FormSelectAllTextboxs(frmStructuredInvoice)

        frmStructuredInvoice.ShowDialog(Me)
        Exit Sub

    End Sub

    Private Sub frmAdvanced_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        FormvbStyle(Me, "dollar.jpg", 300, 110)
        FormLRSCaptions(Me)

    End Sub


    Private Sub optErrorsOnly_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optErrorsOnly.CheckedChanged

        ' Acts only on the button that became checked; clearing the other two fires their handlers
        ' with Checked False, so they do nothing and no loop follows.
        If eventSender.Checked Then
            If optErrorsOnly.Checked = True Then
                optErrorsWarnings.Checked = False
                optNone.Checked = False
            Else
                'Do nothing
            End If
        End If

    End Sub

    Private Sub optErrorsWarnings_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optErrorsWarnings.CheckedChanged

        If eventSender.Checked Then
            If optErrorsWarnings.Checked = True Then
                optErrorsOnly.Checked = False
                optNone.Checked = False
            Else
                'Do nothing
            End If
        End If

    End Sub

    Private Sub optNone_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optNone.CheckedChanged

        If eventSender.Checked Then

            If optNone.Checked = True Then
                optErrorsOnly.Checked = False
                optErrorsWarnings.Checked = False
            Else
                'Do nothing
            End If

        End If

    End Sub

    Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
        Dim sTmp As String
        Dim sFilename As String

        sTmp = BrowseForFilesOrFolders(txtBackupPath.Text, Me, LRS(60010), False)

        ' An empty result is treated as a cancelled browse, leaving the current path unchanged.
        If Len(sTmp) > 0 Then

            sFilename = sTmp

            txtBackupPath.Text = sFilename

        End If

    End Sub
End Class
