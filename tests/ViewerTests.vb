' The core's viewer (bbViewer and its forms) and corrections (Correct and its forms) on the
' imported Telepay file of ReportTests, worked as a user works them: UiScript waits for each form
' and clicks its buttons while the program's own modal loop runs.
Imports System.Windows.Forms
Imports Xunit

Friend Module UiScript

    ' The forms the steps saw. Mono keeps a closed dialog in its owner's list; one still listed when
    ' the test domain is unloaded lays out its owner with fonts already freed, and that ends the
    ' run. Release takes the closed ones off their owners.
    Private ReadOnly oSeen As New HashSet(Of Form)

    Friend Sub Seen(ByVal f As Form)
        oSeen.Add(f)
    End Sub

    Friend Sub Release()
        For Each f As Form In oSeen
            If Not f.Visible AndAlso f.Owner IsNot Nothing Then f.Owner = Nothing
        Next
        oSeen.Clear()
    End Sub

    ' Runs the action (which shows modal forms) while a timer does each step in turn, on the first
    ' visible form that the step takes; a step's clicks are queued, so the form's modal loop runs
    ' them. False when the action returned before every step was done; after 60 s the forms go.
    Friend Function Run(ByVal oAction As Action, ByVal ParamArray aSteps() As Func(Of Form, Boolean)) As Boolean
        Dim iStep As Integer = 0
        Dim dEnd As Date = Now.AddSeconds(60)
        Dim oTimer As New Timer With {.Interval = 200}
        AddHandler oTimer.Tick,
            Sub()
                If iStep = aSteps.Length Then Exit Sub
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    Seen(f)
                    If f.Visible AndAlso aSteps(iStep)(f) Then
                        iStep = iStep + 1
                        Exit Sub
                    End If
                Next
                If Now > dEnd Then
                    ' Ends each modal loop and lets no form be shown again, so the test fails.
                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                        f.DialogResult = DialogResult.Cancel
                        f.BeginInvoke(New Action(AddressOf f.Dispose))
                    Next
                End If
            End Sub
        oTimer.Start()
        Try
            oAction()
        Finally
            oTimer.Stop()
            Release()
        End Try
        Return iStep = aSteps.Length
    End Function

    ' A step: on the form of this name, when it is enabled (no dialog of its own is open), do this.
    Friend Function [On](ByVal sForm As String, ByVal oDo As Action(Of Form)) As Func(Of Form, Boolean)
        Return Function(f As Form) As Boolean
                   If f.Name <> sForm OrElse Not f.Enabled Then Return False
                   oDo(f)
                   Return True
               End Function
    End Function

    Friend Function Form(ByVal sName As String) As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Name = sName)
    End Function

    Friend Function Ctl(ByVal f As Control, ByVal sName As String) As Control
        Return f.Controls.Find(sName, True).Single()
    End Function

    Friend Sub Click(ByVal f As Form, ByVal sName As String)
        Dim oButton As Button = Ctl(f, sName)
        f.BeginInvoke(New Action(AddressOf oButton.PerformClick))
    End Sub

    ' Clicks the report viewer's tool with this Id.
    Friend Sub Tool(ByVal f As Form, ByVal iId As Integer)
        Dim oItem As ToolStripItem = All(Of ToolStrip)(f).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)).Single(Function(i) TypeOf i.Tag Is DataDynamics.ActiveReports.Toolbar.Tool AndAlso CType(i.Tag, DataDynamics.ActiveReports.Toolbar.Tool).Id = iId)
        f.BeginInvoke(New Action(AddressOf oItem.PerformClick))
    End Sub

    Friend Function All(Of T As Control)(ByVal c As Control) As List(Of T)
        Dim aFound As New List(Of T)
        For Each x As Control In c.Controls
            If TypeOf x Is T Then aFound.Add(CType(x, T))
            aFound.AddRange(All(Of T)(x))
        Next
        Return aFound
    End Function

    ' The visible rows of a grid, the texts of their cells parted by "|".
    Friend Function Rows(ByVal f As Form, ByVal sGrid As String) As List(Of String)
        Return CType(Ctl(f, sGrid), DataGridView).Rows.Cast(Of DataGridViewRow).Where(Function(r) r.Visible).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) Convert.ToString(c.FormattedValue)))).ToList()
    End Function

