' Implements customer-specific treatments for payment import files and their payment collections,
' each called with the loaded BabelFiles. One treatment rewrites fixed-width SWIFT text files into
' anonymized copies, using the matching payment's invoice data. Others check or fill in receiver
' accounts (by modulus 11, from a spreadsheet, or by length) and can run the special report number
' 3 for flagged payments. The last one stores newly seen accounts in a database table keyed by a
' case number. The loop variables oBabelFile, oBatch, oPayment and oInvoice are not local to any
' of these functions, so each catch block sees the items that were being processed when the
' failure happened.
Option Strict Off
Option Explicit On


Partial Module TreatZaldeVia

    '**********************************************************************************************************
    '** Treat SWIFT-files from SAP; writes an anonymized copy (.Anonym) of each file
    '** 13.01.12
    '**********************************************************************************************************
    Public Function TreatRalnoVoHelse(ByRef oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        ' The input files are fixed-width: every record is 80 characters plus CRLF (82), except
        ' the last record of a file, which has no line break.
        Dim oFs As Scripting.FileSystemObject
        Dim oFsT As Scripting.TextStream
        Dim sFilename As String
        Dim sNewString As String
        Dim sPath1 As String
        Dim sFile1 As String
        Dim sDummy As String
        Dim sTmp As String
        Dim sSwift02Block As String
        Dim sSwi02RemAdrNO As String
        Dim sB_value_Dato As String
        Dim sTmp1 As String
        Dim sSwift02Rest As String
        Dim bFoundMatch As Boolean

        Try

            '-----------Customer 9
            sFilename = Trim(oProfile.Custom1Value)

            ' Find path and filename
            oFs = New Scripting.FileSystemObject
            ' Custom1Value holds a folder and a file pattern, for example "C:\in\*.txt", which
            ' splits into the folder "C:\in" and the pattern "*.txt". The value must contain a
            ' backslash.
            sPath1 = Left(sFilename, InStrRev(sFilename, "\") - 1)
            sFile1 = Mid(sFilename, InStrRev(sFilename, "\") + 1)

            ' Each file that matches the pattern in the top folder is handled on its own, and
            ' sNewString collects the rewritten text of that file.
            For Each sTmp In My.Computer.FileSystem.GetFiles( _
             sPath1, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sFile1)

                sNewString = ""
                oFsT = oFs.OpenTextFile(sTmp, Scripting.IOMode.ForReading, False)
                sDummy = oFsT.ReadAll

                ' Records are taken from the front of sDummy until fewer than 80 characters
                ' remain, so any short tail is dropped from the copy.
                Do While Len(sDummy) >= 80

                    If Len(sDummy) = 80 Then
                        ' Last record in file;
                        sTmp1 = sDummy.Substring(0, 80)
                        sDummy = ""
                    Else
                        sTmp1 = sDummy.Substring(0, 82)
                    End If
                    ' An SWI02 record starts a block that runs up to the next SWI02 record. The
                    ' block is handled as a whole, and sDummy then moves past its full length at
                    ' the end of this branch.
                    If sTmp1.Substring(0, 8) = "940SWI02" Then
                        ' A SWIFT02-record can be up to 4 or more records ( a SWIFT01-record is hidden)

                        sSwift02Block = ExtractSWI02Block(sDummy)

                        ' Offset 174 is 164 + 10, so this reads columns 10 to 14 of the block's
                        ' third 82-character record.
                        sB_value_Dato = sSwift02Block.Substring(174, 5)

                        ' find the payment witi the same B_Value_date; 
                        sSwi02RemAdrNO = ""
                        bFoundMatch = False
                        For Each oBabelFile In oBabelFiles
                            For Each oBatch In oBabelFile.Batches
                                For Each oPayment In oBatch.Payments
                                    ' Characters 1 to 5 of Payment_ID are compared with the five
                                    ' characters read from the block.
                                    If oPayment.Payment_ID.Substring(1, 5) = sB_value_Dato Then
                                        bFoundMatch = True
                                        For Each oInvoice In oPayment.Invoices
                                            ' Only the first three slash-separated parts of the
                                            ' invoice's REF_Own are kept, for example "A/B/C/D"
                                            ' becomes "A/B/C".
                                            sSwi02RemAdrNO = vb_Utils.xDelim(oInvoice.REF_Own, "/", 1, "", "", "") & "/" & vb_Utils.xDelim(oInvoice.REF_Own, "/", 2, "", "", "") & "/" & vb_Utils.xDelim(oInvoice.REF_Own, "/", 3, "", "", "")
                                            sSwift02Rest = sSwift02Block
                                            ' The last record of the file has no line break; give it one so every record is 82 characters.
                                            If Len(sSwift02Rest) Mod 82 = 80 Then sSwift02Rest = sSwift02Rest & vbCrLf
                                            ' The block is walked again for each invoice of the
                                            ' matching payment, so a payment with two invoices
                                            ' writes two edited copies of the block.
                                            Do
                                                sTmp1 = sSwift02Rest.Substring(0, 82)
                                                sSwift02Rest = sSwift02Rest.Substring(82)
                                                If sTmp1.Substring(0, 8) = "940SWI02" Then
                                                    sNewString = sNewString & sTmp1
                                                    sTmp1 = sSwift02Rest.Substring(0, 82)
                                                    sSwift02Rest = sSwift02Rest.Substring(82)
                                                    ' In the record after the SWI02 header, columns 23
                                                    ' to 37 (15 characters) are replaced by the invoice
                                                    ' amount, zero-padded on the left. For example, an
                                                    ' amount of 1500 is written as "000000000001500".
                                                    sTmp1 = sTmp1.Substring(0, 23) & vb_Utils.PadLeft(LTrim(Str(oInvoice.MON_InvoiceAmount)), 15, "0") & sTmp1.Substring(38, 44)
                                                    sNewString = sNewString & sTmp1
                                                    sTmp1 = sSwift02Rest.Substring(0, 82)
                                                    sSwift02Rest = sSwift02Rest.Substring(82)
                                                    ' In the third record, columns 8 to 14 are blanked
                                                    ' with seven spaces.
                                                    sTmp1 = sTmp1.Substring(0, 8) & Space(7) & sTmp1.Substring(15, 67)
                                                    sNewString = sNewString & sTmp1
                                                ElseIf sTmp1.Substring(0, 8) = "940SWI03" Then
                                                    sNewString = sNewString & sTmp1
                                                    sTmp1 = sSwift02Rest.Substring(0, 82)
                                                    sSwift02Rest = sSwift02Rest.Substring(82)
                                                    ' When column 10 of the record after an SWI03 header
                                                    ' is "1", columns 11 to 41 get the shortened
                                                    ' reference padded to 31 characters, and columns 43
                                                    ' to 72 are overwritten with 30 "X" characters.
                                                    If sTmp1.Substring(10, 1) = "1" AndAlso sSwi02RemAdrNO <> "" Then
                                                        sTmp1 = sTmp1.Substring(0, 11) & vb_Utils.PadRight(sSwi02RemAdrNO, 31, " ") & sTmp1.Substring(42, 40)
                                                        sTmp1 = sTmp1.Substring(0, 43) & StrDup(30, "X") & sTmp1.Substring(73, 9)
                                                    End If
                                                    sNewString = sNewString & sTmp1
                                                ElseIf sTmp1.Substring(0, 8) = "940SWI07" Then
                                                    sNewString = sNewString & sTmp1
                                                    sTmp1 = sSwift02Rest.Substring(0, 82)
                                                    sSwift02Rest = sSwift02Rest.Substring(82)
                                                    If sSwi02RemAdrNO <> "" Then
                                                        ' The record after an SWI07 header keeps its first
                                                        ' 10 columns, followed by "M/" and the reference
                                                        ' padded to 70 characters. Clearing the reference
                                                        ' means that only the first SWI07 in this walk
                                                        ' carries it, and later ones get 70 spaces.
                                                        sTmp1 = sTmp1.Substring(0, 10) & vb_Utils.PadRight("M/" & sSwi02RemAdrNO, 70, " ") & vbCrLf
                                                        sSwi02RemAdrNO = ""
                                                    Else
                                                        sTmp1 = sTmp1.Substring(0, 10) & Space(70) & vbCrLf
                                                    End If
                                                    sNewString = sNewString & sTmp1
                                                Else
                                                    sNewString = sNewString & sTmp1
                                                End If
                                            Loop Until Len(sSwift02Rest) < 82
                                        Next
                                        ' Only the first payment whose value matches is used; the
                                        ' flag then breaks out of the batch and file loops too.
                                        Exit For
                                    End If
                                Next
                                ' The search stops at the first matching payment.
                                If bFoundMatch Then Exit For
                            Next
                            If bFoundMatch Then Exit For
                        Next

                        If Not bFoundMatch Then
                            ' No valid payment, add the 02-record
                            sNewString = sNewString & sSwift02Block
                        End If

                        ' The block's length without the added CRLF is used here, so sDummy stays
                        ' aligned with the next SWI02 record or the end of the file.
                        sDummy = sDummy.Substring(sSwift02Block.Length)
                    Else
                        sNewString = sNewString & sTmp1
                        ' Mid is 1-based, so it keeps the text from character 83 on and drops one
                        ' full 82-character record. For an empty string it returns an empty
                        ' string.
                        sDummy = Mid(sDummy, 83)
                    End If

                Loop

                If Not oFsT Is Nothing Then
                    oFsT.Close()
                    oFsT = Nothing
                End If

                ' The output name keeps the path and the file name up to and including its first
                ' dot, then adds "Anonym". For example, "C:\in\file.a.txt" becomes
                ' "C:\in\file.Anonym".
                sTmp = Left(sTmp, InStr(InStrRev(sTmp, "\") + 1, sTmp, ".")) & "Anonym"

                ' An earlier copy is deleted first, so each run writes a fresh file.
                If oFs.FileExists(sTmp) Then
                    oFs.DeleteFile(sTmp, False)
                End If
                oFsT = oFs.OpenTextFile(sTmp, Scripting.IOMode.ForWriting, True)
                oFsT.Write(sNewString)
                oFsT.Close()
                oFsT = Nothing

            Next sTmp

        Catch ex As System.Exception

            ' The exception is wrapped with the payment and input file name when a file loop had
            ' started, so the message can point to the failing item.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally

            ' On the normal path the stream is already closed and set to Nothing. This branch only
            ' matters when a failure leaves a file open.
            If Not oFsT Is Nothing Then
                oFsT.Close()
                oFsT = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' The function only reaches this line when no exception occurred, because the catch always
        ' rethrows.
        Return True

    End Function
    ''' <summary>
    ''' Returns the text from the start of sFilestring up to just before the next "940SWI02" found
    ''' from character 10 on. Searching from 10 skips the header at the front. When no further
    ''' header is found, the whole string is returned.
    ''' </summary>
    Private Function ExtractSWI02Block(ByVal sFilestring As String) As String

        ' takes one swi02-block in, and returns as a string
        ' sFilestring may be a single record, or many

        If InStr(10, sFilestring, "940SWI02") > 0 Then
            ' old: minus 83; has to b - 1
            ExtractSWI02Block = Left(sFilestring, InStr(10, sFilestring, "940SWI02") - 1)
        Else
            ExtractSWI02Block = sFilestring
        End If

    End Function
    Public Function TreatSOLLATRA_LonnSAP(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean

        Dim bDoSendReport As Boolean 'XNET - 30.06.2011
        Dim oReport As valdeNia.Report
        Dim oBabelReport As valdeNia.BabelReport
        Dim i As Integer

        Try

            bDoSendReport = False
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Each receiver account that fails the modulus-11 check marks both its
                        ' payment and the payment's first invoice (collection index 1) for the
                        ' special report.
                        If vb_Utils.IsModulus11(oPayment.E_Account) Then
                            ' Ok
                        Else
                            ' Not ok, send to report
                            bDoSendReport = True
                            oPayment.ToSpecialReport = True
                            oPayment.Invoices(1).ToSpecialReport = True
                        End If
                    Next
                Next
            Next

            ' The setup is looked up by the given ID, and only its first report with ReportNo 3 is
            ' run, with ReportOnSelectedItems set so that the flags set above can select what is
            ' printed.
            If bDoSendReport Then
                oFilesetup = oBabelFiles.VB_Profile.FileSetups(CInt(iFileSetup_ID))
                ' Spesial report
                ' Must find the correct report-object;
                ' ---------------------------------------
                For i = 1 To oFilesetup.Reports.Count
                    If oFilesetup.Reports.Item(i).ReportNo = 3 Then
                        'Maybe add a test on the format, if we get more than one...
                        ' Print

                        oBabelReport = New valdeNia.BabelReport
                        oBabelReport.Special = oBabelFiles.Item(1).Special
                        oBabelReport.BabelFiles = oBabelFiles
                        oBabelReport.ReportOnSelectedItems = True
                        oBabelReport.VB_ReportTime = 1100

                        If oBabelReport.RunReports(oFilesetup.FileSetup_ID) = False Then
                            i = 0
                        End If
                        Cursor.Current = Cursors.WaitCursor
                        Exit For

                    End If
                Next
            End If

        Catch ex As Exception
            ' Any failure makes the function return False without rethrowing, so the caller only
            ' sees the result value.
            TreatSOLLATRA_LonnSAP = False
            Exit Function
        Finally

        End Try

        TreatSOLLATRA_LonnSAP = True

    End Function

    Public Function TreatSolvinoLonn(ByRef oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim KontoNr() As String
        Dim sName As String
        Dim sAccount As String
        Dim oXLApplication As Microsoft.Office.Interop.Excel.Application
        Dim oXLWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim oXLSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim iRow As Integer
        Dim iEmptyRows As Integer
        Dim i As Integer
        Dim bNameExists As Boolean
        Dim bDoSendReport As Boolean
        Dim oReport As valdeNia.Report
        Dim oBabelReport As valdeNia.BabelReport
        Dim x As Integer
        Dim oObject As Object
        Dim bArrayIsEmpty As Boolean
        Dim iReportCounter As Integer

        Try

            '-----------------------START------------
            bDoSendReport = False

            ' Bruker matrise som henter opplysninger fra et Excel-ark.
            'Name;Account/bankid - utforming: <navn>;<konto>
            ' --------------------------------------

            ' Name in column 1, account in column 4
            ' read until more than 20 empty rows; then exit loop

            'Find the AccountNo
            If Dir(oBabelFiles.VB_Profile.Custom1Value) <> "" Then

                ' The workbook is opened read-only with alerts turned off, and only its first
                ' worksheet is read.
                oXLApplication = CreateObject("Excel.Application")
                oXLApplication.DisplayAlerts = False
                oXLWorkBook = oXLApplication.Workbooks.Open(oBabelFiles.VB_Profile.Custom1Value, ReadOnly:=True)
                oXLSheet = oXLWorkBook.Worksheets(1)

                iRow = 1
                iEmptyRows = 0
                Do
                    ' Row 1 is never read, because the counter is raised before the first read, so
                    ' data starts in row 2.
                    iRow = iRow + 1
                    sName = Trim(oXLSheet.Cells(iRow, 1).Value)
                    ' Spaces, dots and dashes are removed from the account. For example, "1234.56
                    ' 789-01" becomes "12345678901".
                    sAccount = Trim(Replace(oXLSheet.Cells(iRow, 4).Value, " ", ""))
                    ' Try to handle "special local spellings
                    sAccount = Replace(Replace(sAccount, ".", ""), "-", "")
                    ' Each non-empty name adds one "name;account" entry to KontoNr. The emptiness
                    ' check decides between creating the array with one slot and growing it by
                    ' one.
                    If Len(sName) > 0 Then    'Expand array by one, preserving current values.
                        oObject = KontoNr
                        bArrayIsEmpty = vb_Utils.Array_IsEmpty(oObject)
                        KontoNr = oObject
                        If bArrayIsEmpty Then
                            ReDim KontoNr(0)
                        Else
                            ReDim Preserve KontoNr(UBound(KontoNr) + 1)
                        End If

                        KontoNr(UBound(KontoNr)) = sName & ";" & sAccount
                    Else
                        If oXLSheet.Cells(iRow, 1).Value = "" Then
                            ' The empty-row counter is never reset, so reading stops at the 21st
                            ' empty row in total, not the 21st in a row. A cell holding only
                            ' spaces gives an empty name but is not counted as empty.
                            iEmptyRows = iEmptyRows + 1
                        End If
                    End If

                    If iEmptyRows > 20 Then
                        Exit Do
                    End If
                Loop

                ' The workbook and the spreadsheet application are closed here on the normal path.
                ' The Finally block then finds them set to Nothing.
                oXLWorkBook.Close()
                oXLWorkBook = Nothing
                oXLApplication.Quit()
                oXLApplication = Nothing

            End If

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        bNameExists = False
                        For x = 0 To UBound(KontoNr)
                            ' A payment's REF_Own must equal a name exactly, and the first
                            ' matching entry sets E_Account. Names must not contain ";" because
                            ' the entry is split on that character.
                            If oPayment.REF_Own = KontoNr(x).Split(";"c)(0) Then
                                oPayment.E_Account = KontoNr(x).Split(";"c)(1)

                                bNameExists = True
                                Exit For
                            End If
                        Next
                        If Not bNameExists Then
                            ' No account, send to report
                            oPayment.Invoices.Item(1).Unique_Id = "Konto ikke funnet"
                            oPayment.ToSpecialReport = True
                            bDoSendReport = True
                        End If
                    Next
                Next
            Next

            If bDoSendReport Then
                oFilesetup = oBabelFiles.VB_Profile.FileSetups(CInt(iFileSetup_ID))
                ' Spesial report
                ' Must find the correct report-object;
                ' ---------------------------------------
                For iReportCounter = 1 To oFilesetup.Reports.Count
                    If oFilesetup.Reports.Item(iReportCounter).ReportNo = 3 Then
                        'Maybe add a test on the format, if we get more than one...
                        ' Print

                        oBabelReport = New valdeNia.BabelReport
                        oBabelReport.Special = oBabelFiles.Item(1).Special
                        oBabelReport.BabelFiles = oBabelFiles
                        oBabelReport.ReportOnSelectedItems = True
                        oBabelReport.VB_ReportTime = 1100

                        If oBabelReport.RunReports(oFilesetup.FileSetup_ID) = False Then
                            iReportCounter = 0
                        End If
                        Cursor.Current = Cursors.WaitCursor
                        Exit For

                    End If
                Next
                oReport = Nothing
                oBabelReport = Nothing
                ' After the report, a critical message is shown and End stops the whole
                ' application at once, so no payment file is produced and the caller gets no
                ' return value.
                MsgBox("Det finnes mottakere som mangler konto. Se rapport for disse." & vbCrLf & "PelnoVik avbrytes", MsgBoxStyle.Critical)
                End
            End If

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally
            ' These cleanups only have work to do if a failure happens while the sheet is open.
            If Not oXLWorkBook Is Nothing Then
                oXLWorkBook.Close()
                oXLWorkBook = Nothing
            End If
            If Not oXLApplication Is Nothing Then
                oXLApplication.Quit()
                oXLApplication = Nothing
            End If

        End Try

        Return True

    End Function
    Public Function TreatFentedex_Return(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFsT As Scripting.TextStream
        Dim sFilename As String

        On Error GoTo TreatFentedex_Return_Err

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' A receiver account that is exactly 8 characters after trimming is padded
                    ' with three spaces to 11 characters and treated as a foreign payment with
                    ' PayType "I". For example, "12345678" becomes "12345678   ".
                    If Len(Trim(oPayment.I_Account)) = 8 Then
                        oPayment.I_Account = Trim(oPayment.I_Account) & "   "
                        oPayment.BANK_I_Domestic = False
                        oPayment.PayType = "I"
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatFentedex_Return = True


        Exit Function

' On any error, control jumps here without setting the return value, so the function returns
' False.
TreatFentedex_Return_Err:

    End Function

    Public Function TreatEvronor_OCR(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim KontoNr(,) As String
        Dim sSaksNr As String
        Dim sKontonummer As String
        Dim dal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bExists As Boolean = False
        Dim z As Long

        Try

            ' 1. Henter ut kontoer fra KontoNr-høyre virkeliga sjøl!
            ' 2. Oppdater egen database med alle kontoer som ble utlest i forrige pkt.
            ' 3. Bruk egen database, dersom konto mangler.

            KontoNr = bb_utils.RestoreOmitAccounts("1", True)

            ' Connect to my own database
            dal = New valdeNia.DAL()
            ' Failing to connect raises an exception, which the catch wraps into a
            ' PaymentException.
            dal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not dal.ConnectToDB() Then
                Throw New System.Exception(dal.ErrorMessage)
            End If
            TreatEvronor_OCR = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Just see if you can find the account on the payment in the existing database-list:
                        bExists = True
                        If Not KontoNr Is Nothing Then
                            For z = 0 To UBound(KontoNr, 2)
                                If KontoNr(2, z) = "True" Then
                                    ' consider only "active" accounts, i.e. latest date
                                    If KontoNr(0, z) = oPayment.E_Account Then
                                        bExists = False  ' Found it;
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                        ' Empty accounts, all-zero accounts and accounts whose fifth character is
                        ' "9" are never stored. OrElse makes sure the Substring only runs when the
                        ' account is not empty.
                        If vb_Utils.EmptyString(oPayment.E_Account) OrElse oPayment.E_Account = "00000000000" OrElse oPayment.E_Account.Substring(4, 1) = "9" Then
                            ' Dont send BG even if BG not found
                            bExists = False
                        End If
                        If bExists Then
                            ' 09.03.2021
                            For Each oInvoice In oPayment.Invoices
                                ' Only invoices whose Unique_Id is longer than 13 characters are
                                ' used, which guarantees that the 7-character slice from index 7
                                ' fits. For example, "ABCDEFGHIJKLMNO" gives the case number
                                ' "HIJKLMN".
                                If Len(oInvoice.Unique_Id) > 13 Then
                                    sSaksNr = oInvoice.Unique_Id.Substring(7, 7) ' changes due to "Long numbers in OCR
                                    sKontonummer = oPayment.E_Account
                                    ' check if exists
                                    sMySQL = "SELECT * FROM ExternalBankAccounts WHERE Saksnummer = '" & Replace(sSaksNr, "'", "''") & "'"
                                    dal.SQL = sMySQL
                                    ' bExists is reused here as "case number already in the
                                    ' table". Any returned row sets it, and the result picks
                                    ' UPDATE or INSERT, so each case number keeps one latest
                                    ' account.
                                    bExists = False
                                    If dal.Reader_Execute(-1) Then
                                        Do While dal.Reader_ReadRecord
                                            bExists = True
                                        Loop
                                        If bExists Then
                                            ' Existing
                                            sMySQL = "UPDATE ExternalBankAccounts SET Kontonummer = '" & Replace(sKontonummer, "'", "''") & "' WHERE Saksnummer = '" & Replace(sSaksNr, "'", "''") & "'"
                                        Else
                                            ' new
                                            sMySQL = "INSERT INTO ExternalBankAccounts(Saksnummer, Kontonummer) VALUES ('" & Replace(sSaksNr, "'", "''") & "', '" & Replace(sKontonummer, "'", "''") & "')"
                                        End If
                                        dal.SQL = sMySQL
                                        dal.ExecuteNonQuery()
                                    Else
                                        ' If the lookup query cannot run, the whole treatment
                                        ' stops with an exception, which the catch wraps into a
                                        ' PaymentException.
                                        TreatEvronor_OCR = False
                                        Throw New System.Exception("Function: TreatEvronor_OCR" & vbCrLf & "Problemer med oppdatering av kontonummer.")
                                    End If
                                End If
                            Next
                        End If
                    Next
                Next
            Next

        Catch ex As System.Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally
            ' The database connection is closed on every path. On success the function returns the
            ' True set after connecting.
            If Not dal Is Nothing Then
                dal.Close()
                dal = Nothing
            End If

        End Try

    End Function

End Module
