' Wizard page that lists the reports held in a valdeNia.FileSetup and lets the user add, change or
' remove them. Each list entry keeps the report's Index in its ItemData, and that is how a
' selection is mapped back to the Reports collection. Change and Add fill the shared
' frmReportAdvanced and frmReportSQL dialogs, either from a report or from defaults, and show
' frmReportAdvanced modally. SavefrmAdvancedToFilesetup then copies the accepted dialog values
' into the report held in oReport. The three dialogs and the FileSetup must be handed in through
' the Set/Pass methods before any of these buttons is used.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Friend Class frmWiz_Report
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' The three dialog fields hold shared instances supplied from outside; this page fills them,
    ''' shows frmReportAdvanced and afterwards reads their controls and DialogResult.
    ''' </summary>
    Dim frmReportAdvanced As frmReportAdvanced
    Dim frmReportPrinter As frmReportPrinter
    Dim frmReportSQL As frmReportSQL
    ''' <summary>
    ''' FileSetup whose Reports collection is read and changed in place by the handlers below.
    ''' </summary>
    Dim oFilesetup As valdeNia.FileSetup
    ''' <summary>
    ''' Scratch list entry; every add or replace below builds a fresh instance first, so entries in
    ''' lstReport never share one object.
    ''' </summary>
    Dim listitem As New _MyListBoxItem("", 0)

    Public Sub SetfrmReportAdvanced(ByVal frm As frmReportAdvanced)
        frmReportAdvanced = frm
    End Sub

    Public Sub PassfrmReportPrinter(ByVal frm As frmReportPrinter)
        frmReportPrinter = frm
    End Sub

    Public Sub PassfrmReportSQL(ByVal frm As frmReportSQL)
        frmReportSQL = frm
    End Sub

    ''' <summary>
    ''' Although the parameter is ByRef, only the reference is stored, so reassigning the caller's
    ''' variable later does not change oFilesetup.
    ''' </summary>
    Public Sub PassFilesetup(ByRef oFS As valdeNia.FileSetup)
        oFilesetup = oFS
    End Sub

    Private Sub CmdFinish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdFinish.Click
        ' Finish only hides the page and makes no WizardMove call.
        Me.Hide()
    End Sub
    Private Sub frmWiz_Report_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oControl As System.Windows.Forms.Control

        'Set the this form's icon
        FormvbStyle(Me, "dollar.jpg", 0, 110)

        ' Looks for a PictureBox at the form's top-left corner, taken as the banner image, and
        ' moves the heading label onto it.
        For Each oControl In Controls
            If TypeName(oControl) = "PictureBox" Then
                If oControl.Left = 0 And oControl.Top = 0 Then
                    ' must be an image for the this From
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    ' In Windows Forms a transparent back colour shows the parent's pixels, so
                    ' making the picture box the parent lets the heading draw over the image; the
                    ' 180,18 location is therefore relative to the picture box.
                    lblHeading.Parent = oControl
                End If
            End If
        Next oControl

        FormLRSCaptions(Me) 'Sets captions from Windows 2000 resource file

        ' Set after FormLRSCaptions, so this is the heading text whatever that general caption
        ' pass assigned.
        lblHeading.Text = LRS(60267, Nothing, Nothing, Nothing)

    End Sub
    Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
        Me.Hide()
        ' Back, Next and Cancel each hide the page first and then pass their own value (-1, 1 or
        ' -99) to WizardMove.
        WizardMove(-1)

    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Me.Hide()
        WizardMove(-99)

    End Sub
    Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
        Me.Hide()
        WizardMove(1)

    End Sub
    Private Sub cmdChange_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdChange.Click

        Dim index As Integer
        Dim i As Integer
        Dim aStr As String = ""
        Dim bCheckFilter As Boolean = False
        Dim bUseSQLServer As Boolean = False

        ' Needs a non-empty list and a selection; otherwise the click does nothing.
        If lstReport.Items.Count > 0 And lstReport.SelectedIndex > -1 Then

            ' The selected entry's ItemData is the report's Index, not its position in the
            ' collection, so the collection is searched for it.
            index = CInt(lstReport.Items.Item(lstReport.SelectedIndex).itemdata)
            For i = 0 To lstReport.Items.Count
                ' Reports is read with 1-based Item, hence i + 1. oReport ends on the matching
                ' report and is used by everything below and by SavefrmAdvancedToFilesetup.
                If (oFilesetup.Reports.Item(i + 1).Index = index) Then
                    oReport = oFilesetup.Reports.Item(i + 1)
                    Exit For
                End If
            Next i
            With frmReportAdvanced
                For index = 0 To .lstReport.Items.Count - 1
                    ' Selects the report type whose ItemData equals ReportNo; if none matches, the
                    ' list keeps whatever selection it already had.
                    If .lstReport.Items.Item(index).itemdata = oReport.ReportNo Then
                        frmReportAdvanced.lstReport.SelectedIndex = index
                        Exit For
                    End If
                Next index

                For index = 0 To .lstReportWhen.Items.Count - 1
                    If .lstReportWhen.Items.Item(index).itemdata = oReport.ReportWhen Then
                        .lstReportWhen.SelectedIndex = index
                        Exit For
                    End If
                Next index

                ' ReportWhen is matched by ItemData; when nothing ends up selected, the last entry
                ' is used as the fallback.
                If .lstReportWhen.SelectedIndex = -1 Then
                    .lstReportWhen.SelectedIndex = .lstReportWhen.Items.Count - 1
                End If

                ' ReportSort is stored as a position in lstSorting rather than as ItemData, so it
                ' is applied directly as SelectedIndex.
                .lstSorting.SelectedIndex = oReport.ReportSort
                If .lstSorting.SelectedIndex = -1 Then
                    .lstSorting.SelectedIndex = 0
                End If

                ' Any non-empty ExportType ticks export; a value outside the listed cases, such as
                ' "DOC", falls to Case Else and shows as PDF.
                If oReport.ExportType <> "" Then
                    .chkExport.Checked = True
                    Select Case oReport.ExportType
                        Case "PDF"
                            .optPDF.Checked = True
                        Case "RTF"
                            .optRTF.Checked = True
                        Case "TXT"
                            .optTXT.Checked = True
                        Case "HTML"
                            .optHTML.Checked = True
                        Case "TIFF"
                            .optTIFF.Checked = True
                        Case "XLS"
                            .optXLS.Checked = True
                        Case Else
                            .optPDF.Checked = True
                    End Select
                    .txtFilename.Text = oReport.ExportFilename
                    .ShowExportControls(True)
                Else
                    .chkExport.Checked = False
                    .txtFilename.Text = ""
                    .ShowExportControls(False)
                End If
                .txteMail.Text = oReport.EMailAdresses
                .chkeMail.Checked = oReport.EMail
                .chkIncludeKID.Checked = oReport.IncludeOCR
                .chkLongDate.Checked = oReport.LongDate
                .chkPreview.Checked = oReport.Preview
                .chkPrint.Checked = oReport.Printer
                ' The printer button is only usable while printing is ticked.
                If .chkPrint.Checked Then
                    .cmdPrinter.Enabled = True
                Else
                    .cmdPrinter.Enabled = False
                End If
                .chkReportOnDatabase.Checked = oReport.ReportOnDatabase
                ' SaveBeforeReport is shown only for reports run on the database; otherwise the
                ' box is cleared whatever the stored value.
                If oReport.ReportOnDatabase Then
                    .chkSaveBeforeReport.Checked = oReport.SaveBeforeReport
                Else
                    .chkSaveBeforeReport.Checked = False
                End If
                .txtHeading.Text = oReport.Heading
                .txtReportName.Text = Trim(oReport.ReportName)
            End With

            aStr = oReport.ReportSQL
            bUseSQLServer = BB_UseSQLServer()

            ' With no stored SQL, a statement is built from the report number, sort, OCR and save
            ' flags, with empty strings for the last five arguments.
            If EmptyString(aStr) Then
                aStr = RetrieveSQLForReports(bUseSQLServer, CStr(oReport.ReportNo), CShort(oReport.ReportSort), oReport.IncludeOCR, oReport.SaveBeforeReport, "", "", "", "", "")

            Else
                'There were earlier possibilities to put datasets into the reportsql in Filesetup.xml
                'To avoid the Problem with ''''''''-coding
                'We now use instead a @?@ statement !
                '*************************************************
                ' The following line directly disables the Feature
                ' "Put the Datasets instead of automatic Recordset Layout
                ' usually done with (Activate Datasets check-box
                ' If it is needed, the line which only would reenable
                'existing filesetups for the old "put datasets into the sqlquery" -
                'setting is not implemented!
                '''''''''''''''''''''''''''''''''''''''''''''''''
                aStr = Replace(aStr, "@?@", "'")
            End If
            ' Stored SQL keeps single quotes as @?@ (see SavefrmAdvancedToFilesetup), so they are
            ' turned back into quotes above before the text is split for editing.
            With frmReportSQL
                .chkActivateSQL.Checked = oReport.ActivateSpecialSQL
                ' The text is split at the first "WHERE" and the first "ORDER" in any letter case,
                ' wherever they occur in the string.
                If InStr(UCase(aStr), "WHERE") > 0 Then
                    .txtSelect.Text = VB.Left(aStr, InStr(UCase(aStr), "WHERE") - 1)
                    If InStr(UCase(aStr), "ORDER") > 0 Then
                        ' Example with "SELECT a FROM t WHERE x=1 ORDER BY a": WHERE is at 17 and
                        ' ORDER at 27, so the select part is the first 16 characters, the where
                        ' part is the 9 characters "WHERE x=1" (the length 27-17-1 drops the space
                        ' before ORDER), and the order part is "ORDER BY a".
                        .txtWhere.Text = Mid(aStr, InStr(UCase(aStr), "WHERE"), InStr(UCase(aStr), "ORDER") - InStr(UCase(aStr), "WHERE") - 1)
                        .txtOrderBy.Text = Mid(aStr, InStr(UCase(aStr), "ORDER"))
                    Else
                        .txtWhere.Text = Mid(aStr, InStr(UCase(aStr), "WHERE"))
                        .txtOrderBy.Text = ""
                    End If
                Else
                    .txtSelect.Text = ""
                    .txtWhere.Text = ""
                    .txtOrderBy.Text = ""
                    ' Without any WHERE the SQL fields stay empty and special SQL is switched off,
                    ' even for stored SQL that has only a SELECT.
                    .chkActivateSQL.Checked = False
                End If
                .Text = "SQL " & oReport.ReportName
            End With

            ' Modal; this method shows no other dialog itself, but the SQL and printer dialogs'
            ' DialogResult is checked next along with this one.
            frmReportAdvanced.ShowDialog()

            ' Saving happens if any of the three dialogs reports OK; SavefrmAdvancedToFilesetup
            ' then copies only the parts whose own dialog returned OK.
            If (frmReportAdvanced.DialogResult = System.Windows.Forms.DialogResult.OK) Or frmReportSQL.DialogResult = System.Windows.Forms.DialogResult.OK Or frmReportPrinter.DialogResult = System.Windows.Forms.DialogResult.OK Then
                SavefrmAdvancedToFilesetup(False)
                'Adding report to listbox
                If (EmptyString(frmReportAdvanced.txtReportName.Text)) Then
                    If frmReportAdvanced.lstReport.SelectedIndex > 0 Then 'Added 30.12.2010
                        listitem = New _MyListBoxItem("", 0)
                        listitem.ItemString = frmReportAdvanced.lstReport.SelectedItem.itemstring
                        listitem.ItemData = oReport.Index
                        lstReport.Items.Item(lstReport.SelectedIndex) = listitem
                    End If
                Else
                    listitem = New _MyListBoxItem("", 0)
                    listitem.ItemString = frmReportAdvanced.txtReportName.Text
                    listitem.ItemData = oReport.Index
                    lstReport.Items.Item(lstReport.SelectedIndex) = listitem
                End If
            End If
        End If

    End Sub
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        With frmReportAdvanced
            .txtReportName.Text = ""
            .txtHeading.Text = ""

            ' A new report starts on the first report type, with the other settings reset below.
            .lstReport.SelectedIndex = 0
            .lstReport.SelectAll()

            ' Defaults to the seventh ReportWhen entry, so that list needs at least seven items.
            .lstReportWhen.SelectedIndex = 6
            .lstSorting.SelectedIndex = 0
            .chkExport.Checked = False

            .ShowExportControls(False)

            .chkIncludeKID.Checked = False
            .chkLongDate.Checked = False
            .chkPreview.Checked = True
            .chkPrint.Checked = False
            .cmdPrinter.Enabled = False

            ' New reports default to running on the database and saving first, with preview on and
            ' printing off.
            .chkReportOnDatabase.Checked = True
            .chkSaveBeforeReport.Checked = True
            .chkeMail.Checked = False
            .txteMail.Text = ""
        End With 'frmReportAdvanced

        'Set defaults for SQL Statement
        With frmReportSQL
            ' Clears the SQL fields so a new report does not inherit SQL left in the shared dialog
            ' by a report edited earlier.
            .txtSelect.Text = ""
            .txtWhere.Text = ""
            .txtOrderBy.Text = ""
            .chkActivateSQL.Checked = False
            .Text = "SQL"
        End With ' frmReportSQL

        frmReportAdvanced.ShowDialog()

        If (frmReportAdvanced.DialogResult = System.Windows.Forms.DialogResult.OK) Then
            ' True makes SavefrmAdvancedToFilesetup add a new report to the collection and leave
            ' it in oReport, whose Index the new list entry then takes.
            SavefrmAdvancedToFilesetup(True)
        End If
        'Adding report to listbox
        If (EmptyString(frmReportAdvanced.txtReportName.Text)) Then
            ' Uses the same naming rule as cmdChange_Click, but adds a new entry instead of
            ' replacing the selected one.
            If frmReportAdvanced.lstReport.SelectedIndex > 0 Then
                listitem = New _MyListBoxItem("", 0)
                listitem.ItemString = frmReportAdvanced.lstReport.Items.Item(frmReportAdvanced.lstReport.SelectedIndex).itemstring
                listitem.ItemData = oReport.Index
                lstReport.Items.Add(listitem)
            End If
        Else
            listitem = New _MyListBoxItem("", 0)
            listitem.ItemString = frmReportAdvanced.txtReportName.Text
            listitem.ItemData = oReport.Index
            lstReport.Items.Add(listitem)
        End If

    End Sub
    Private Sub SavefrmAdvancedToFilesetup(ByVal bNewReport As Boolean)
        Dim sReportSQL As String
        If bNewReport Then
            ' Reports.Add("") creates the report that the assignments below fill in.
            oReport = oFilesetup.Reports.Add("")
        Else
            ' For an existing report, oReport is found through the selected entry's ItemData; Exit
            ' For leaves oReport on the match.
            For Each oReport In oFilesetup.Reports
                If oReport.Index = lstReport.Items.Item(lstReport.SelectedIndex).ItemData Then
                    Exit For
                End If
            Next oReport
        End If
        With frmReportAdvanced
            ' Each dialog's values are copied only when that dialog returned OK, so cancelling one
            ' dialog does not discard edits accepted in another.
            If frmReportAdvanced.DialogResult = System.Windows.Forms.DialogResult.OK Then
                oReport.ReportNo = CShort(.lstReport.Items.Item(.lstReport.SelectedIndex).itemdata)
                oReport.ReportName = Trim(.txtReportName.Text)
                oReport.Preview = .chkPreview.Checked
                oReport.Printer = .chkPrint.Checked
                oReport.LongDate = .chkLongDate.Checked
                oReport.IncludeOCR = .chkIncludeKID.Checked
                oReport.SaveBeforeReport = .chkSaveBeforeReport.Checked
                oReport.ReportOnDatabase = .chkReportOnDatabase.Checked
                ' If export is ticked but no format option is checked, ExportType keeps its
                ' previous value.
                If .chkExport.Checked = True Then
                    If .optPDF.Checked Then
                        oReport.ExportType = "PDF"
                    ElseIf .optRTF.Checked Then
                        oReport.ExportType = "RTF"
                    ElseIf .optTIFF.Checked Then
                        oReport.ExportType = "TIFF"
                    ElseIf .optTXT.Checked Then
                        oReport.ExportType = "TXT"
                    ElseIf .optXLS.Checked Then
                        oReport.ExportType = "XLS"
                    ElseIf .optHTML.Checked Then
                        oReport.ExportType = "HTML"
                    End If
                Else
                    oReport.ExportType = ""
                End If
                oReport.ExportFilename = .txtFilename.Text
                oReport.EMailAdresses = .txteMail.Text
                oReport.EMail = .chkeMail.Checked
                ' The sort is stored as a list position and ReportWhen as the ItemData of the
                ' chosen entry, matching how cmdChange_Click reads them back. BreakLevel also gets
                ' the sort position.
                oReport.ReportSort = .lstSorting.SelectedIndex
                oReport.ReportWhen = .lstReportWhen.Items.Item(.lstReportWhen.SelectedIndex).itemdata
                oReport.BreakLevel = CShort(.lstSorting.SelectedIndex) 'Shouldn't exist anymore
                oReport.Heading = .txtHeading.Text
            End If
        End With 'frmReportAdvanced

        If frmReportSQL.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' The three parts are joined with single spaces; backspace, tab, linefeed and
            ' carriage-return characters are then removed, so the stored SQL is one line.
            sReportSQL = Trim(frmReportSQL.txtSelect.Text) & " " & Trim(frmReportSQL.txtWhere.Text) & " " & Trim(frmReportSQL.txtOrderBy.Text)
            sReportSQL = Replace(sReportSQL, Chr(8), "") 'Backspace
            sReportSQL = Replace(sReportSQL, Chr(9), "") 'Tab
            sReportSQL = Replace(sReportSQL, Chr(10), "") 'Linefeed
            sReportSQL = Replace(sReportSQL, Chr(13), "") 'Carriage return

            'There were earlier possibilities to put datasets into the reportsql in Filesetup.xml
            'To avoid the Problem with "'"-coding
            'We now use instead a @?@ statement !
            '*************************************************
            ' The following line directly disables the Feature "Put the Datasets instead of automatic Recordset Layout
            ' usually done with (Activate Datasets-check-box
            ' If it is needed, the line which only would reenable existing filesetups for
            ' the old "put datasets into the sqlquery" - setting is not implemented
            '''''''''''''''''''''''''''''''''''''''''''''''''
            sReportSQL = Replace(sReportSQL, "'", "@?@")
            ' Quotes were replaced by @?@ just above; for example WHERE name='A' is stored as
            ' WHERE name=@?@A@?@, and cmdChange_Click turns it back.
            oReport.ReportSQL = sReportSQL
            oReport.ActivateSpecialSQL = frmReportSQL.chkActivateSQL.Checked
        End If
        If frmReportPrinter.DialogResult = System.Windows.Forms.DialogResult.OK Then
            oReport.AskForPrinter = frmReportPrinter.chkSelectPrinter.Checked
            ' PrinterName is the text of the selected entry in lstPrinters, so that list needs a
            ' selection at this point.
            oReport.PrinterName = frmReportPrinter.lstPrinters.Items.Item(frmReportPrinter.lstPrinters.SelectedIndex).ToString
        End If
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemove.Click

        Dim index As Integer
        Dim i As Integer

        ' Same guard as cmdChange_Click: a non-empty list with a selection.
        If lstReport.Items.Count > 0 And lstReport.SelectedIndex > -1 Then

            'Find the correct report id the listbox
            '-------------------------------------------------
            For Each oReport In oFilesetup.Reports
                If oReport.Index = lstReport.Items.Item(lstReport.SelectedIndex).ItemData Then
                    'ReportID is found
                    Exit For
                End If
            Next oReport

            ' Index of the selected report, found through ItemData as in cmdChange_Click.
            index = Int(oReport.Index)

            'Delete in collection

            For i = oFilesetup.Reports.Count To 1 Step -1
                ' The collection is walked from the end with 1-based positions, and only the first
                ' report found with that Index is removed.
                oReport = oFilesetup.Reports.Item(i)
                If oReport.Index = index Then
                    oFilesetup.Reports.Remove(i)
                    Exit For
                End If
            Next i

            'Delete in listbox
            index = lstReport.SelectedIndex
            ' After the entry is removed the list is rebuilt from the collection, so the list
            ' order follows Reports.
            lstReport.Items.RemoveAt(index)

            With lstReport
                .Items.Clear()
                For Each oReport In oFilesetup.Reports
                    ' A report with a blank name is listed under the text FindReportName returns
                    ' for its ReportNo, otherwise under its own name; ItemData holds Index in both
                    ' cases.
                    If EmptyString(oReport.ReportName) Then
                        listitem = New _MyListBoxItem("", 0)
                        listitem.ItemString = FindReportName(oReport.ReportNo)
                        listitem.ItemData = oReport.Index
                        .Items.Add(listitem)
                    Else
                        listitem = New _MyListBoxItem("", 0)
                        listitem.ItemString = oReport.ReportName
                        listitem.ItemData = oReport.Index
                        .Items.Add(listitem)
                    End If
                Next oReport
            End With

        End If

    End Sub

    Private Sub lstReport_Doubleclick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstReport.DoubleClick

        ' Double-clicking edits the selected report exactly as the Change button does.
        cmdChange_Click(sender, e)

    End Sub
End Class