End Module

Public Class ViewerTests

    ' The batch list, its payments, the search filter on them and a payment's detail.
    <Fact>
    Public Sub Viewer_ListsTheBatchAndItsPayments_FiltersThemAndShowsDetail()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        Dim aBatches, aPayments, aFiltered, aDetail As List(Of String)
        Dim oViewer As New valdeNia.bbViewer
        oViewer.BabelFiles = oBabelFiles

        Dim bDone As Boolean = UiScript.Run(AddressOf oViewer.Show,
            UiScript.On("frmViewBatch", Sub(f)
                aBatches = UiScript.Rows(f, "gridBatch")
                UiScript.Click(f, "cmdShow")
            End Sub),
            UiScript.On("frmViewPayment", Sub(f)
                aPayments = UiScript.Rows(f, "gridPayment")
                UiScript.Click(f, "cmdSearch")
            End Sub),
            UiScript.On("frmViewFilter", Sub(f)
                UiScript.Ctl(f, "txtSearchFor").Text = "Receiver 2"
                CType(UiScript.Ctl(f, "chkFilter"), CheckBox).Checked = True
                aFiltered = UiScript.Rows(UiScript.Form("frmViewPayment"), "gridPayment")
                UiScript.Click(f, "cmdClose")
            End Sub),
            UiScript.On("frmViewPayment", Sub(f) UiScript.Click(f, "OK_Button")),
            UiScript.On("frmViewBatch", Sub(f) UiScript.Click(f, "OK_Button")))

        ' The payments grid opens a payment's detail on a click on its row header, which Mono's grid
        ' does not report: the detail is opened here as that click does.
        Dim oDetail As New valdeNia.frmViewPaymentDetail
        oDetail.PassPayment(oBabelFiles(1).Batches(1).Payments(2))
        oDetail.Fill_gridPaymentDetail()
        UiScript.Run(Sub() oDetail.ShowDialog(),
            UiScript.On("frmViewPaymentDetail", Sub(f)
                aDetail = UiScript.Rows(f, "GridPaymentDetail")
                UiScript.Click(f, "OK_Button")
            End Sub))

        Assert.True(bDone)
        Assert.Equal("1|1|3|1,650.49", String.Join("|", aBatches.Single().Split("|"c).Take(4)))
        Assert.Equal(3, aPayments.Count)
        Assert.EndsWith("|300.50|NOK|Receiver 2|60012345672", aFiltered.Single())
        Assert.Contains(aDetail, Function(s) s.StartsWith("E_Name|") AndAlso s.EndsWith("|Receiver 2"))
    End Sub

    ' The report dialog's file button, with the export folder typed in, a folder whose name holds a
    ' dot: the file dialog opens in that folder, not in its parent.
    <Fact>
    Public Sub ReportDialog_FileButton_OpensInADottedFolderTyped()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "reports." & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Dim sOpenedIn As String = ""
        Dim oViewer As New valdeNia.bbViewer
        oViewer.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())

        Dim bDone As Boolean = UiScript.Run(AddressOf oViewer.Show,
            UiScript.On("frmViewBatch", Sub(f) UiScript.Click(f, "cmdReport")),
            UiScript.On("frmViewerReportDialog", Sub(f)
                CType(UiScript.Ctl(f, "chkExport"), CheckBox).Checked = True
                MatchingData.Member(f, "chkExport_Click", Nothing, Nothing)
                UiScript.Ctl(f, "txtFilename").Text = sDir
                UiScript.Click(f, "cmdFileOpen")
            End Sub),
            Function(f As Form) As Boolean
                ' The file dialog (Mono's own form): the folder it opened in, and Cancel.
                If f.GetType.Name <> "DialogForm" Then Return False
                sOpenedIn = CType(MatchingData.Member(f, "owner"), OpenFileDialog).InitialDirectory
                Dim oCancel As Button = UiScript.All(Of Button)(f).Single(Function(b) b.Text = "Cancel")
                f.BeginInvoke(New Action(AddressOf oCancel.PerformClick))
                Return True
            End Function,
            UiScript.On("frmViewerReportDialog", Sub(f) UiScript.Click(f, "cmdCancel")),
            UiScript.On("frmViewBatch", Sub(f) UiScript.Click(f, "OK_Button")))

        Assert.True(bDone)
        Assert.Equal(sDir, sOpenedIn)
    End Sub

