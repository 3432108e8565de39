' Runs a payment import/export as soon as the form loads, then offers menu commands to run it
' again, to quit, or to preview one of four reports on the same BabelFiles collection. The
' collection lives in oBabelFiles, which only the write-only BabelFiles property sets, and Load
' hands whatever it holds at that moment to Visma_ImportExport. Each report handler opens a Visma
' Business connection and walks every BabelFile, Batch, Payment and Invoice, setting
' ToSpecialReport flags to pick what is shown. It then runs a BabelReport with that connection
' string, overwrites the flags with fixed values and closes the connection.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmVisma_Start
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Shared by Load and all four report handlers. Each handler's after-report reset loop walks
    ''' this field without a Nothing check, but it runs only when bReportOK or bFoundErrors is True,
    ''' and those can become True only inside the loop guarded by a Nothing check.
    ''' </summary>
    Private oBabelFiles As valdeNia.BabelFiles
	
	Private Sub frmVisma_Start_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Load normally runs before the form appears, so the form is shown here explicitly;
        ' otherwise it would stay invisible through the import/export started at the end of this
        ' handler.
        Me.Show()
		Call FormLRSCaptions(Me)
		Call FormVismaStyle(Me, "", 650)

		' 25.04.2016 added next line
		Me.prgActionProgress.ForeColor = System.Drawing.Color.Blue
		lblBBVersion.Text = LRS(60045, Nothing, Nothing, Nothing) & " " & Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\PelnoVik.exe").ProductVersion, ".0.", ".")
		' Runs synchronously inside Load, so the Load event does not return until the
		' import/export has finished.
		Call StartImportExport()

	End Sub
    Public Function StartImportExport()
        Dim sParameters() As String

        ' ReDim Preserve on the still-unallocated array just creates one element, index 0, holding
        ' Nothing, so Visma_ImportExport always receives a one-element array.
        ReDim Preserve sParameters(0)
        Visma_ImportExport(sParameters, Me, oBabelFiles, Nothing)
    End Function
    Friend WriteOnly Property BabelFiles() As valdeNia.BabelFiles
        Set(ByVal Value As valdeNia.BabelFiles)
            ' xml
            ' Changed 20.07.2018 - next line
            If Not IsReference(Value) Then
                Call RaiseInvalidObject()
            End If
            oBabelFiles = Value
        End Set
    End Property
    Private Sub txtStatus_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged
        ' After every text change, puts the caret after the last character with nothing selected,
        ' so the newest status text is where the caret sits.
        txtStatus.SelectionStart = Len(txtStatus.Text)
        txtStatus.SelectionLength = 0
    End Sub
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        ' End stops the whole process at once, so no later form events or cleanup code run after
        ' the form is hidden.
        Me.Hide()
        End
    End Sub
    ''' <summary>
    ''' Total report (number 1010). A payment qualifies only if it is exported and its StatusCode is
    ''' 2 or less; an invoice qualifies only if MATCH_Original is set and its Visma_StatusCode is 2
    ''' or less or exactly 90. This is the only handler that also sets ReportOnSelectedItems.
    ''' </summary>
    Private Sub mnuReportTotal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReportTotal.Click
        Dim oReport As vbbabel.BabelReport = New vbbabel.BabelReport
        Dim oBabelFile As vbbabel.BabelFile
        Dim oBatch As vbbabel.Batch
        Dim oPayment As vbbabel.Payment
        Dim oInvoice As vbbabel.invoice
        Dim bReportOK As Boolean
        Dim bReport As Boolean
        Dim sErrString As String
        Dim oMyDal As vbbabel.DAL = New vbbabel.DAL
        Dim oVismaCommandLine As New VismaCommandLine

        ' The label below closes the connection and shows the error message.
        On Error GoTo errReportTotal

        bReportOK = False

        Dim sUID As String = oVismaCommandLine.UID
        Dim sPWD As String = oVismaCommandLine.PWD
        Dim sDBase As String = oVismaCommandLine.SystemDatabase
        Dim sInstance As String = oVismaCommandLine.Instance

        ' The DAL returned here replaces the one created in the declaration; its Connectionstring
        ' goes to the report and it is closed on both exit paths.
        oMyDal = ConnectToVismaBusinessDB(False, sErrString, True, "")

        ' Puts the cursor back to the default shape once the connection attempt is over, before
        ' the long marking loop and the report preview.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' Mark all to ToSpecialReport = TRUE/FALSE depending on selected or not
        ' ---------------------------------------------

        If Not oBabelFiles Is Nothing Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' New 30.08.2009
                        If oPayment.Exported Then

                            ' Val gives 0 for an empty or non-numeric status, so such a payment
                            ' counts as 2 or less and is included; "3" gives 3 and excludes it.
                            If Val(oPayment.StatusCode) > 2 Then
                                oPayment.ToSpecialReport = False
                            Else
                                oPayment.ToSpecialReport = True
                                ' bReportOK depends only on payment status, and it is set before
                                ' the invoices are checked, so it stays True even if the payment
                                ' is later unflagged for having no qualifying invoice.
                                bReportOK = True
                            End If
                            ' Reset for each payment; any qualifying invoice clears it, so after
                            ' the invoice loop True means none of this payment's invoices
                            ' qualified.
                            bReport = True
                            For Each oInvoice In oPayment.Invoices

                                ' With MATCH_Original set, the invoice is excluded only when its
                                ' status is above 2 and not 90. For example "5" is excluded, while
                                ' "90", "1" and an empty status (Val 0) are included and clear
                                ' bReport.
                                If oInvoice.MATCH_Original Then
                                    ' XNET 15.09.2011
                                    ' New test, avoid reporting credit card "contro" transactions in Finance Report
                                    ' Not reported if:
                                    ' Statuscode > 2
                                    ' XokNET 04.06.2012
                                    If Val(oInvoice.Visma_StatusCode) > 2 And Val(oInvoice.Visma_StatusCode) <> 90 Then
                                        oInvoice.ToSpecialReport = False
                                    Else
                                        oInvoice.ToSpecialReport = True
                                        bReport = False
                                    End If
                                Else
                                    'Don't report a Payment if all invoices belongs to a different BB (flagged with MATCH_Original = False)
                                    oInvoice.ToSpecialReport = False
                                End If

                            Next
                            ' If all Invoices belongs to a different BB (flagged with MATCH_Original = False)
                            ' don't report the payment
                            If bReport = True Then
                                ' Example: an exported payment with status "1" and a single
                                ' invoice whose MATCH_Original is False was flagged above but is
                                ' unflagged here. This can only turn a flag off, never on.
                                oPayment.ToSpecialReport = False
                            End If
                        Else
                            ' Payments that were not exported never appear in the total report.
                            oPayment.ToSpecialReport = False
                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If

        ' Runs the report when at least one exported payment has status 2 or less; otherwise shows
        ' the "nothing to report" message.
        If bReportOK = True Then
            ' xml 
            oReport.ReportNumber = 1010
            oReport.Preview = True
            oReport.Heading = LRS(35011, Nothing, Nothing, Nothing) 'Heading
            oReport.ToPrint = False
            oReport.AskForPrinter = False
            oReport.ToEmail = False
            oReport.ExportType = ""
            oReport.ExportFilename = ""
            oReport.PrinterName = ""
            oReport.UseLongDate = False
            oReport.BabelFiles = oBabelFiles
            oReport.OwnerForm = frmStart
            oReport.Special = "VismaBusiness"
            oReport.ReportOnSelectedItems = True
            oReport.VISMA_ConnectionString = oMyDal.Connectionstring
            oReport.VISMA_BBDB = oVismaCommandLine.BBDatabase
            oReport.BreakLevel = 4 ' Detail
            oReport.RunReport()

            ' Tilordne flagget ToSpecialReport til orginalverdien
            For Each oBabelFile In oBabelFiles
                ' After the preview, every payment is set to True and every invoice to False,
                ' whatever values they held before the marking loop.
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.ToSpecialReport = True
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = False
                        Next
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Else
            MsgBox(LRS(35207, Nothing, Nothing, Nothing), MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
        End If

        oMyDal.Close()
        oMyDal = Nothing
        If Not oVismaCommandLine Is Nothing Then
            oVismaCommandLine = Nothing
        End If

        Exit Sub

' Reached on any runtime error after the On Error line; shows the error text and closes the
' connection if there is one. Flags already set by the marking loop are left as they are.
errReportTotal:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

    End Sub
    Private Sub mnuStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStart.Click
        Call StartImportExport()
    End Sub

    ''' <summary>
    ''' Overview report (number 1002). It uses the same payment and invoice rules as the total
    ''' report, except that the Exported flag is not checked, so unexported payments with a status
    ''' of 2 or less are included too.
    ''' </summary>
    Private Sub mnuReportOverview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReportOverview.Click
        Dim oReport As vbbabel.BabelReport = New vbbabel.BabelReport
        Dim oBabelFile As vbbabel.BabelFile
        Dim oBatch As vbbabel.Batch
        Dim oPayment As vbbabel.Payment
        Dim oInvoice As vbbabel.invoice
        Dim bReportOK As Boolean
        Dim bReport As Boolean
        Dim sErrString As String
        Dim ovismaCommandLine As New VismaCommandLine
        Dim oMyDal As vbbabel.DAL = New vbbabel.DAL

        On Error GoTo errCmdReportOverview

        Dim sUID As String = oVismaCommandLine.UID
        Dim sPWD As String = oVismaCommandLine.PWD
        Dim sDBase As String = oVismaCommandLine.SystemDatabase
        Dim sInstance As String = oVismaCommandLine.Instance
        oMyDal = ConnectToVismaBusinessDB(False, sErrString, True, "")

        bReportOK = False

        ' The report's fixed settings are filled in before the marking loop; the owner, connection
        ' string and database are added only once there is something to report.
        oReport.ReportNumber = 1002
        oReport.Preview = True
        oReport.Heading = LRS(35267, Nothing, Nothing, Nothing)
        ' Changed 05.09.2011
        oReport.ToPrint = False
        oReport.AskForPrinter = False
        oReport.ToEmail = False
        oReport.ExportType = ""
        oReport.ExportFilename = ""
        oReport.BreakLevel = 4 ' Detail
        oReport.PrinterName = ""
        oReport.UseLongDate = False
        oReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.ShortDate
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        oReport.BabelFiles = oBabelFiles
        oReport.Special = "VismaBusiness"

        ' Mark all to ToSpecialReport = TRUE/FALSE depending on selected or not
        ' ---------------------------------------------
        If Not oBabelFiles Is Nothing Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' As in the total report, Val turns an empty or non-numeric status into 0,
                        ' which counts as reportable.
                        If Val(oPayment.StatusCode) > 2 Then
                            oPayment.ToSpecialReport = False
                        Else
                            oPayment.ToSpecialReport = True
                            bReportOK = True
                        End If

                        ' True after the invoice loop means none of this payment's invoices
                        ' qualified, so the payment is unflagged below.
                        bReport = True
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Original Then
                                ' XNET 15.09.2011
                                ' New test, avoid reporting credit card "contro" transactions in Finance Report
                                ' Not reported if:
                                ' Statuscode > 2
                                ' XokNET 04.06.2012
                                If Val(oInvoice.Visma_StatusCode) > 2 And Val(oInvoice.Visma_StatusCode) <> 90 Then
                                    oInvoice.ToSpecialReport = False
                                Else
                                    oInvoice.ToSpecialReport = True
                                    bReport = False
                                End If

                            Else
                                'Don't report a Payment if all invoices belongs to a different BB (flagged with MATCH_Original = False)
                                oInvoice.ToSpecialReport = False
                            End If

                        Next
                        ' If all Invoices belongs to a different BB (flagged with MATCH_Original = False)
                        ' don't report the payment
                        If bReport = True Then
                            oPayment.ToSpecialReport = False
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If

        ' The report runs only if some payment has status 2 or less; its invoices need not qualify
        ' for this to be True.
        If bReportOK = True Then
            oReport.OwnerForm = frmStart
            oReport.BabelFiles = oBabelFiles
            oReport.Special = "VismaBusiness"
            oReport.VISMA_ConnectionString = oMyDal.Connectionstring
            oReport.VISMA_BBDB = oVismaCommandLine.BBDatabase
            oReport.BreakLevel = 4 ' Detail
            oReport.RunReport()

            ' Tilordne flagget ToSpecialReport til orginalverdien
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.ToSpecialReport = True
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = False
                        Next
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Else
            MsgBox(LRS(35207, Nothing, Nothing, Nothing), MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
        End If

        oReport = Nothing

        oMyDal.Close()
        oMyDal = Nothing
        If Not oVismaCommandLine Is Nothing Then
            oVismaCommandLine = Nothing
        End If

        Exit Sub

' Shows the error text and closes the connection if it is still open; the report object and flags
' are left as they are.
errCmdReportOverview:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Detail report (number 992) with logging. It uses the same selection as the total report for
    ''' exported payments, but it never unflags a payment whose invoices all fail, and it passes the
    ''' log object to the report.
    ''' </summary>
    Private Sub mnuReportDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuReportDetail.Click
        Dim oReport As vbbabel.BabelReport = New vbbabel.BabelReport
        Dim oBabelFile As vbbabel.BabelFile
        Dim oBatch As vbbabel.Batch
        Dim oPayment As vbbabel.Payment
        Dim oInvoice As vbbabel.invoice
        Dim bReportOK As Boolean
        Dim sErrString As String
        Dim sLogFilename As String
        Dim oMyDal As vbbabel.DAL = New vbbabel.DAL
        Dim ovismaCommandLine As New VismaCommandLine
        Dim oBabelLog As vbLog.vbLogging
        Dim bLoggingActivated As Boolean
        Dim iRC As Short

        On Error GoTo errCmdReportDetail

        Dim sUID As String = oVismaCommandLine.UID
        Dim sPWD As String = oVismaCommandLine.PWD
        Dim sDBase As String = oVismaCommandLine.SystemDatabase
        Dim sInstance As String = oVismaCommandLine.Instance
        oMyDal = ConnectToVismaBusinessDB(False, sErrString, True, "")

        ' The log file goes in the folder returned for this connection and system database, and is
        ' always named Log.txt.
        sLogFilename = Visma_RetrieveProgramDataPelnoVik(oMyDal, sDBase) & "\Log.txt"

        ' Called in the Use_ERR_Raise mode, so any error it raises is caught by errCmdReportDetail
        ' rather than by the iRC test below.
        iRC = CheckFolder(sLogFilename, ErrorMessageType.Use_ERR_Raise, True, "Logfile", True, True)

        ' A CheckFolder result above 10 ends the handler at once, with no report, only a message naming the log file.
        If iRC > 10 Then
            bLoggingActivated = False
            oMyDal.Close()
            oMyDal = Nothing
            MsgBox("Logfile: " & sLogFilename, MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
            Exit Sub
        Else
            bLoggingActivated = True
            ' XNET 10.08.2011 -
            ' Added new section for logging
            oBabelLog = New vbLog.vbLogging

            ' The path and options are set before StartLog so the log opens with them; lines are
            ' appended rather than overwritten.
            oBabelLog.LogPath = sLogFilename

            oBabelLog.LogDetail = vbLog.vbLogging.DetailLevel.Conditions
            oBabelLog.LogType = vbLog.vbLogging.enumLogType.csvInOne
            oBabelLog.AutoDeleteLines = 5000
            oBabelLog.LogOverWrite = False

            oBabelLog.StartLog()

            oBabelLog.AddLogEvent("======Visma Payment (PelnoVik) Top of cmdReportDetail_Click " & New String("="c, 58), vbLog.vbLogging.DetailLevel.Conditions)
            oBabelLog.Heading = "Visma Payment (PelnoVik) info: "

        End If

        bReportOK = False

        oReport.ReportNumber = 992
        oReport.Preview = True
        oReport.Heading = LRS(35267, Nothing, Nothing, Nothing)
        ' Changed 05.09.2011
        oReport.ToPrint = False
        oReport.AskForPrinter = False
        oReport.ToEmail = False
        oReport.ExportType = ""
        oReport.ExportFilename = ""
        oReport.BreakLevel = 4 ' Detail
        oReport.PrinterName = ""
        oReport.UseLongDate = False
        oReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.ShortDate
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' Mark all to ToSpecialReport = TRUE/FALSE depending on selected or not
        ' ---------------------------------------------
        If Not oBabelFiles Is Nothing Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Exported Then
                            If Val(oPayment.StatusCode) > 2 Then
                                oPayment.ToSpecialReport = False
                            Else
                                oPayment.ToSpecialReport = True
                                bReportOK = True
                            End If

                            ' Unlike the total and overview reports, there is no bReport check
                            ' here, so a qualifying payment stays flagged even when none of its
                            ' invoices qualify.
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Original Then
                                    ' XNET 15.09.2011
                                    ' New test, avoid reporting credit card "contro" transactions in Finance Report
                                    ' Not reported if:
                                    ' Statuscode > 2
                                    ' XonNET 04.06.2012
                                    If Val(oInvoice.Visma_StatusCode) > 2 And Val(oInvoice.Visma_StatusCode) <> 90 Then
                                        oInvoice.ToSpecialReport = False
                                    Else
                                        oInvoice.ToSpecialReport = True
                                    End If
                                Else
                                    'Don't report a Payment if all invoices belongs to a different BB (flagged with MATCH_Original = False)
                                    oInvoice.ToSpecialReport = False
                                End If
                            Next
                        Else
                            oPayment.ToSpecialReport = False
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If

        ' The log object is always set at this point, because the only branch that leaves it unset
        ' exits the handler early.
        If bReportOK = True Then
            oReport.OwnerForm = frmStart
            oReport.LoggingActivated = bLoggingActivated
            oReport.BabelLog = oBabelLog

            oReport.BabelFiles = oBabelFiles
            oReport.Special = "VismaBusiness"
            oReport.VISMA_ConnectionString = oMyDal.Connectionstring
            oReport.VISMA_BBDB = oVismaCommandLine.BBDatabase
            oReport.BreakLevel = 4 ' Detail
            oReport.RunReport()

            ' Tilordne flagget ToSpecialReport til orginalverdien
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.ToSpecialReport = True
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = False
                        Next
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Else
            MsgBox(LRS(35207, Nothing, Nothing, Nothing), MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
        End If

        oReport = Nothing

        ' Marks the end of the handler in the log whether or not the report ran.
        oBabelLog.AddLogEvent("End of cmdReportDetail_Click ", vbLog.vbLogging.DetailLevel.Conditions)
        oBabelLog = Nothing

        oMyDal.Close()
        oMyDal = Nothing
        If Not oVismaCommandLine Is Nothing Then
            oVismaCommandLine = Nothing
        End If

        Exit Sub

errCmdReportDetail:
        MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        ' The error may come before the log was created, for example from the connection or
        ' CheckFolder, so the log is written to only if it exists.
        If Not oBabelLog Is Nothing Then
            oBabelLog.AddLogEvent("In errorhandler of cmdReportDetail_Click ", vbLog.vbLogging.DetailLevel.Conditions)
        End If
        oBabelLog = Nothing

    End Sub
    ''' <summary>
    ''' Error report. Only an exported payment that has an invoice carrying an ErrorObject with
    ''' ErrorType "Error" sets bFoundErrors; both that payment and that invoice are flagged.
    ''' </summary>
    Private Sub cmdReportError_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuReportError.Click
        Dim oReport As vbbabel.BabelReport = New vbbabel.BabelReport
        Dim oBabelFile As vbbabel.BabelFile
        Dim oBatch As vbbabel.Batch
        Dim oPayment As vbbabel.Payment
        Dim oInvoice As vbbabel.invoice
        Dim oError As vbbabel.ErrorObject
        Dim bReportOK As Boolean
        Dim bFoundErrors As Boolean
        Dim sErrString As String
        Dim ovismaCommandLine As New VismaCommandLine
        Dim sUID, sPWD, sDBase, sInstance As String
        Dim oMyDal As vbbabel.DAL = New vbbabel.DAL

        On Error GoTo errCmdReportError
        bFoundErrors = False

        sUID = oVismaCommandLine.UID
        sPWD = oVismaCommandLine.PWD
        sDBase = oVismaCommandLine.SystemDatabase
        sInstance = oVismaCommandLine.Instance

        oMyDal = ConnectToVismaBusinessDB(False, sErrString, True, "")

        ' Mark all to ToSpecialReport = TRUE/FALSE depending on selected or not
        ' ---------------------------------------------
        If Not oBabelFiles Is Nothing Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Exported Then
                            ' Ok if error on invoices
                            bReportOK = False
                            For Each oInvoice In oPayment.Invoices
                                For Each oError In oInvoice.ErrorObjects
                                    ' The comparison is with the exact string "Error"; error
                                    ' objects of any other type do not flag anything.
                                    If oError.ErrorType = "Error" Then
                                        bFoundErrors = True
                                        oPayment.ToSpecialReport = True
                                        oInvoice.ToSpecialReport = True
                                    End If
                                Next oError
                            Next oInvoice
                        Else
                            ' Unexported payments are flagged True here but do not set
                            ' bFoundErrors, so on their own they never cause the report to run.
                            oPayment.ToSpecialReport = True
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If

        If bFoundErrors = True Then
            ' Uses the same report number as the detail report; Special "ErrorReport" is what
            ' distinguishes it from the detail report.
            oReport.ReportNumber = 992
            oReport.Preview = True
            oReport.Heading = LRS(35013, Nothing, Nothing, Nothing)
            ' Changed 05.09.2011
            oReport.ToPrint = False
            oReport.AskForPrinter = False
            oReport.ToEmail = False
            oReport.ExportType = ""
            oReport.ExportFilename = ""
            oReport.PrinterName = ""
            oReport.UseLongDate = False
            oReport.VISMA_ConnectionString = oMyDal.Connectionstring
            oReport.VISMA_BBDB = oVismaCommandLine.BBDatabase
            oReport.BreakLevel = 4 ' Detail
            oReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.ShortDate
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            ' Create a dummy file with the errorobjects from all files, batches, payments
            ' Changed 06.01.2006 - The report object configured above is used

            oReport.BabelFiles = oBabelFiles
            oReport.OwnerForm = frmStart
            oReport.Special = "ErrorReport"
            oReport.RunReport()

            ' Set all to false, no matter if they were exported
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.ToSpecialReport = False
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.ToSpecialReport = False
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile


        Else
            ' Shown when no exported payment has an invoice with an "Error" object.
            MsgBox(LRS(35207, Nothing, Nothing, Nothing), MsgBoxStyle.Exclamation, "Visma Payment (PelnoVik)")
        End If

        oReport = Nothing
        oMyDal.Close()
        oMyDal = Nothing
        If Not oVismaCommandLine Is Nothing Then
            oVismaCommandLine = Nothing
        End If

        Exit Sub

' This error path shows no message; it only releases the report and closes the connection if one
' is open.
errCmdReportError:
        oReport = Nothing
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
    End Sub
End Class
