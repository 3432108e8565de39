Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class BabelExport

    Friend Function CountInvoices(ByRef iFormat_ID As Short) As Double

        Dim oBabelfile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim nCounter As Double

        nCounter = 0
        For Each oBabelfile In oBabelFiles
            If oBabelfile.Special = "EFAKTURASPLIT" Then
                ' Overwrites the running count with the EDI message number instead of adding to
                ' it, so invoices counted from earlier files are dropped.
                nCounter = oBabelfile.EDI_MessageNo
            End If

            For Each oBatch In oBabelfile.Batches
                ' Telepay batches with status "01" are never counted.
                If Left$(oBatch.FormatType, 7) = "TELEPAY" And oBatch.StatusCode = "01" Then
                    '
                Else
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                            For Each oInvoice In oPayment.Invoices
                                ' Only final-matched invoices on payments routed to iFormat_ID are
                                ' counted.
                                If oInvoice.MATCH_Final Then
                                    nCounter = nCounter + 1
                                End If
                            Next oInvoice
                        End If
                    Next oPayment
                End If
            Next oBatch
        Next oBabelfile

        CountInvoices = nCounter

    End Function
    Public Function FILE_Exists() As Boolean

        Dim fs As New Scripting.FileSystemObject
        Dim bReturnValue As Boolean
        ' Check if the file already exists:

        bReturnValue = False
        ' Returns True whenever the file exists, whatever the overwrite flag says. The flag only
        ' chooses which warning text is stored.
        If fs.FileExists(sFILE_Name) Then
            bReturnValue = True
            If bFILE_OverWrite Then
                If bFILE_WarningIfExists Then
                    ' "File %1 exists and will be overwritten!"
                    sFILE_MessageIfExists = LRS(60003, sFILE_Name)
                End If

            Else
                ' sFILE_MessageIfExists is left as it was when the file is absent or warnings are
                ' off.
                If bFILE_WarningIfExists Then
                    ' "File %1 exists and will not be overwritten!"
                    sFILE_MessageIfExists = LRS(60004, sFILE_Name)
                End If
            End If
        End If
        FILE_Exists = bReturnValue

        If Not fs Is Nothing Then
            fs = Nothing
        End If

    End Function
    Public Function FILE_Delete() As Boolean
            Dim fs As Scripting.FileSystemObject
            Dim retValue As Short
            Dim i As Integer = 0


            fs = New Scripting.FileSystemObject
            ' When the file is absent, nothing is deleted and the function returns its default,
            ' False.
            If fs.FileExists(sFILE_Name) Then
                retValue = vb_Utils.CheckFile(sFILE_Name, vb_Utils.ErrorMessageType.Dont_Show, "FILE_Delete")
                ' CheckFile codes above 50 are errors. Any of them ends with False and no delete,
                ' unless the read-only attribute was cleared.
                If retValue > 50 Then
                    If retValue = 52 Then
                        '52	File is Read-only
                        ' Remove the readonly attribute
                        System.IO.File.SetAttributes(sFILE_Name, IO.FileAttributes.Normal)
                        System.Windows.Forms.Application.DoEvents()

                        'Wait for 5 seconds, and check every half second to see if attrib get's resettet to readonly
                        For i = 1 To 10 Step 1
                            System.Threading.Thread.Sleep(500)
                            retValue = vb_Utils.CheckFile(sFILE_Name, vb_Utils.ErrorMessageType.Dont_Show, "FILE_Delete")
                            If retValue <> 52 Then
                                Exit For
                            End If
                        Next i
                        ' Still read-only after 5 seconds, so it raises 30026 rather than retrying
                        ' again.
                        If retValue = 52 Then
                            Err.Raise(30026, "FILE_Delete", "CreateBackup:" & vbCrLf & "30026 " & LRSCommon(30026, sFILE_Name))
                        End If
                    Else
                        '30023	Unable to access sourcefile %1
                        Err.Raise(30023, "FILE_Delete", "CreateBackup:" & vbCrLf & "30023 " & LRSCommon(30023, sFILE_Name))
                    End If

                    If retValue <= 50 Then
                        fs.DeleteFile(sFILE_Name, False)
                        FILE_Delete = True
                    Else
                        FILE_Delete = False
                    End If
                Else
                    fs.DeleteFile(sFILE_Name, False)
                    FILE_Delete = True
                End If

            End If

            If Not fs Is Nothing Then
                fs = Nothing
            End If
        End Function
    Private Function AppendToExistingFile(ByRef sFilenameOut As String, ByRef iFormat_ID As Short) As Boolean

        ' sFILE_Name We add to this file

        ' Have to
        ' 1. Open the file
        ' 2. Read the last x rows
        ' 3. Analyze the last x rows to see if it is an "END"/"SUM" record,
        '    If so save the position
        '    and update the count for the new file
        ' 4. Copy the file until the "END"/"SUM"-rec to a new file
        ' 5. Append the new exported file to the copy
        '    - write the "END"/"SUM" record with correct count
        ' 6. Repeat from step 3 until EOF

        Dim bAppendToExistingFile As Boolean = True

        Dim fsFileOut As Scripting.TextStream
        Dim fsTempFileOut As Scripting.TextStream

        Dim fs As New Scripting.FileSystemObject
        Dim sLine, sTempFilename As String
        Dim i, lngetLines, y As Integer

        Dim bTestLineExists As Boolean

        Dim fsTempFile As Scripting.TextStream

        'We always start with zero when dealing with append to existing.
        iNoOfRecords = 0
        iNoofLinesInEndRecord = 0
        nTotalAmount = 0

        ' Check if the exported file exist;
        If fs.FileExists(sFilenameOut) Then

            ' Only Telepay sets a layout. The other listed formats leave the test and position
            ' fields as an earlier call set them.
            Select Case iFormat_ID

                Case BabelFiles.FileType.TelepayTBIO

                Case BabelFiles.FileType.Telepay
                    ' NULL record:
                    ' -------------------
                    iStartposTest = 1
                    iLengthTest = 8
                    ' Testvalue, first 8 equals.
                    sTestValue = "NY000089"
                    ' This value is replaced by 0 three lines down, so the Telepay end record is
                    ' treated as a single line.
                    iNoofLinesInEndRecord = 1
                    iLineLength = 8
                    ' Noof recs;
                    iNoOfRecords = 0
                    iStartposNoofRecords = 9
                    iLengthNoofRecords = 8
                    ' Noof lines in recordtotal;
                    iNoofLinesInEndRecord = 0
                    iStartposNoofLinesInEndRecord = 17
                    iLengthNoofLinesInEndRecord = 8
                    ' Totalamount;
                    nTotalAmount = 0
                    iStartposTotalAmount = 25
                    iLengthTotalAmount = 17

                Case BabelFiles.FileType.BGMAX
                    ' WE EXPORT A CLEARFILE, NOT TOTALRECORDS
                Case BabelFiles.FileType.Autogiro_AvtaleGiro
                    ' WE EXPORT A CLEARFILE, NOT TOTALRECORDS
                Case BabelFiles.FileType.Bankgirot
                    ' WE EXPORT A CLEARFILE, NOT TOTALRECORDS
                Case BabelFiles.FileType.TBIO_AvtaleGiro
                Case BabelFiles.FileType.Miderel_LsMax
                Case BabelFiles.FileType.ISO20022

            End Select

            bTestLineExists = True
            Dim bGetLines As Boolean = False

            lngetLines = 0

            fsTempFile = fs.OpenTextFile(sFilenameOut, 1, False)

            ' The temp file sits in the same folder as the output file. sFilenameOut must contain
            ' a backslash; without one the length passed to Left is -1 and it raises.
            sTempFilename = Left$(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\BBFile.tmp"

            ' Count the lines in the file
            While Not fsTempFile.AtEndOfStream
                lngetLines = lngetLines + 1
                fsTempFile.SkipLine()
            End While
            fsTempFile.Close()
            fsTempFile = Nothing

            'check if we are passed the "delimiter"
            fsTempFile = fs.OpenTextFile(sFilenameOut, 1, False)

            Do While Not fsTempFile.Line = lngetLines - iNoofLinesInEndRecord
                fsTempFile.SkipLine()
            Loop
            For y = iNoofLinesInEndRecord To 0 Step -1
                sLine = fsTempFile.ReadLine
                ' Lines of iLineLength characters or fewer are never taken as the end record, even
                ' if they start with sTestValue.
                If Len(sLine) > iLineLength Then
                    If Mid$(sLine, iStartposTest, iLengthTest) = sTestValue Then
                        ' Moves lngetLines back to the first line of the end record. With the
                        ' one-line Telepay end record, y is 0 and the count is unchanged.
                        lngetLines = lngetLines - y
                        bGetLines = True
                        Exit For
                    End If
                End If
            Next
            fsTempFile.Close()
            fsTempFile = Nothing


            ' Any file whose last line does not match sTestValue is rejected here, and the file is
            ' left untouched.
            If Not bGetLines Then
                ' most be a mistake anyway...
                MsgBox("The existing file is not an " & GetEnumFileType(iFormat_ID) & "-file")
                Return False
            End If

            ' rename original file
            fs.CopyFile(sFilenameOut, sTempFilename, True)
            fs.DeleteFile(sFilenameOut, False)

            ' create a new outputfile ss sFilenameOut
            fsTempFile = fs.OpenTextFile(sTempFilename, 1, False)
            fsFileOut = fs.CreateTextFile(sFilenameOut, True, False)

            ' Copies the lines before line lngetLines - iNoofLinesInEndRecord of the old file.
            ' TextStream.Line is 1-based and counts the next line to be read.
            While fsTempFile.Line < lngetLines - iNoofLinesInEndRecord
                sLine = fsTempFile.ReadLine
                fsFileOut.WriteLine(sLine)
            End While
            sLine = ""
            ' Joins the end record's lines (iNoofLinesInEndRecord + 1 of them) into one string.
            ' This lets the fixed positions below span several physical lines.
            For i = 0 To iNoofLinesInEndRecord
                sLine = sLine & fsTempFile.ReadLine
            Next i
            ' We have now a combined line on the sLine-string;
            ' read the nTotalERecs, iNoOfReceivingBanks and nTotalAmount

            ' Have to count everytime to cope with several adjacent files
            '    which are merged as ONE file to be exported
            If iNoOfRecords = 0 Then
                ' Fixed-position parse. For Telepay, positions 9-16 hold the record count, 17-24
                ' the line count and 25-41 the total. For example, "00000042" in positions 9-16
                ' gives 42.
                iNoOfRecords = Val(Mid$(sLine, iStartposNoofRecords, iLengthNoofRecords))
            End If
            If iNoofLinesInEndRecord = 0 Then
                ' For Telepay iNoofLinesInEndRecord is always 0 here, so the subtraction has no
                ' effect. Val stops at the first non-numeric character and gives 0 for a blank
                ' field. The result is stored in a Short, so a value above 32767 raises an
                ' overflow.
                iNoofLinesInEndRecord = Val(Mid$(sLine, iStartposNoofLinesInEndRecord, iLengthNoofLinesInEndRecord)) - iNoofLinesInEndRecord
            End If
            If nTotalAmount = 0 Then
                nTotalAmount = Val(Mid$(sLine, iStartposTotalAmount, iLengthTotalAmount))
            End If

            fsTempFile.Close()
            fsTempFile = Nothing
            fsFileOut.Close()
            fsFileOut = Nothing
            fs.DeleteFile(sTempFilename, False)
            bAppendToExistingFile = True

        End If

        If Not fsFileOut Is Nothing Then
            fsFileOut.Close()
            fsFileOut = Nothing
        End If
        If Not fsTempFileOut Is Nothing Then
            fsTempFileOut.Close()
            fsTempFileOut = Nothing
        End If
        If Not fsTempFile Is Nothing Then
            fsTempFile.Close()
            fsTempFile = Nothing
        End If


        If Not fs Is Nothing Then
            fs = Nothing
        End If

        ' True also when sFilenameOut does not exist. Only a failed end-record test returns False.
        AppendToExistingFile = bAppendToExistingFile

    End Function

    Private Sub Class_Terminate_Renamed()
        If Not oBabelFiles Is Nothing Then
            oBabelFiles = Nothing
        End If
    End Sub

    Private Function PrepareZenmeTorSweden(ByVal oBabelFiles As BabelFiles) As Boolean
        'We must loop through all payments. If SWIFT-field equals "XXXXXXXXXXX":
        ' set to nothig and cancelvalue nothing;
        ' set exported to false;'
        ' Else: cancelvalue = true - the record will not be exported;
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only payments carrying this literal SWIFT value are exported. Their code is
                    ' blanked first. Every other payment is cancelled.
                    If oPayment.BANK_SWIFTCode = "XXXXXXXXXXX" Then
                        oPayment.BANK_SWIFTCode = ""
                        oPayment.Cancel = False
                        oPayment.Exported = False
                    Else
                        oPayment.Cancel = True
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        PrepareZenmeTorSweden = True


    End Function
    'oBabelfile, the object to be changed
    'eExportFormat - exputformat, let us call the correct function
    Private Function SOLVETRO_Lonn_PreProcessExport(ByVal oBabelFiles As BabelFiles, ByVal iExportFormat As BabelFiles.FileType) As Boolean

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        On Error GoTo errLonn_PrepareExport

        'Choose what to do;
        Select Case iExportFormat
            Case BabelFiles.FileType.Telepay2
                ' All payments that has VoucherType="TP" are set to
                '    Extraday1 = "TP+" and export = false.
                '    All other payments are set as exported
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Exported = False keeps a payment for this run. All other payments
                            ' are marked exported so they are skipped.
                            If oPayment.VoucherType = "TP" Then
                                oPayment.Exported = False
                                oPayment.ExtraD1 = "TP+"
                            Else
                                oPayment.Exported = True
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            Case BabelFiles.FileType.TBI_General, BabelFiles.FileType.TBI_Salary
                ' Payments that has VoucherType = "TBI" are set to
                '    Export = False and paytype SAL
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Non-TBI payments keep their Exported state here and only get a pay
                            ' type. TP payments get ExtraD1 but keep their current pay type.
                            If oPayment.VoucherType = "TBI" Then
                                oPayment.Exported = False
                                oPayment.DnBNORTBIPayType = "SAL"
                            Else
                                If oPayment.VoucherType = "TP+" Then
                                    oPayment.DnBNORTBIPayType = "ACH"
                                ElseIf oPayment.VoucherType = "Nacha" Then
                                    oPayment.DnBNORTBIPayType = "ACH"
                                ElseIf oPayment.VoucherType = "TP" Then
                                    oPayment.ExtraD1 = "TP+"
                                Else
                                    oPayment.DnBNORTBIPayType = "GEN"
                                End If
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            Case BabelFiles.FileType.Nacha
                ' We export only payments that has voucher Nacha. Others are batches. So:
                ' 1. All payments that has VoucherType Nacha
                '    Export = False
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Unlike Telepay2, payments other than Nacha are not marked exported.
                            If oPayment.VoucherType = "Nacha" Then
                                oPayment.Exported = False
                                oPayment.DnBNORTBIPayType = "ACH"
                            Else
                                If oPayment.VoucherType = "TP+" Then
                                    oPayment.DnBNORTBIPayType = "ACH"
                                ElseIf oPayment.VoucherType = "TP" Then
                                    oPayment.ExtraD1 = "TP+"
                                Else
                                End If
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            Case BabelFiles.FileType.TelepayPlus
                ' Payments that has VoucherType "TP+"
                '    Export = False
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VoucherType = "TP+" Then
                                oPayment.Exported = False
                                oPayment.ExtraD1 = "TP+"
                                oPayment.DnBNORTBIPayType = "SAL"
                            Else
                                If oPayment.VoucherType = "TP" Then
                                    oPayment.ExtraD1 = "TP+"
                                End If
                                oPayment.Exported = True
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

        End Select

        SOLVETRO_Lonn_PreProcessExport = True

        Exit Function

' Any runtime error in the loops returns False. Payments already changed stay changed.
errLonn_PrepareExport:

        '4020026  	End Function that returned False / SOLVETRO_Lonn_PreProcessExport

        '4020 - vb_babelexport
        '21:  Not Normal Return from %1-function returning value = False.

        SOLVETRO_Lonn_PreProcessExport = False

    End Function  'SOLVETRO_Lonn_PreProcessExport
    Private Function ZenneTraUS_PreProcessExport(ByVal oBabelFiles As BabelFiles, ByVal iExportFormat As BabelFiles.FileType) As Boolean

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        On Error GoTo errUSPrepare

        'Choose what to do;
        Select Case iExportFormat

            Case BabelFiles.FileType.TBI_General
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VoucherType = "TBI" Then
                                oPayment.Exported = False
                                oPayment.DnBNORTBIPayType = "GEN"

                            Else
                                ' These branches are empty, so TP+ and Nacha payments are treated
                                ' like any other payment other than TBI.
                                If oPayment.VoucherType = "TP+" Then
                                ElseIf oPayment.VoucherType = "Nacha" Then
                                End If
                                oPayment.Exported = True
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            Case BabelFiles.FileType.Nacha
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VoucherType = "Nacha" Then
                                oPayment.Exported = False
                                oPayment.DnBNORTBIPayType = "ACH"
                            Else
                                ' TP+ payments keep their current Exported state. All other
                                ' payments other than Nacha are marked exported.
                                If oPayment.VoucherType = "TP+" Then
                                Else
                                    oPayment.Exported = True
                                End If
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            Case BabelFiles.FileType.TelepayPlus
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VoucherType = "TP+" Then
                                oPayment.Exported = False
                                oPayment.ExtraD1 = "TP+"
                                oPayment.DnBNORTBIPayType = "GEN"
                            Else
                                oPayment.Exported = True
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
        End Select

        ZenneTraUS_PreProcessExport = True

        Exit Function

errUSPrepare:

        '4020021  	End Function that returned False / ZenneTraUs_PrepareExport

        '4020 - vb_babelexport
        '21:  Not Normal Return from %1-function returning value = False.


        ZenneTraUS_PreProcessExport = False

    End Function  'ZenneTraUs_PrepareExport()
    Private Function TreatEvsarelTerminkontrakt(ByVal oBabelfiles As BabelFiles)
        ' Forward contract payments: the invoices are recalculated to local currency,
        ' and the rounding difference is posted as a separate GL line
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oToFreeText As Freetext
        Dim nInvoiceTotal As Double
        Dim iClient_ID As String = ""
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim aAdjustmentsArray(,) As String

        nInvoiceTotal = 0

        For Each oBabelFile In oBabelfiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    ' Check if it is one of "our" payments
                    If oPayment.E_Name = "MIDEREL BANK NORGE ASA" Then

                        ' Handle only one Adjustment at a time
                        nInvoiceTotal = 0
                        'Need to extract client (from accountno);
                        'Find ALLE accounts with given accns, and
                        '   then client;

                        'Simple loop - if the account belongs to more
                        '   than one client, then we have a minor error
                        For Each oFilesetup In oPayment.VB_Profile.FileSetups
                            For Each oClient In oFilesetup.Clients
                                For Each oaccount In oClient.Accounts
                                    ' Exit For leaves only the account loop, so the client and
                                    ' file-setup loops keep going and the last matching client
                                    ' wins. When no account matches, iClient_ID keeps the value
                                    ' found for an earlier payment.
                                    If oaccount.Account = oPayment.I_Account Then
                                        iClient_ID = oClient.Client_ID
                                        Exit For
                                    End If
                                Next oaccount
                            Next oClient
                        Next oFilesetup

                        aAdjustmentsArray = GetAdjustments(1, iClient_ID)

                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                If oInvoice.MON_CurrencyAmount <> 0 Then
                                    ' Converts each final-matched invoice to local currency. For
                                    ' example, a currency amount of 1000 at rate 10.5 becomes
                                    ' 10500. Invoices with no currency amount keep their existing
                                    ' MON_InvoiceAmount.
                                    oInvoice.MON_InvoiceAmount = oInvoice.MON_CurrencyAmount * oPayment.MON_LocalExchRate
                                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                End If
                                nInvoiceTotal = nInvoiceTotal + oInvoice.MON_InvoiceAmount
                            End If
                        Next oInvoice
                        ' The Doubles are compared exactly, so a difference of any size adds the
                        ' adjustment invoice. For example, a payment of 10502 against invoice
                        ' totals of 10500 posts 2.
                        If oPayment.MON_InvoiceAmount <> nInvoiceTotal Then
                            ' Øredifferanse
                            ' add an "extra" postering
                            oInvoice = oPayment.Invoices.Add("")
                            oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount - nInvoiceTotal

                            oInvoice.MATCH_Final = True
                            oInvoice.MATCH_Matched = True
                            oInvoice.MATCH_Original = False

                            ' Set matchid from the array with the GL_account and VAT-codes
                            oInvoice.MATCH_ID = aAdjustmentsArray(3, 0)
                            oInvoice.StatusCode = "02"
                            oInvoice.VB_Profile = oPayment.VB_Profile
                            oToFreeText = oInvoice.Freetexts.Add("")
                            oToFreeText.Qualifier = 3
                            oToFreeText.Text = "Øredifferanse"
                            oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                        End If

                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile


    End Function

    ' --------------------------------------------------
    ' MERGING av NAVIGA-kreditnotaer
    ' --------------------------------------------------
    Private Sub SOLVETRO_MergeNavigaCreditNotes(ByRef oBabelfiles As BabelFiles)

        ' For NAVIGA we have to "merge" CreditNotes with
        ' the Invoices they credit.

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim sVB_FieldAmount As String
        Dim sVB_FieldInvNo As String
        Dim sInvoicefieldcontensNo As String

        sVB_FieldAmount = ""
        sVB_FieldInvNo = ""

        For Each oBabelFile In oBabelfiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    'First, check payments for creditnotes:

                    sVB_FieldAmount = ""
                    sVB_FieldInvNo = ""

                    For Each oInvoice In oPayment.Invoices

                        sInvoicefieldcontensNo = oInvoice.MyField.ToUpper
                        ' A credit note is an invoice whose first "|"-separated field of MyField
                        ' is NAVIGA (checked in upper case) and whose amount is negative. It is
                        ' marked exported so it is not written on its own.
                        If xDelim(sInvoicefieldcontensNo, "|", 1, "", "", "") = "NAVIGA" And (oInvoice.MON_InvoiceAmount < 0) Then
                            oInvoice.Exported = True
                            ' Amounts are held in hundredths, so -12500 becomes "-125". ToString
                            ' uses the current culture, so the decimal separator can be a comma.
                            sVB_FieldAmount = sVB_FieldAmount & (oInvoice.MON_InvoiceAmount / 100).ToString & ";"
                            sVB_FieldInvNo = sVB_FieldInvNo & oInvoice.InvoiceNo & ";"
                        End If

                    Next oInvoice

                    ' Next, check payments for invoices which credit notes will be added to
                    If sVB_FieldAmount <> "" Then
                        For Each oInvoice In oPayment.Invoices
                            ' Only the first positive, final-matched invoice gets the collected
                            ' credit notes. For example, notes 901 (-12500) and invoice 1001
                            ' (15000) give InvoiceNo "901;1001" and MyField3 "-125;150". If there
                            ' is no such invoice, the lists are discarded while the notes stay
                            ' marked exported.
                            If oInvoice.MON_InvoiceAmount > 0 And oInvoice.MATCH_Final Then
                                oInvoice.InvoiceNo = sVB_FieldInvNo & oInvoice.InvoiceNo
                                oInvoice.MyField3 = sVB_FieldAmount & (oInvoice.MON_InvoiceAmount / 100).ToString
                                ' Cleared so later invoices on the same payment are not prefixed
                                ' again.
                                sVB_FieldInvNo = ""
                                sVB_FieldAmount = ""
                            End If
                        Next oInvoice
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

    End Sub

    Private Sub SOLVETRO_Backup(ByVal sFilename As String, ByVal sBackupPath As String)
        Dim bx As Boolean = False
        Dim c As BabelFileHandling
        c = New BabelFileHandling


        c.BackupPath = sBackupPath
        c.SourceFile = sFilename
        ' The source file is kept, and the backup is registered as an outgoing file with no client
        ' or file counter.
        c.DeleteOriginalFile = False
        c.FilesetupID = 0
        c.InOut = "O"
        c.FilenameNo = 0

        c.Client = ""
        c.TheFilenameHasACounter = False

        c.BankAccounting = "P"

        bx = c.CreateBackup()
        c = Nothing

    End Sub


End Class
