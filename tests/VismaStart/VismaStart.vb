' The tests' start of Visma mode. Visma mode reads its job from the process's command line
' (VismaCommandLine), which a test can't set in its own process, so VismaTests.vb starts this
' program with the command line of its job. It does what PelnoVik's Sub Main does with a Visma
' command line once the licence has passed (which it never does here: see README): it opens
' frmVisma_Start, whose Load runs the job (/U, /D), or else the setup, frmVisma_Setup, where it
' chooses the menu item named by the environment's VismaStart_Menu. The modal windows on the way are
' answered as a user would: a grid of payments by its Export/OK button, the log by closing it, a
' message box by closing it. What they showed is written to the standard output, then the status
' box of frmVisma_Start.
Imports System.Windows.Forms

Module VismaStart

    Sub Main()
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick, AddressOf Answer
        oTimer.Start()
        Dim oCommandLine As New PelnoVik.VismaCommandLine
        If oCommandLine.IsExport Or oCommandLine.IsImport Then
            Dim frm As New PelnoVik.frmVisma_Start
            frm.Show()
            Console.WriteLine("STATUS: " & frm.txtStatus.Text)
        Else
            ' The setup, where the user chooses the menu item that VismaStart_Menu names.
            Dim frm As New PelnoVik.frmVisma_Setup
            frm.Show()
            MenuItem(frm.Controls.OfType(Of MenuStrip).Single.Items, Environment.GetEnvironmentVariable("VismaStart_Menu")).PerformClick()
        End If
    End Sub

    Private Function MenuItem(ByVal oItems As ToolStripItemCollection, ByVal sName As String) As ToolStripMenuItem
        For Each oItem As ToolStripMenuItem In oItems.OfType(Of ToolStripMenuItem)
            If oItem.Name = sName Then Return oItem
            If MenuItem(oItem.DropDownItems, sName) IsNot Nothing Then Return MenuItem(oItem.DropDownItems, sName)
        Next
        Return Nothing
    End Function

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not frm.Visible Then Continue For
            If TypeOf frm Is PelnoVik.frmVisma_GridPayments Then
                Dim oGrid As PelnoVik.frmVisma_GridPayments = frm
                For Each oRow As DataGridViewRow In oGrid.gridClientPayments.Rows
                    Console.WriteLine("GRID: " & String.Join(" | ", oRow.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(If(c.Value, "")))))
                Next
                oGrid.cmdExport.PerformClick()
            ElseIf TypeOf frm Is PelnoVik.frmVisma_LogView Then
                Dim oLog As PelnoVik.frmVisma_LogView = frm
                Console.WriteLine("LOG: " & oLog.txtLogFile.Text & vbLf & oLog.txtLog.Text)
                frm.Close()
            ElseIf frm.GetType.Name.Contains("MessageBox") Then
                ' Mono's message box keeps its text in a field of its own.
                Console.WriteLine("MESSAGE: " & CStr(frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(frm)))
                frm.Close()
            End If
        Next
    End Sub

End Module
