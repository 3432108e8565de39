' Menu handlers on the start form that turn picked payment files into other text layouts and open
' setup dialogs that share the form's oProfile. The merge and split handlers both import each
' picked file into a new BabelFiles collection first, then walk files, batches, payments and
' invoices to write their output. Merge writes fixed-width 79-character records into one appended
' text file, framed by a header from the first payment and two trailer records built from the
' invoice count. Split writes one semicolon-separated file per payment into the folder held in
' oProfile.Custom1Value, then passes every picked file to backup handling. The omitted-payments
' handler brackets its work with a company flag in the database that is set first and cleared at
' the end.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Partial Friend Class frmStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports every picked file, then writes all invoices of all payments into a single record
    ''' file. The header and the file name come from the first payment found, and the trailers need
    ''' the invoice count, so writing is done only after all imports have finished.
    ''' </summary>
    Public Sub NAV_MergeFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NAV_MergeFiles.Click
        Dim sFileNames() As String
        Dim aFilesArray(,) As String
        Dim ix As Short
        Dim bFilesExists As Boolean = False
        Dim BabelFiles1 As valdeNia.BabelFiles
        Dim BabelFile1 As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim lCounter As Short

        Dim fs As Scripting.FileSystemObject
        Dim oTextFile As Scripting.TextStream
        Dim bFirstRecord As Boolean
        Dim iAntInvoices As Integer
        Dim sLine As String
        Dim sAccount As String
        Dim iPos As Short

        ' When aFilesArray holds entries, its (1,0) element is passed to the picker as its start
        ' value; otherwise an empty string is passed.
        If vb_Utils.Array_IsEmpty(aFilesArray) Then
            sFileNames = vb_Utils.Filenamepicker(dlgFileNameOpen, True, "", "", "")
        Else
            sFileNames = vb_Utils.Filenamepicker(dlgFileNameOpen, True, aFilesArray(1, 0), "", "")
        End If

        ' Each picked name gets its own BabelFile in BabelFiles1, so the write loop below walks
        ' the files in the order they were picked.
        If Not vb_Utils.Array_IsEmpty(sFileNames) Then
            bFilesExists = True
            BabelFiles1 = New valdeNia.BabelFiles
            ' Find number of paysfiles;
            For ix = 0 To UBound(sFileNames)

                BabelFile1 = BabelFiles1.Add
                BabelFile1.ImportFormat = CShort("1036")
                BabelFile1.FilenameIn = sFileNames(ix)

                ' Print reports
                BabelFile1.REPORT_Print = valdeNia.BabelFiles.PrintType.NoPrint
                BabelFile1.REPORT_Screen = valdeNia.BabelFiles.PrintType.NoPrint
                BabelFile1.VB_FilenameInNo = 1

                ' For now, 05.01.2021
                BabelFile1.Special = "EVDAREL-RTV"

                ' The write loop below reads the batches, payments and invoices that this import
                ' leaves on BabelFile1.
                lCounter = BabelFile1.Import()

            Next ix

        Else
            bFilesExists = False

        End If

        If bFilesExists = False Then
            MsgBox("No files picked", MsgBoxStyle.Information)

        Else

            ' bFirstRecord gates the header: the text file is opened only for the first payment
            ' met across all imported files, so every later payment, even with another account or
            ' date, is written into that same file.
            fs = New Scripting.FileSystemObject
            bFirstRecord = False
            sAccount = ""
            iAntInvoices = 0
            For Each BabelFile1 In BabelFiles1
                For Each oBatch In BabelFile1.Batches
                    For Each oPayment In oBatch.Payments

                        If Not bFirstRecord Then

                            ' The name joins E_Account and DATE_Payment of the first payment under
                            ' a fixed folder. ForAppending with create set to True means a second
                            ' run for the same account and date adds another full header, detail
                            ' and trailer set to the end of the existing file.
                            oTextFile = fs.OpenTextFile("C:\CONCAT\RTVSamlet" & oPayment.E_Account & oPayment.DATE_Payment & ".TXT", Scripting.IOMode.ForAppending, True)

                            ' Add Headerrecord 1
                            sLine = "1"
                            ' Fra konto    pos 2-5
                            sLine = sLine & PadRight(oPayment.E_Account, 4, " ")
                            ' Til konto (0000)   pos 6-9
                            sLine = sLine & "8801  "
                            ' dato    pos 11-16
                            sLine = sLine & Strings.Right(oPayment.DATE_Payment, 2) & Mid(oPayment.DATE_Payment, 5, 2) & Mid(oPayment.DATE_Payment, 3, 2) & "   "
                            ' Firmanavn pos 20 -79
                            sLine = sLine & oPayment.E_Name
                            ' The header's date part reorders DATE_Payment's characters as the
                            ' last two, then 5-6, then 3-4, which gives day, month and two-digit
                            ' year when the value is held as year-month-day digits. The line is
                            ' then padded to 79 characters, like every record this handler writes.
                            sLine = PadRight(sLine, 79, " ")

                            ' Kept for the "8" trailer, which is written after all loops, when
                            ' oPayment no longer points at the first payment.
                            sAccount = oPayment.E_Account

                            oTextFile.WriteLine(sLine)

                            bFirstRecord = True

                        End If

                        ' Each invoice gives one "2" record, and each record is counted in
                        ' iAntInvoices for both trailers.
                        For Each oInvoice In oPayment.Invoices

                            ' Add Transaksjonsinfo 2
                            sLine = "2"
                            ' Fra konto    pos 2-5
                            sLine = sLine & PadRight(oPayment.E_Account, 4, " ")
                            ' Til konto (0000)   pos 6-9
                            sLine = sLine & "8801"
                            ' Faktura;                pos 10 - 20
                            For Each oFreeText In oInvoice.Freetexts
                                ' iPos is the position of the last colon in the free text, or 0
                                ' when there is none.
                                iPos = InStrRev(oFreeText.Text, ":")
                                ' Strings.Left returns a shorter string when the text has fewer
                                ' than 11 characters, and it is added without padding, so the
                                ' fields after it start earlier in the record.
                                sLine = sLine & Strings.Left(oFreeText.Text, 11)
                                ' For payments whose ImportFormat is 902, the 30-character field
                                ' is left blank instead of being taken from the free text.
                                If oPayment.ImportFormat = 902 Then
                                    sLine = sLine & Space(30)
                                Else
                                    ' Takes character 13 up to just before the last colon; with no
                                    ' colon at position 13 or later the field is blank. With
                                    ' "12345678901 ABC Name:xyz", the last colon is at 21 and the
                                    ' length 8 gives "ABC Name".
                                    sLine = sLine & PadRight(Mid(oFreeText.Text, 13, Math.Max(iPos - 13, 0)), 30, " ") ' Up to the last colon, pos 31 - 58
                                End If
                                ' Only the first free text of an invoice is used. An invoice with
                                ' no free texts adds neither the 11-character part nor the
                                ' 30-character field, so its amount follows the "8801" directly.
                                Exit For
                            Next oFreeText
                            ' Beløp;         pos pos 59 - 68
                            sLine = sLine & PadLeft(CStr(oInvoice.MON_InvoiceAmount), 9, "0") & "000000"
                            sLine = PadRight(sLine, 79, " ")
                            oTextFile.WriteLine(sLine)

                            ' This count feeds both trailer records.
                            iAntInvoices = iAntInvoices + 1

                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next BabelFile1

            ' The "8" record ends with the detail count in 7 digits. Str(42) gives " 42", Trim
            ' drops the leading space, and PadLeft makes it "0000042".
            If bFirstRecord Then
            ' Add Slutt 8 and 999998
            sLine = "8"
            ' Fra konto    pos 2-5
            sLine = sLine & PadRight(sAccount, 4, " ")
            ' Til konto (0000)   pos 6-9
            sLine = sLine & "8801"
            ' Reserve      pos   10-20
            sLine = sLine & Space(11)
            ' Antall sluttlinjer
            sLine = sLine & PadLeft(Trim(Str(iAntInvoices)), 7, "0")
            ' Pad the rest with blanks
            sLine = PadRight(sLine, 79, " ")
            ' oTextFile is opened only by the first payment, so the trailer is written only when
            ' at least one payment was imported. The trailer uses the first payment's account,
            ' because sAccount is set only once.
            oTextFile.WriteLine(sLine)

            ' iAntInvoices + 3 equals the number of lines written in this run: the header, each
            ' detail line, the "8" record and this one. With 42 invoices the count is "0000045".
            sLine = "999998801" & Space(11)
            sLine = sLine & PadLeft(Trim(Str(iAntInvoices + 3)), 7, "0")
            sLine = PadRight(sLine, 79, " ")
            oTextFile.WriteLine(sLine)

            oTextFile.Close()
            End If

        End If

        ' Runs on every path, including "No files picked", where oTextFile and fs were never
        ' assigned and are still Nothing.
        If Not oTextFile Is Nothing Then
            oTextFile.Close()
            oTextFile = Nothing
        End If
        If Not fs Is Nothing Then
            fs = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Imports the picked files, asks whether to go on when some could not be read, then writes one
    ''' CSV per payment and passes every picked file to backup handling.
    ''' </summary>
    Private Sub NAV_SplitT14Files_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NAV_SplitT14Files.Click

        Dim sFileNames() As String

        ' Temp multifiles
        Dim bFilesExists As Boolean
        Dim BabelFiles1 As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim fs As Scripting.FileSystemObject
        Dim iFile As Integer
        Dim i As Integer
        Dim sLine As String
        Dim bContinue As Boolean
        Dim bError As Boolean = False
        Dim sErrorText As String = ""
        Dim sFilename As String
        Dim fT As Scripting.TextStream
        Dim bFirstPayment As Boolean

        ' When aFilesArray holds entries, its (1,0) element is the picker's start value.
        If vb_Utils.Array_IsEmpty(aFilesArray) Then
            sFileNames = vb_Utils.Filenamepicker(dlgFileNameOpen, True, "", "", "")
        Else
            sFileNames = vb_Utils.Filenamepicker(dlgFileNameOpen, True, aFilesArray(1, 0), "", "")
        End If

        If Not vb_Utils.Array_IsEmpty(sFileNames) Then
            'OK, we have one or more files, lets go for it
            bFilesExists = True
            BabelFiles1 = New valdeNia.BabelFiles
            ' Find number of paysfiles;
            For iFile = 0 To UBound(sFileNames)
                oBabelFile = BabelFiles1.Add
                oBabelFile.ImportFormat = CInt("1036") ' Edifact;
                oBabelFile.FilenameIn = sFileNames(iFile)
                oBabelFile.REPORT_Print = valdeNia.BabelFiles.PrintType.NoPrint ' 23.06.2010 - Changed from Yes
                oBabelFile.REPORT_Screen = valdeNia.BabelFiles.PrintType.NoPrint
                oBabelFile.VB_FilenameInNo = 1
                ' An error raised by Import jumps to ErrorFromFilename. That label sets bContinue
                ' to False, and Resume Next carries on at the line after the failing one, so the
                ' loop goes on to the next file.
                On Error GoTo ErrorFromFilename
                bContinue = True
                i = oBabelFile.Import()
                ' Switching the handler off here means later errors, such as the Err.Raise in the
                ' file-name loop, leave this Sub instead of jumping to ErrorFromFilename.
                On Error GoTo 0
                If Not bContinue Then
                    'Not able to read file ....
                    BabelFiles1.Remove(oBabelFile.Index)
                    bError = True
                    ' The first failure starts the message with its Norwegian heading. Each later
                    ' failure adds its file name on a new line.
                    If EmptyString(sErrorText) Then
                        sErrorText = "Følgende fil(er) ble ikke importert: " & vbCrLf & sFileNames(iFile)
                    Else
                        sErrorText = sErrorText & vbCrLf & sFileNames(iFile)
                    End If
                End If
            Next iFile
        Else
            'OK, No files specified
            bFilesExists = False
        End If
        If bFilesExists = False Then
            MsgBox("No files picked", MsgBoxStyle.Information)
        Else
            bContinue = True
            If Not EmptyString(sErrorText) Then
                ' 6 is the Yes result of a YesNo message box. Any other answer sets bContinue to
                ' False, which skips both the CSV writing and the backup step.
                i = MsgBox(sErrorText & vbCrLf & vbCrLf & "Ønsker du å fortsette med splitting av filer?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Fortsette?")
                If i = 6 Then
                    ' Continue
                    bContinue = True
                Else
                    bContinue = False
                End If
            End If

            If bContinue = True Then
                ' 1. Create new File
                ' add running no and date to name

                sFilename = Trim(oProfile.Custom1Value) & "\"

                fs = New Scripting.FileSystemObject
                For Each oBabelFile In BabelFiles1
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments

                            ' Reset for every payment, so each payment gets its own CSV. The
                            ' header and file are created at its first invoice. A payment without
                            ' invoices gets no file.
                            bFirstPayment = True

                            For Each oInvoice In oPayment.Invoices
                                If bFirstPayment Then

                                    ' add running no and date to name
                                    Dim sBFilename As String = ""
                                    ' The name joins the payment amount, the file's production
                                    ' date, I_Account and I_Name, with a counter suffix from _1 up
                                    ' to _1000. The first name that does not exist yet is used.
                                    ' When every name exists, the loop ends with i at 1001.
                                    For i = 1 To 1000
                                        sBFilename = sFilename & Trim(Str(oPayment.MON_InvoiceAmount)) & "-" & oBabelFile.DATE_Production & "-" & oPayment.I_Account & "-" & oPayment.I_Name _
                                                     & "_" & Trim(Str(i)) & ".csv"
                                        If Not fs.FileExists(sBFilename) Then
                                            Exit For
                                        End If
                                    Next i
                                    ' Raises error 2983 once the counter has passed 998. With the
                                    ' handler switched off above, the error leaves this Sub, and
                                    ' any file already open stays open.
                                    If i > 998 Then
                                        Err.Raise(2983, "NAV_SplitT14Files", "PelnoVik is not able to create a unique filename because there are to many identical files.")
                                    End If

                                    ' ForAppending with create set to True creates the file,
                                    ' because the loop above chose a name that did not exist.
                                    fT = fs.OpenTextFile(sBFilename, Scripting.IOMode.ForAppending, True)

                                    ' The "H" record holds ten semicolon-terminated fields.
                                    ' DATE_Production fills four of them, and one field is a
                                    ' single space.
                                    sLine = "H;"
                                    sLine = sLine & oBabelFile.DATE_Production & ";"
                                    sLine = sLine & oPayment.E_Name & ";"
                                    sLine = sLine & oBabelFile.DATE_Production & ";"
                                    sLine = sLine & oBabelFile.IDENT_Receiver & ";"
                                    sLine = sLine & " " & ";"
                                    sLine = sLine & oPayment.I_Account & ";"
                                    sLine = sLine & oBabelFile.EDI_MessageNo & ";"
                                    sLine = sLine & oBabelFile.DATE_Production & ";"
                                    sLine = sLine & oBabelFile.DATE_Production & ";"
                                    fT.WriteLine(sLine)

                                    bFirstPayment = False

                                End If

                                ' One "E" record is written per invoice, with twelve
                                ' semicolon-terminated fields. The amount is written with
                                ' Trim(Str(...)) so it has no leading space.
                                sLine = "E;"
                                sLine = sLine & oPayment.REF_Bank1 & ";"
                                sLine = sLine & oPayment.I_Adr1 & ";"
                                sLine = sLine & oPayment.I_Name & ";"
                                sLine = sLine & oInvoice.Unique_Id & ";"
                                sLine = sLine & oPayment.I_Adr3 & ";"
                                sLine = sLine & oInvoice.REF_Bank & ";"
                                sLine = sLine & oInvoice.REF_Own & ";"
                                sLine = sLine & " " & ";"
                                sLine = sLine & " " & ";"
                                sLine = sLine & Trim(Str(oInvoice.MON_InvoiceAmount)) & ";"
                                sLine = sLine & "KU" & ";"
                                fT.WriteLine(sLine)

                            Next oInvoice
                            ' bFirstPayment is False only if a header was written, so fT is open
                            ' here. The D, A and T records all carry the same payment-level
                            ' MON_InvoiceAmount, and the file is closed after T.
                            If Not bFirstPayment Then
                            sLine = "D;"
                            sLine = sLine & Trim(Str(oPayment.MON_InvoiceAmount)) & ";"
                            fT.WriteLine(sLine)
                            sLine = "A;"
                            sLine = sLine & Trim(Str(oPayment.MON_InvoiceAmount)) & ";"
                            fT.WriteLine(sLine)
                            sLine = "T;"
                            sLine = sLine & Trim(Str(oPayment.MON_InvoiceAmount)) & ";"
                            fT.WriteLine(sLine)
                            fT.Close()
                            fT = Nothing
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                'Sletter originalfilen ?
                For iFile = 0 To UBound(sFileNames)
                    ' Flytt orginalfilen til backup;
                    Dim oFileBackup As New valdeNia.BabelFileHandling
                    ' The loop walks sFileNames rather than BabelFiles1, so files that were
                    ' dropped after a failed import are also passed to backup with
                    ' DeleteOriginalFile set to True.
                    oFileBackup.BackupPath = oProfile.BackupPath
                    oFileBackup.SourceFile = sFileNames(iFile)
                    oFileBackup.DeleteOriginalFile = True
                    oFileBackup.FilesetupID = CShort(8)
                    oFileBackup.InOut = "I"
                    oFileBackup.FilenameNo = CShort(8)
                    oFileBackup.Client = vbNullString
                    oFileBackup.TheFilenameHasACounter = False
                    oFileBackup.BankAccounting = "B"
                    bContinue = oFileBackup.CreateBackup()
                    oFileBackup = Nothing
                Next iFile
            End If
        End If

        MsgBox("Vellykket splitting!")
        Exit Sub

' Reached only through On Error from the Import call. Resume Next continues at the On Error GoTo 0
' line right after it.
ErrorFromFilename:
        bContinue = False
        Resume Next

    End Sub
    ''' <summary>
    ''' Shows an information box only, with no other action.
    ''' </summary>
    Public Sub SybeVel_Balance_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SybeVel_Balance.Click
        MsgBox("The function SybeVel_Balance_Click is not yet converted to vb.net" & vbCrLf & vbCrLf & "Please contact Northwind Systems", MsgBoxStyle.Critical, "Function not available")
    End Sub
    ''' <summary>
    ''' Loads the payments marked as omitted for the profile's company, looks for report 503 in the
    ''' setup they belong to, deletes the omitted data, and keeps the company's
    ''' OmittedReportInProgress flag set only while this runs.
    ''' </summary>
    Public Sub PrintOmittedPayments_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PrintOmittedPayments.Click

        Dim lReturnValue As Integer
        Dim DALpayment As valdeNia.DAL = Nothing
        Dim BabelFiles1 As valdeNia.BabelFiles
        Dim BabelFile1 As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim bReturnValue As Boolean
        Dim report As valdeNia.BabelReport
        Dim sMySQL As String
        Dim oFileSetup As valdeNia.FileSetup
        Dim bFoundReport As Boolean
        Dim iReportNo As Integer
        Dim bNoOfReport As Short
        Dim oReport As valdeNia.Report

        ' new 10.023.2013
        Dim bRecordLock As Boolean

        ' The connection is opened before the Try, so a failed connect throws without reaching the
        ' Finally block or the flag updates.
        DALpayment = New valdeNia.DAL
        DALpayment.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If DALpayment.ConnectToDB() = False Then
            Throw New System.Exception(DALpayment.ErrorMessage)
        End If
        Try

        ' Flag that we are running PrintOmittedPayments, so we don't need to log into PelnoVik
        sMySQL = "UPDATE Company SET OmittedReportInProgress = True WHERE Company_ID = " & Trim(Str(oProfile.Company_ID))
        DALpayment.SQL = sMySQL
        If DALpayment.ExecuteNonQuery Then
            lReturnValue = DALpayment.RecordsAffected
        Else
            Throw New System.Exception(LRSCommon(45002) & DALpayment.ErrorMessage)
        End If

        BabelFiles1 = New valdeNia.BabelFiles

        ' bReturnValue is True when retrieval worked. Further down it decides between the report
        ' path and showing MATCH_ErrorText.
        bReturnValue = BabelFiles1.MATCH_RetrieveOmittedData(oProfile.Company_ID)

        ' new 10.023.2013
        ' check if any records are locked (in use)
        For Each BabelFile1 In BabelFiles1
            For Each oBatch In BabelFile1.Batches
                For Each oPayment In oBatch.Payments
                    ' The first payment found locked by another user ends the run at RemoveFlag.
                    ' This skips both the report and MATCH_DeleteOmittedData, so the omitted data
                    ' stays in place for a later run.
                    bRecordLock = IsPaymentLockedByAnotherUser(BabelFile1.Index, oBatch.Index, oPayment.Index, True)
                    If bRecordLock Then
                        MsgBox("One of the payments that are marked as 'Omit' are in use by another user." & vbCrLf & vbCrLf & "Payers name: " & oPayment.E_Name & vbCrLf & "Amount:      " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","), MsgBoxStyle.Critical)
                        GoTo RemoveFlag
                    End If
                Next
            Next
        Next

        bFoundReport = False
        If bReturnValue Then
            ' 28.01.2008 - Rather use first setup which have omitted payments, than first setup in setups
            If BabelFiles1.Count > 0 Then
                For Each oFileSetup In oProfile.FileSetups
                    ' Item is 1-based here. The setup used is the one whose ID matches the first
                    ' retrieved file's VB_FileSetupID, not the first setup in the profile.
                    If oFileSetup.FileSetup_ID = BabelFiles1.Item(1).VB_FileSetupID Then
                        bFoundReport = True
                        Exit For
                    End If
                Next
                ' Find a omitted payments report
                If bFoundReport Then
                    bFoundReport = False
                    ' The search runs from the last report to the first, so when a setup holds
                    ' several "503" reports, the last one is chosen.
                    For iReportNo = oFileSetup.Reports.Count To 1 Step -1
                        If oFileSetup.Reports.Item(iReportNo).ReportNo = "503" Then 'Changed to 503 09.11.2017
                            oReport = oFileSetup.Reports.Item(iReportNo)
                            ' The heading is set on the report object taken from the setup, so it
                            ' changes that setup's report in memory.
                            oReport.Heading = "SLETTEDE BETALINGER"
                            bFoundReport = True
                            Exit For
                        End If
                    Next iReportNo
                Else
                    MsgBox("Can't find correct setup-file to look for reports.", MsgBoxStyle.Critical)
                    GoTo RemoveFlag
                End If

                If bFoundReport Then

                    ' The report object receives the whole BabelFiles1 collection, including
                    ' payments from files that belong to other setups.
                    report = New valdeNia.BabelReport
                    report.BabelFiles = BabelFiles1

                Else
                    MsgBox("Can't find any reports to run.", MsgBoxStyle.Information)
                    GoTo RemoveFlag

                End If

            Else
                ' Falls through to MATCH_DeleteOmittedData and then to RemoveFlag.
                MsgBox("No payments are marked as omitted", MsgBoxStyle.Information)
            End If
        Else
            MsgBox(BabelFiles1.MATCH_ErrorText, MsgBoxStyle.Critical)
        End If

        ' This runs also when nothing was marked as omitted or retrieval failed; a report abandoned
        ' above keeps the omitted payments.
        bReturnValue = BabelFiles1.MATCH_DeleteOmittedData(oProfile.Company_ID)

' Every path inside the Try that does not throw ends here, including the GoTo jumps above, so the
' flag set at the start is cleared.
RemoveFlag:
        ' Remove the flag so we will log into PelnoVik
        sMySQL = "UPDATE Company SET OmittedReportInProgress = False WHERE Company_ID = " & oProfile.Company_ID.ToString
        ' This clears the flag set at the start.
        DALpayment.SQL = sMySQL
        If DALpayment.ExecuteNonQuery Then
            lReturnValue = DALpayment.RecordsAffected
        Else
            Throw New System.Exception(LRSCommon(45002) & DALpayment.ErrorMessage)
        End If
        Finally
        ' Closes the connection even when one of the Throw statements above has fired.
        If DALpayment Is Nothing = False Then
            DALpayment.Close()
            DALpayment = Nothing
        End If
        End Try

    End Sub
    ''' <summary>
    ''' Loads the stored old and new file paths for company 1 into the path dialog, then opens that
    ''' dialog.
    ''' </summary>
    Public Sub RenameFiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RenameFiles.Click
        Dim myDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim sCompany_ID As String
        Try

            'Used to find connection information for import of payments to database
            sCompany_ID = "1"

            ' The company ID is fixed at "1", and the same value is passed to the dialog below.
            myDal = New valdeNia.DAL
            myDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If myDal.ConnectToDB() = False Then
                Throw New System.Exception(myDal.ErrorMessage)
            End If

            sMySQL = "SELECT OriginalPath, NewPath FROM Company WHERE Company_ID = " & sCompany_ID

            myDal.SQL = sMySQL
            If myDal.Reader_Execute Then
                ' Each row read overwrites both text boxes, so when several rows come back, the
                ' last one is shown.
                Do While myDal.Reader_ReadRecord
                    frmChangeFilePaths.txtFilepathFrom.Text = myDal.Reader_GetString("OriginalPath")
                    frmChangeFilePaths.txtFilepathTo.Text = myDal.Reader_GetString("NewPath")
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002) & myDal.ErrorMessage)
            End If

        Catch ex As Exception
            If Not myDal Is Nothing Then
                myDal.Close()
                myDal = Nothing
            End If
            ' A connection or query error is shown, but the dialog is still opened below with
            ' whatever the text boxes hold.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "RenameFile_Click")
        End Try
        ' After a caught error, myDal is already Nothing, so it is closed only once.
        If Not myDal Is Nothing Then
            myDal.Close()
            myDal = Nothing
        End If

        ' Send in parameters to be used in the updating of DB
        frmChangeFilePaths.SetCompanyID(sCompany_ID)
        frmChangeFilePaths.ShowDialog()

    End Sub
    Public Sub GALRATOR_Findaccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles GALRATOR_Findaccount.Click
        ' Passes the profile's company ID to the dialog before showing it modally. The form
        ' reference is then set to Nothing.
        frmGalrator.SetCompanyID(oProfile.Company_ID)
        frmGalrator.ShowDialog()
        frmGalrator = Nothing
    End Sub
    Public Sub SetupClientSplit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupClientSplit.Click
        Dim oCSSetupObj As BabelSetup.ClientSplit
        Dim bCSOk As Boolean

        ' Both outcomes end with Load(1). Only a True result from Start first takes back the
        ' dialog's Profile and saves it, so edits made through the dialog are kept only on
        ' success.
        oCSSetupObj = New BabelSetup.ClientSplit
        oCSSetupObj.Profile = oProfile
        bCSOk = oCSSetupObj.Start()
        If bCSOk Then
            oProfile = oCSSetupObj.Profile
            oProfile.Save(1)
            oProfile.Load(1)
        Else
            oProfile.Load(1)
        End If

    End Sub
    Public Sub MatchingClients_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MatchingClients.Click

        ' Set Client(ERP) information
        Dim oClientSetupObject As BabelSetup.ClientSetup
        Dim bMatchclientOk As Boolean

        ' The wait cursor covers the whole dialog run and is set back at the end of the handler.
        Me.Cursor = Cursors.WaitCursor

        oClientSetupObject = New BabelSetup.ClientSetup
        oClientSetupObject.Profile = oProfile

        ' A False result reloads oProfile with Load(1). A True result leaves oProfile as the
        ' dialog left it, without saving here.
        bMatchclientOk = oClientSetupObject.StartNew()
        If bMatchclientOk Then
            ' 03.01.2017
            ' Security in BB;
        Else
            oProfile.Load(1)
        End If

        Me.Cursor = Cursors.Default
    End Sub
    Public Sub MatchingManualSetup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MatchingManualSetup.Click
        ' The values are read from the form while it is still open. It is closed only after the
        ' profile and the ERP ID information have been updated.
        VB6.ShowForm(frmMATCH_ManualSetup, 1, Me)
        If Not frmMATCH_ManualSetup.WasFormCanceled Then
            ' CheckState Checked (1) and Indeterminate (2) both convert to True. Only the ERP ID
            ' base is saved to storage here, where matching keeps it (Profile.Save leaves it out).
            oProfile.ManMatchFromERP = CBool(frmMATCH_ManualSetup.chkMatchARItem.CheckState)
            oProfile.ERPPaymentID = frmMATCH_ManualSetup.txtERPID.Text
            bb_utils.UpdateUniqueERPIDInfo(oProfile.Company_ID, oProfile.ERPPaymentID)
        End If
        ' Closes the form on both outcomes, whether or not the dialog was cancelled.
        frmMATCH_ManualSetup.Close()

    End Sub
    Public Sub SetupCompanyInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupCompanyInfo.Click
        Dim oCompanySetupObj As BabelSetup.Company
        Dim bCompanyOk As Boolean

        ' Follows the same save-and-reload pattern as client split. The profile object itself is
        ' passed in, so it is not read back from the dialog.
        oCompanySetupObj = New BabelSetup.Company
        oCompanySetupObj.Profile = oProfile
        bCompanyOk = oCompanySetupObj.Start()
        If bCompanyOk Then
            oProfile.Save(1)
            oProfile.Load(1)
        Else
            oProfile.Load(1)
        End If

    End Sub
    Public Sub SetupDocumentation_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupDocumentation.Click
        Call BBDocumentation()
    End Sub
    Public Sub SetupShortcut_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SetupShortcut.Click
        ' iSelectedProfile is 0 when no profile is selected. In that case no shortcut is created.
        If iSelectedProfile = 0 Then
            ' No profile selected;
            MsgBox(LRS(60042), MsgBoxStyle.Critical)
        Else
            ' A result above 0 counts as success. Both messages name the selected profile's short
            ' name.
            If CreateShortcut(sSelectedShortname, "PelnoVik") > 0 Then
                MsgBox(LRS(62024, sSelectedShortname), MsgBoxStyle.Information, "PelnoVik")
            Else
                MsgBox(LRS(62025, sSelectedShortname), MsgBoxStyle.Information, "PelnoVik")
            End If
        End If

    End Sub
    Public Sub HelpAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpAbout.Click

        ' The program version is the ProductVersion of the valdeNia library in the application
        ' folder. Each ".0." in it is replaced by ".", which drops a zero middle part. The
        ' database version comes from GetVersion.
        frmAbout.lblVersion.Text = "Programversion " & Replace(System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".") & vbCrLf & "DatabaseVersion " & GetVersion(False)
        frmAbout.Text = LRS(60041) & " PelnoVik"
        frmAbout.lblAppPath.Text = "Program:       " & My.Application.Info.DirectoryPath
        frmAbout.lblDatabasePath.Text = "Database:"
        ' With SQL Server in use, the box shows the connection string; otherwise it shows the
        ' database file path.
        If BB_UseSQLServer() Then
            frmAbout.txtDatabasePath.Text = FindBBConnectionString(False)
        Else
            frmAbout.txtDatabasePath.Text = BB_DatabasePath(False, True, True)
        End If
        frmAbout.txtLicensePath.Text = BB_LicensePath()
        frmAbout.Show()


    End Sub

End Class