End Class

Public Class CorrectionTests

    ' A Correct of two findings on the second payment of the file, on the fields given, which the
    ' user may edit or not.
    Private Shared Function NewCorrect(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sField1 As String, ByVal sField2 As String, ByVal bEditable As Boolean) As valdeNia.Correct
        Dim aInfo(5, 1) As Object
        aInfo(0, 0) = "1,1,2,1"
        aInfo(1, 0) = sField1
        aInfo(1, 1) = sField2
        For i As Integer = 0 To 1
            aInfo(2, i) = "10" & i
            aInfo(3, i) = "1"
            aInfo(4, i) = If(bEditable, "1", "0")
            aInfo(5, i) = ""
        Next
        Dim oCorrect As New valdeNia.Correct
        oCorrect.BabelFiles = oBabelFiles
        oCorrect.InfoArray = aInfo
        oCorrect.Filename = "telepay.txt"
        Return oCorrect
    End Function

    ' Two findings on the second payment, its payee's name and its bank: the user corrects the name
    ' on the name and address form and gives the SWIFT code on the bank form, then saves. The
    ' payment holds both, and the payment report shows the new name.
    <Fact>
    Public Sub Correction_OfNameAndBank_IsSavedInThePayment()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        Dim oCorrect As valdeNia.Correct = NewCorrect(oBabelFiles, "PAYMENT_E_NAME", "PAYMENT_BANK_SWIFTCODE", True)

        Dim bDone As Boolean = UiScript.Run(AddressOf oCorrect.Show,
            UiScript.On("frmCorrect", Sub(f) UiScript.Click(f, "cmdENameAdress")),
            UiScript.On("frmCorrectNameAddress", Sub(f)
                UiScript.Ctl(f, "txtName").Text = "Receiver Two AS"
                UiScript.Click(f, "cmdOK")
            End Sub),
            UiScript.On("frmCorrect", Sub(f) UiScript.Click(f, "cmdBankInfo")),
            UiScript.On("frmCorrectBank", Sub(f)
                CType(UiScript.Ctl(f, "cmbBank_IDType"), ComboBox).SelectedIndex = 0
                UiScript.Ctl(f, "txtBank_ID").Text = "DNBANOKK"
                UiScript.Click(f, "cmdOK")
            End Sub),
            UiScript.On("frmCorrect", Sub(f) UiScript.Click(f, "cmdNext")))

        Assert.True(bDone)
        Assert.Equal(1, CInt(oCorrect.CorrectReturn))
        Dim oPayment As valdeNia.Payment = oBabelFiles(1).Batches(1).Payments(2)
        Assert.Equal("Receiver Two AS", oPayment.E_Name)
        Assert.Equal("DNBANOKK", oPayment.BANK_SWIFTCode)
        Assert.Contains(vbCrLf & "Receiver Two AS   60012345672", ReportData.TextReport(oBabelFiles, 2))
    End Sub

    ' Findings, not to be edited, on the state bank code and the agreed rate (none, so its box is
    ' empty): the user picks Correct & copy, and the dialog comes back for the save.
    <Fact>
    Public Sub Correction_CopiedWithStateBankAndRateFindings_ComesBackToSave()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        Dim oCorrect As valdeNia.Correct = NewCorrect(oBabelFiles, "INVOICE_STATEBANK_CODE", "PAYMENT_ERA_EXCHRATEAGREED", False)

        Assert.True(UiScript.Run(AddressOf oCorrect.Show,
            UiScript.On("frmCorrect", Sub(f) UiScript.Click(f, "cmdPrint")),
            UiScript.On("frmCorrect", Sub(f) UiScript.Click(f, "cmdNext"))))
        Assert.Equal(1, CInt(oCorrect.CorrectReturn))
    End Sub

End Class
