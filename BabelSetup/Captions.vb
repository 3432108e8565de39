Option Strict Off
Option Explicit On
''' <summary>
''' The setup forms' captions. The core's FormLRSCaptions picks the texts that stand for language
''' strings and asks the core's LRS, which has none of them and gives the number back as
''' "&lt;number&gt; languagestring is missing."; the setup's own texts are in lrs_Setup, so each of
''' those is asked of it.
''' </summary>
Friend Module Captions

    Public Sub FormLRSCaptions(ByRef frm As Form)
        vb_Utils.FormLRSCaptions(frm)
        frm.Text = SetupText(frm.Text)
        ControlTexts(frm)
    End Sub

    Private Sub ControlTexts(ByVal oParent As Control)
        For Each oControl As Control In oParent.Controls
            Dim sText As String = SetupText(oControl.Text)
            If sText <> oControl.Text Then oControl.Text = sText
            If TypeOf oControl Is ToolStrip Then ItemTexts(CType(oControl, ToolStrip).Items)
            ControlTexts(oControl)
        Next
    End Sub

    Private Sub ItemTexts(ByVal oItems As ToolStripItemCollection)
        For Each oItem As ToolStripItem In oItems
            oItem.Text = SetupText(oItem.Text)
            oItem.ToolTipText = SetupText(oItem.ToolTipText)
            If TypeOf oItem Is ToolStripDropDownItem Then ItemTexts(CType(oItem, ToolStripDropDownItem).DropDownItems)
        Next
    End Sub

    Private Function SetupText(ByVal sText As String) As String
        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(If(sText, ""), "^(\d+) languagestring is missing\.$")
        If m.Success Then Return LRS(CLng(m.Groups(1).Value))
        Return sText
    End Function

End Module
