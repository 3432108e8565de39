' Reads several import formats, from text files, a worksheet or XML, into this BabelFile's Batches
' collection. Each reader first sets file-level state (account, production date, status code, bank
' flag, record counts) and then keeps adding a Batch. It gives that Batch the current record or
' XML node and lets the Batch consume records. For line-based formats, Batch.Import returns the
' first record it did not use, and that record drives the reader's loop. The readers share
' sImportLineBuffer, oFile or oXLWSheet, oCargo, sStatusCode and iImportFormat, and most finish by
' summing amounts onto the file. Option Compare Text makes every string "=" and Select Case test
' here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Office.Interop
Imports System.Xml
Imports System.Runtime.InteropServices

Partial Public Class BabelFile

#Region "Private and Public variables"
    '

#End Region

    ' NEW 23.01.2007
    Private Function ReadRalvadorWages() As String

        ' Special due to reports that can be edited from versions of Excel with more rows than Excel II and so on
        ' Reads one line at a time.
        Dim oBatch As Batch
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim bFreeXLSheet As Boolean

        ' Finds the setup matching iFileSetup_ID. It must have exactly one client with exactly one
        ' account, and otherwise error 11011 is raised with a localized reason; the trimmed
        ' account number becomes the importing account on oCargo.
        For Each oFilesetup In oProfile.FileSetups
            If oFilesetup.FileSetup_ID = iFileSetup_ID Then
                ' only one Client pr FilesetupIn
                If oFilesetup.Clients.Count = 0 Then
                    Err.Raise(11011, "ReadRalvadorWages", LRS(11011, Nothing, Nothing, Nothing) & LRS(11012, Nothing, Nothing, Nothing))
                ElseIf oFilesetup.Clients.Count > 1 Then
                    Err.Raise(11011, "ReadRalvadorWages", LRS(11011, Nothing, Nothing, Nothing) & LRS(11013, Nothing, Nothing, Nothing))
                Else
                    For Each oClient In oFilesetup.Clients
                        If oClient.Accounts.Count = 0 Then
                            Err.Raise(11011, "ReadRalvadorWages", LRS(11011, Nothing, Nothing, Nothing) & LRS(11014, Nothing, Nothing, Nothing))
                        ElseIf oClient.Accounts.Count > 1 Then
                            Err.Raise(11011, "ReadRalvadorWages", LRS(11011, Nothing, Nothing, Nothing) & LRS(11015, Nothing, Nothing, Nothing))
                        Else
                            For Each oAccount In oClient.Accounts
                                ' With exactly one account this loop runs once, so the value set
                                ' here is that account's number.
                                oCargo.I_Account = Trim(oAccount.Account)
                            Next oAccount
                        End If
                    Next oClient
                End If

            End If
        Next oFilesetup

        'Actually do not need to open the file as a Textfile, because it is read through Excel

        Dim bNewBatch As Boolean

        ' Read the file header
        sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 7, 99999999)
        ' Starting with bNewBatch True makes the first pass read a second row, so the row just
        ' read is replaced before any Batch sees it.
        bNewBatch = True

        ' If the first row read is empty the loop never runs and no batch is created.
        Do While sImportLineBuffer <> ""
            ' Read the rest of the file
            If bNewBatch Then
                sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 7, 99999999)
            End If

            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00" ' all done!

            oBatch = oBatches.Add("")
            oBatch.objXLSheet = oXLWSheet
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            ' Batch.Import reads further rows itself and returns the first row it did not use; an
            ' empty return means the worksheet has no more rows.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = False

            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        bFreeXLSheet = AddInvoiceAmountOnBabelFile()
        ' The loop only ends once the buffer is empty, so the value returned here is empty after a
        ' normal run.
        ReadRalvadorWages = sImportLineBuffer

    End Function

    Private Function ReadValrobexUtbytte() As String

        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bFreeXLSheet As Boolean

        ' Reads one line at a time.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' End of stream is the only exit. Each time Batch.Import returns before the end, another
        ' batch is started with the line it handed back.
        Do While True
            bNewBatch = False
            bFileFromBank = False
            sStatusCode = "00" ' all done!
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            ' The returned line becomes the first record of the next batch.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = False

            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        bFreeXLSheet = AddInvoiceAmountOnBabelFile()

        ReadValrobexUtbytte = sImportLineBuffer


    End Function

    Private Function ReadABNAmroBTL91() As Boolean
        ' Reads one record at a time. So we do not need to know the recordlength
        'Reading has been done, temporary, before files in order test different multi
        '   or other options, but now only one line is read into the internal variables
        '   before each new call. Motivation is that a file can be bigger that internal
        '   buffer.
        sImportLineBuffer = ReadRecords.ReadABNAmroBTL91Record(oFile)

        Dim oBatch As Batch
        Dim bNewBatch As Boolean
        Dim bAddBatchObject As Boolean
        Dim sRecordtype As String

        ' 15.10.2009 - Reset bNewBatch first, before Do While-loop
        bNewBatch = False

        ' A file that is already at end of stream after the first read creates no batches and goes
        ' straight to the totals.
        Do While Not oFile.AtEndOfStream

            ' The format is set again on each pass, so the batches and error reports below always
            ' carry this format whatever the caller set.
            iImportFormat = BabelFiles.FileType.ABNAmro_BTL91
            bAddBatchObject = False

            ' The record type is the first two characters. Only type 11 and type 21 lead to a
            ' batch, type 41 ends reading, and anything else is reported as an import error.
            Select Case Mid(sImportLineBuffer, 1, 2)

                Case "11"  ' heading
                    bFileFromBank = False
                    sStatusCode = "00" ' all done!

                    ' Positions 10 to 17 hold the production date as yyyymmdd; Val turns
                    ' non-numeric parts into 0 instead of raising.
                    sRecordtype = Mid$(sImportLineBuffer, 10, 8)
                    dDATE_Production = DateSerial(Val(Mid$(sRecordtype, 1, 4)), Val(Mid$(sRecordtype, 5, 2)), Val(Right$(sRecordtype, 2)))
                    oCargo.I_Name = Mid(sImportLineBuffer, 21, 140)

                    ' The header itself is not passed on: the next record is read below and that
                    ' record starts the batch.
                    bAddBatchObject = True
                    bNewBatch = True

                ' A type 21 record is handed unchanged to the new batch as its first record.
                Case "21"  ' additional name information

                    bAddBatchObject = False
                    bNewBatch = True

                Case "41"  ' endrecord
                    ' The transaction count sits in positions 9 to 12 and the record count in
                    ' positions 3 to 8.
                    nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 9, 4))
                    nNo_Of_Records = Val(Mid$(sImportLineBuffer, 3, 6))
                    Exit Do

                Case Else
                    Call BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-005", "", "", "", 0)
            End Select

            If bAddBatchObject Then
                sImportLineBuffer = ReadRecords.ReadABNAmroBTL91Record(oFile)
            End If

            ' bNewBatch is reset only before the loop, so once a header or type 21 record has been
            ' seen it stays True on later passes.
            If bNewBatch Then

                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            End If

        Loop

        ' Also reached when the stream ends without a type 41 record, in which case the counts
        ' above stay unset.
        AddInvoiceAmountOnBabelFile()

    End Function

    ' XNET 06.02.2013
    Private Function ReadValvoro_Bankavstemming() As Boolean
        ' Reads one record at a time. So we do not need to know the recordlength
        'Reading has been done, temporary, before files in order test different multi
        '   or other options, but now only one line is read into the internal variables
        '   before each new call. Motivation is that a file can be bigger that internal buffer.

        sImportLineBuffer = ReadRecords.ReadValvoro_BankavstemmingRecord(oFile)

        Dim oBatch As Batch
        Dim bNewBatch As Boolean = True
        Dim sRecordtype As String
        Dim bAddBatchObject As Boolean

        Do While True

            ' Every batch from this format is marked as coming from the bank with status 02.
            bFileFromBank = True
            sStatusCode = "02" ' Only transactions

            sRecordtype = Left$(sImportLineBuffer, 2)

            ' Because of Option Compare Text, lower-case record types such as "hh" also match
            ' these cases.
            Select Case sRecordtype

                Case "HH"
                    ' Positions 3 to 10 hold yyyymmdd. CInt raises on non-numeric parts, and the
                    ' same date is also stored on oCargo as the payment date.
                    sRecordtype = Mid$(sImportLineBuffer, 3, 8)
                    dDATE_Production = DateSerial(CInt(Left$(sRecordtype, 4)), CInt(Mid$(sRecordtype, 5, 2)), CInt(Mid$(sRecordtype, 7, 2)))
                    oCargo.DATE_Payment = DateToString(dDATE_Production)

                    ' Setting bNewBatch here makes the reader fetch the next record itself, since
                    ' no batch consumed the header.
                    bNewBatch = True

                ' Both record types start a new batch, and Batch.Import returns the next unused
                ' record. bNewBatch is then set False so that record is not skipped by an extra
                ' read.
                Case "S-", "VS"

                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.ImportFormat = iImportFormat
                    oBatch.StatusCode = sStatusCode

                    sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                    bAddBatchObject = True
                    bNewBatch = False

                Case Else
                    Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)
            End Select

            If bNewBatch = True Then
                sImportLineBuffer = ReadRecords.ReadValvoro_BankavstemmingRecord(oFile)
            End If

            ' 22.02.2017 - put in a test for ERROR
            If oFile.AtEndOfStream = True Or sImportLineBuffer = "ERROR" Then
                ' Ends on end of stream or on the literal buffer "ERROR", which the loop treats as
                ' a stop signal.
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBabelFile()
        ' The function returns True whenever the loop exits normally.
        ReadValvoro_Bankavstemming = True

    End Function


    Private Function ReadLanvitix_Salary_FI() As String
        ' New 07.10.2016
        ' This eat function is very similar to the ReadOCR_Bankgirot_Leverantorsbetalningar, only the 10 digit organisation number
        ' (11 digits for persons) in record type 6
        Dim sTmpOrgNo As String = ""
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bNewBatch As Boolean
        Dim bFreeXLSheet As Boolean
        Dim nTotalNoOfTransactions As Double
        Dim nTotalImportedAmount As Double
        Dim nTotalAmountStated As Double
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account

        ' The account is only taken when the matching setup has exactly one client with exactly
        ' one account; in every other case sTmpOrgNo stays empty and the user is prompted.
        For Each oFilesetup In oProfile.FileSetups
            If oFilesetup.FileSetup_ID = iFileSetup_ID Then
                If oFilesetup.Clients.Count = 1 Then
                    For Each oClient In oFilesetup.Clients
                        If oClient.Accounts.Count = 1 Then
                            For Each oaccount In oClient.Accounts
                                sTmpOrgNo = Trim(oaccount.Account)
                            Next oaccount
                        End If
                    Next oClient
                End If
            End If
        Next

        If EmptyString(sTmpOrgNo) Then

            ' Input of five or more characters is accepted and shorter input asks again. For
            ' example, "1234" prompts again and "12345" is used, while empty input or Cancel
            ' leaves the function with no import done.
            Do
                sTmpOrgNo = Trim$(InputBox("Please input fromaccount", "DebitAccount"))
                If Len(sTmpOrgNo) > 4 Then
                    Exit Do
                Else
                    If Len(sTmpOrgNo) = 0 Then
                        Exit Function
                    End If
                End If
            Loop


        End If
        ' The account goes on oCargo so the batches created below can read it.
        oCargo.I_Account = sTmpOrgNo

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        Do While True
            bFileFromBank = False
            sStatusCode = "00" ' all done!

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            ' Batch.Import returns the first record it did not consume, and its first character
            ' decides below whether reading continues.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bNewBatch = False

            ' Check if record 4 ready for import - check if totalamounts are stated
            If Left$(sImportLineBuffer, 1) = "4" Then
                ' 09.04.2019 added extra loops to test for records 6
                ' Test if amount of transactions in imported filene are the same as
                ' what is stated in the sum-record at the end of the Batch
                nTotalNoOfTransactions = 0 ' 09.04.2019 Changed from nTotalNoOfPayments
                nTotalImportedAmount = 0
                ' The totals are taken over every batch and payment imported into this file so
                ' far, not just the last batch. The count adds up invoices, so one payment with
                ' three invoices counts as three.
                For Each oBatch In Me.Batches
                    For Each oPayment In oBatch.Payments
                        ' 09.04.2019 - added directly below
                        nTotalNoOfTransactions = nTotalNoOfTransactions + oPayment.Invoices.Count
                        nTotalImportedAmount = nTotalImportedAmount + oPayment.MON_InvoiceAmount
                    Next
                Next
                ' Positions 34 to 45 of the type 4 record hold the stated total, and IsEqualAmount
                ' decides whether it matches the imported sum.
                nTotalAmountStated = Val(Mid$(sImportLineBuffer, 34, 12))
                If Not IsEqualAmount(nTotalAmountStated, nTotalImportedAmount) Then
                    Err.Raise(10999, "ReadOCR_Bankgirot", "The total amount of payments stated on the batch differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(nTotalAmountStated, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nTotalImportedAmount, ".", ",") & vbCrLf & "Filename:   " & sFilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                End If
                ' Positions 65 to 70 hold the stated transaction count, compared the same way, and
                ' a mismatch aborts the import with error 10999.
                nNo_Of_Transactions = Val(Mid$(sImportLineBuffer, 65, 6))
                If Not IsEqualAmount(nTotalNoOfTransactions, nNo_Of_Transactions) Then
                    Err.Raise(10999, "ReadOCR_Bankgirot", "The total number of payments stated on the batch differs from the number of payments imported." & vbCrLf & "The number of payments stated:     " & Str(nNo_Of_Transactions) & vbCrLf & "The number of payments imported: " & Str(nTotalNoOfTransactions) & vbCrLf & "Filename:   " & sFilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                End If
                Exit Do
            ElseIf Left$(sImportLineBuffer, 1) = "1" Then
                ' Sum-record for batch

            ElseIf oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Or sImportLineBuffer = "EOF" Then
                ' Any other record type that is not at the end starts another batch on the next
                ' pass.
                Exit Do
            End If

        Loop

        bFreeXLSheet = AddInvoiceAmountOnBabelFile()
        ReadLanvitix_Salary_FI = sImportLineBuffer

    End Function

    Private Function ReadINS2000() As Object
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim xmlAccount As System.Xml.XmlNode
        Dim xmlBatch As System.Xml.XmlNode
        Dim xmlNodes As System.Xml.XmlNodeList
        Dim i As Integer
        Dim bFreeXLSheet As Boolean
        Dim bContinue As Boolean

        ' With no resolver, the XML is loaded without fetching external documents or DTDs.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(sFilenameIn)

        xmlAccount = xmlDoc.DocumentElement

        ' Two root element names are accepted, and the second is only tried when the first yields
        ' no ACCOUNT nodes.
        xmlNodes = xmlAccount.SelectNodes("//INS2000EXPORT/ACCOUNT")
        If xmlNodes.Count = 0 Then
            xmlNodes = xmlAccount.SelectNodes("//INSEXPORT/ACCOUNT")
        End If

        If xmlNodes.Count > 0 Then
            ' Only the first ACCOUNT decides the status for the whole file: FILETYPE E gives 00,
            ' and any other value gives 02.
            If Trim(xmlNodes.Item(0).SelectSingleNode("FILETYPE").InnerText) = "E" Then
                ' Incoming. Only transactions
                sStatusCode = "00"
            Else
                ' Outgoing. Posts back payment confirmation, canceleltion and failures
                sStatusCode = "02"
            End If

            xmlNodes = xmlDoc.SelectNodes("//INS2000EXPORT")
            If xmlNodes.Count = 0 Then
                xmlNodes = xmlAccount.SelectNodes("//INSEXPORT")
            End If

            If xmlNodes.Count > 0 Then
                ' Each matching export element becomes one batch, and the shared oCargo is passed
                ' so the batch can fill in file-level data.
                For i = 0 To xmlNodes.Count - 1
                    xmlBatch = xmlNodes.Item(i)


                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.Cargo = oCargo
                    oBatch.StatusCode = sStatusCode
                    oBatch.ImportFormat = iImportFormat

                    ' We have to loop here!
                    bContinue = oBatch.ImportINS2000(xmlBatch)
                    ' ImportINS2000 returning False stops the loop, so later export elements are
                    ' not imported.
                    If Not bContinue Then
                        Exit For
                    End If

                Next

            End If
        End If

        ' Transferred amounts are summed onto the file only for status 02 files.
        If sStatusCode = "02" Then
            ' Posts back payment confirmation, canceleltion and failures
            ' Add sum amount that is imported
            bFreeXLSheet = AddTransferredAmountOnBabelFile()
        End If

        bContinue = TransformCountryCodes(Me.Batches, True, True, 1)

        ' 19.04.2018 - Set Paytype for CountryCodes = NO to D
        For Each oBatch In Me.Batches
            For Each oPayment In oBatch.Payments
                ' 150 is the default pay code. A payment whose first invoice (index 1) carries a
                ' non-empty Unique_Id gets code 301 and loses priority instead.
                oPayment.PayCode = "150"
                If oPayment.Invoices.Count > 0 Then
                    If Not EmptyString(oPayment.Invoices(1).Unique_Id) Then
                        oPayment.PayCode = "301"
                        oPayment.Priority = False
                    End If
                End If
                ' 19.04.2018 Check for domestic, and set to D
                If Not IsPaymentDomestic(oPayment, "", True, True, False, "") Then
                    ' 07.02.2019 changed code below to handle 3 lines in E_Adr
                    oPayment.PayType = "I"
                    Dim bAdr1 As Boolean = False
                    Dim bAdr2 As Boolean = False
                    If Not EmptyString(oPayment.E_Adr1) Then
                        bAdr1 = True
                    End If
                    If Not EmptyString(oPayment.E_Adr2) Then
                        If bAdr1 Then
                            bAdr2 = True
                        Else
                            oPayment.E_Adr1 = oPayment.E_Adr2
                            oPayment.E_Adr2 = vbNullString
                            bAdr1 = True
                        End If
                    End If
                    If Not EmptyString(oPayment.E_Adr3) Then
                        If bAdr1 Then
                            If bAdr2 Then
                            Else
                                oPayment.E_Adr2 = oPayment.E_Adr3
                                oPayment.E_Adr3 = vbNullString
                            End If
                        Else
                            oPayment.E_Adr1 = oPayment.E_Adr3
                            oPayment.E_Adr3 = vbNullString
                            bAdr1 = True
                        End If
                    End If
                Else
                    If oPayment.MON_InvoiceCurrency = "NOK" Then
                        oPayment.PayType = "D"
                        ' For an IBAN account, ExtractInfoFromIBAN is given the whole payment to
                        ' fill in further account details.
                        If IsIBANNumber(oPayment.E_Account, False, True, "") Then
                            bContinue = ExtractInfoFromIBAN(oPayment, True, "")
                        End If
                        ' Extract ZIP and CITY from E_Adr3
                        If Not EmptyString(oPayment.E_Adr3) Then
                            Dim sAdr3 As String = oPayment.E_Adr3
                            ' format expected: 12345-ZIPpppp-cccc
                            '                  ZIPpppp-cccc
                            '                  Postbox, 12345 ZIPpppp, cccc
                            Dim inPos As Integer = InStr(1, Left(sAdr3, 9), "-")
                            ' When a dash appears in the first nine characters, the next five
                            ' characters, trimmed, become the zip if numeric. inPos then moves six
                            ' places to the character after those five, and that happens even when
                            ' the zip was not numeric.
                            If inPos > 0 Then
                                ' check
                                If IsNumeric(Trim(Mid(sAdr3, inPos + 1, 5))) Then
                                    oPayment.E_Zip = Trim(Mid(sAdr3, inPos + 1, 5))
                                End If
                                inPos = inPos + 6 ' ZIPppppp-
                            Else
                                ' Without a dash, a numeric first four characters is taken as the
                                ' zip, and the city starts at position 5. For example, "0150 Town"
                                ' gives zip 0150 and city "Town". If the first four are not
                                ' numeric, inPos stays 0 and nothing is extracted.
                                If IsNumeric(Left(sAdr3, 4)) Then
                                    oPayment.E_Zip = Left(sAdr3, 4)
                                    inPos = 5
                                End If
                            End If
                            If inPos > 0 Then
                                ' A " , " separator splits the text: the city comes before it, and
                                ' everything after it is kept in E_Adr3 as the remaining address.
                                Dim inPosEnd As Integer = InStr(inPos, sAdr3, " , ")
                                If inPosEnd > 0 Then
                                    oPayment.E_City = Mid(sAdr3, inPos, inPosEnd - inPos)
                                    oPayment.E_Adr3 = Mid(sAdr3, inPosEnd + 3)
                                Else
                                    oPayment.E_City = Trim(Mid(sAdr3, inPos))
                                End If
                            End If
                        Else
                            ' An empty third address line gives a domestic NOK payment the zip
                            ' 0000.
                            oPayment.E_Zip = "0000"
                        End If
                    Else
                        oPayment.PayType = "I"
                    End If
                End If
                ' Marks the pay type as already decided during import for the payment handling
                ' that follows.
                oPayment.PayTypeSetInImport = True
            Next
        Next

        On Error GoTo 0
    End Function

    Private Function ReadBambora_XML() As Object
        Dim xmlDOC As System.Xml.XmlDocument
        Dim xmlAccount As System.Xml.XmlNode
        Dim xmlBatch As System.Xml.XmlNode = Nothing
        Dim xmlBatches As System.Xml.XmlNodeList = Nothing
        Dim xmlNode As System.Xml.XmlNode
        Dim oBatch As Batch
        Dim x As Long
        Dim bFreeXLSheet As Boolean
        Dim bContinue As Boolean

        ' Any failure below jumps to the handler, which releases the XML objects and raises the
        ' error again.
        On Error GoTo errReadBambora

        ' --- NEW BAMBORA MASTERCARD XML REPORTS
        xmlDOC = New System.Xml.XmlDocument
        xmlDOC.XmlResolver = Nothing
        xmlDOC.Load(sFilenameIn)

        ' The settlement account is read from an attribute of the ProcessingReport element and
        ' stored on oCargo for the batches.
        oCargo.I_Account = GetInnerText(xmlDOC, "/EurolineReport/ProcessingReport/@settleAccount", Nothing)

        ' Each ReconciliationReport becomes one batch with status 02; a file with none still goes
        ' on to the totals.
        xmlBatches = xmlDOC.SelectNodes("/EurolineReport/ReconciliationReport")
        If xmlBatches.Count > 0 Then
            ' one batch for each ReconciliationReport
            sStatusCode = "02" ' all transactions
            For x = 0 To xmlBatches.Count - 1
                xmlBatch = xmlBatches.Item(x)
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                ' Unlike the previous reader, the returned flag does not stop the loop, so every
                ' report is imported.
                bContinue = oBatch.ImportBambora_XML(xmlBatch)

            Next
        End If

        ' The transferred amounts are summed first, because the invoice total is copied from them
        ' on the next step.
        bFreeXLSheet = AddTransferredAmountOnBabelFile()

        ' nMON_InvoiceAmount is not set when PaymentFromCards, but is needed to check totals at end
        nMON_InvoiceAmount = nMON_TransferredAmount

        ' Clears the local references before the normal exit; the handler below repeats this for
        ' the error path.
        If Not (xmlDOC Is Nothing) Then
            xmlDOC = Nothing
        End If
        If Not (xmlAccount Is Nothing) Then
            xmlAccount = Nothing
        End If
        If Not (xmlBatches Is Nothing) Then
            xmlBatches = Nothing
        End If
        If Not (xmlBatch Is Nothing) Then
            xmlBatch = Nothing
        End If
        If Not (xmlNode Is Nothing) Then
            xmlNode = Nothing
        End If

        On Error GoTo 0
        Exit Function

errReadBambora:

        If Not (xmlDOC Is Nothing) Then
            xmlDOC = Nothing
        End If
        If Not (xmlAccount Is Nothing) Then
            xmlAccount = Nothing
        End If
        If Not (xmlBatches Is Nothing) Then
            xmlBatches = Nothing
        End If
        If Not (xmlBatch Is Nothing) Then
            xmlBatch = Nothing
        End If
        ' The length check keeps Substring(0, 11) in range. A description starting with
        ' ReadBambora keeps its source, and any other error is raised again with this function's
        ' name as the source.
        If Err.Description.Length > 10 Then
            If Err.Description.Substring(0, 11) = "ReadBambora" Then
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadBambora_XML - BabelFile", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadBambora_XML - BabelFile", Err.Description)
        End If


    End Function

End Class
