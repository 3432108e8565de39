' Turns one fixed-width record from the import buffer into payment fields on the Payment class,
' filling in an entity number, a ledger prefix and a cost center from an Excel workbook whose name
' starts with "GL02b mapping table" in the Mapping folder. Each lookup opens the workbook
' read-only through Excel interop only when its cache in oCargo is empty, reads one sheet into
' delimited text, closes Excel, and then searches that text. AccountsLedger caches sheet 3 in
' oCargo.ImportedLines with its count in oCargo.StatusCode, while CostCenter (sheet 4) and
' EntityCode (sheet 1) both use oCargo.Temp. ReadValrobexJDE_Calnovel calls EntityCode and then
' AccountsLedger for each record and returns the next line read.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ' local variables to hold property value

    Private Function HB01_H1_AccountsLedger(sE_Account As String) As String
        'Function for finding FBS
        Dim sFilename As String = ""
        Dim sLine As String = ""
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xWrkB As Microsoft.Office.Interop.Excel.Workbook
        Dim xSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim i As Long
        Dim intCol As Integer
        Dim intRow As Integer
        Dim strC As String
        Dim strTemp As String
        Dim FBS As String = ""


        ' The sheet is loaded only on the first call; later calls search the lines already stored
        ' in oCargo.ImportedLines.
        If oCargo.ImportedLines.Count = 0 Then
            'First find the name of the Importlinetable.
            If Not RunTime() Then
                ' Dir returns only a file name, or an empty string when nothing matches, so a
                ' missing workbook leaves a path ending in "\" and the check below skips loading.
                sFilename = "c:\Projects\PelnoVik\PelnoVikEXE\" & "Mapping\" & Dir("c:\Projects\PelnoVik\PelnoVikEXE\" & "Mapping\" & "GL02b mapping table" & "*.xlsx", vbNormal)
            Else
                sFilename = My.Application.Info.DirectoryPath & "\Mapping\" & Dir(My.Application.Info.DirectoryPath & "\Mapping\" & "GL02b mapping table" & "*.xlsx", vbNormal)
            End If

            If Not EmptyString(sFilename) AndAlso Not sFilename.EndsWith("\") Then

                xlApp = New Microsoft.Office.Interop.Excel.Application()
                xWrkB = Nothing
                Try
                xWrkB = xlApp.Workbooks.Open(getlongpath(sFilename), , True) ' (FileName, ReadOnly)
                ' The third sheet holds account-to-ledger pairs.
                xSheet = xWrkB.Worksheets(3)

                'Check entity - i.e. account
                intCol = 0
                intRow = -1
                'Read to end of file
                ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                intCol = 1
                intRow = 1
                sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)


                ' 08.02.2019
                i = 0
                Do
                    i = i + 1
                    intCol = 7
                    intRow = 99999999
                    sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                    ' The line is stored before the empty check, so the final blank read also adds
                    ' an entry.
                    oCargo.ImportedLines.Add("").Text = xDelim(sLine, ";", 1, "", "", "") & ";" & xDelim(sLine, ";", 2, "", "", "")
                    If EmptyString(sLine) Then Exit Do

                Loop

                Finally
                xSheet = Nothing
                'Closes  the workbook
                If xWrkB IsNot Nothing Then xWrkB.Close() 'close the work book
                xWrkB = Nothing

                'Destroy Excel object
                xlApp.Quit()
                xlApp = Nothing
                End Try

                ' StatusCode records how many lines were cached; the search loop below takes its
                ' upper bound from this value.
                oCargo.StatusCode = oCargo.ImportedLines.Count.ToString

            End If
        End If

        'Find FBS -
        For i = 0 To Val(oCargo.StatusCode) - 1

            'Check entity - i.e. account
            strTemp = CType(oCargo.ImportedLines(i), ImportedLine).Text
            strC = xDelim(strTemp, ";", 1, "", "", "")
            CType(oCargo.ImportedLines(i), ImportedLine).Text = strTemp

            ' Under Option Compare Text this equality ignores case. The first matching row wins,
            ' and an unmatched account returns an empty string.
            If strC = sE_Account Then

                strTemp = CType(oCargo.ImportedLines(i), ImportedLine).Text
                FBS = xDelim(strTemp, ";", 2, "", "", "")
                CType(oCargo.ImportedLines(i), ImportedLine).Text = strTemp
                FBS = Trim(FBS)
                Exit For

            End If

        Next i
        Return FBS

    End Function

    Private Function HB01_H1_CostCenter(sE_Account As String) As String
        'Usually we will have several corresponding costcenter for each account, find the unique costcenter
        'for the company we are working with

        Dim sFilename As String = ""
        Dim sLine As String = ""
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xWrkB As Microsoft.Office.Interop.Excel.Workbook
        Dim xSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim intCol As Integer
        Dim intRow As Integer
        Dim strCostCenter As String = ""
        Dim lLocation As Integer = -1
        Dim lLastLocation As Long = -1
        Dim lCount As Long = 0

        ' This cache in oCargo.Temp is shared with HB01_H1_EntityCode, so if that function filled
        ' it first, this sheet is not loaded and the search runs on the entity text instead.
        If Len(oCargo.Temp) = 0 Then
            'First find the name of the costcentertable.
            If Not RunTime() Then
                sFilename = "c:\Projects\PelnoVik\PelnoVikEXE\" & "Mapping\" & Dir("c:\Projects\PelnoVik\PelnoVikEXE\" & "Mapping\" & "GL02b mapping table" & "*.xlsx", vbNormal)
            Else
                sFilename = My.Application.Info.DirectoryPath & "\Mapping\" & Dir(My.Application.Info.DirectoryPath & "\Mapping\" & "GL02b mapping table" & "*.xlsx", vbNormal)
            End If

            If Not EmptyString(sFilename) AndAlso Not sFilename.EndsWith("\") Then

                xlApp = New Microsoft.Office.Interop.Excel.Application()
                xWrkB = Nothing
                Try
                xWrkB = xlApp.Workbooks.Open(getlongpath(sFilename), , True) ' (FileName, ReadOnly)
                ' The fourth sheet holds account-to-cost-center pairs.
                xSheet = xWrkB.Worksheets(4)

                intCol = 0
                intRow = -1
                'Read to end of file
                ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                intCol = 1
                intRow = 1
                sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                Do
                    intCol = 2
                    intRow = 99999999
                    sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                    ' Blank rows are skipped by reading again up to about eleven more times; only
                    ' a longer run of blanks ends the load.
                    If EmptyString(sLine) Then
                        lCount = 0
                        Do Until Not EmptyOrNullString(sLine)
                            lCount = lCount + 1
                            intCol = 2
                            intRow = 99999999
                            sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                            If lCount > 10 Then Exit Do
                        Loop
                    End If
                    If EmptyString(sLine) Then Exit Do
                    ' Each entry is written as "|account;costcenter", so with the trailing bar
                    ' added below the cache looks like "|A;X|B;Y|".
                    oCargo.Temp = oCargo.Temp & "|" & xDelim(sLine, ";", 1, "", "", "") & ";" & xDelim(sLine, ";", 2, "", "", "")
                Loop
                oCargo.Temp = oCargo.Temp & "|"

                Finally
                xSheet = Nothing
                'Closes  the workbooks
                If xWrkB IsNot Nothing Then xWrkB.Close() 'close the work book
                xWrkB = Nothing

                'Destroy Excel object
                xlApp.Quit()
                xlApp = Nothing
                End Try

            End If 'If EmptyString(sFilename) Then

        End If

        'Find the costcenter for the account we are checking
        lLocation = oCargo.Temp.IndexOf("|" & sE_Account & ";")
        ' Index 0 is a valid hit for the first entry, which is why the test is against -1.
        If lLocation > -1 Then ' 25.09.2018 changed fra >0
            ' Worked example: with "|A;X|B;Y|" and account "A", the substring is "A;X|B;Y|", InStr
            ' gives the 1-based bar position 4, Left keeps "A;X", and field 2 yields "X". The
            ' trailing bar guarantees that InStr finds a bar even for the last entry.
            strCostCenter = oCargo.Temp.Substring(lLocation + 1)
            lLastLocation = InStr(strCostCenter, "|")
            strCostCenter = Left(strCostCenter, lLastLocation - 1)
            strCostCenter = xDelim(strCostCenter, ";", 2, "", "", "")
        Else
            lLocation = lLocation
        End If
        Return strCostCenter

    End Function

    Private Function HB01_H1_EntityCode(sClient As String) As String
        'Function for finding company-number from entity-code
        Dim sFilename As String = ""
        Dim sLine As String = ""
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xWrkB As Microsoft.Office.Interop.Excel.Workbook
        Dim xSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim i As Long
        Dim intCol As Integer
        Dim intRow As Integer
        Dim sClientNo As String = ""

        ' This shares the oCargo.Temp cache with HB01_H1_CostCenter, so whichever of the two runs
        ' first decides which sheet's text both of them search.
        If Len(oCargo.Temp) = 0 Then
            'First find the name of the mapping file.
            If Not RunTime() Then
                sFilename = "c:\Projects\PelnoVik\PelnoVikEXE\" & "Mapping\" & Dir("c:\Projects\PelnoVik\PelnoVikEXE\" & "Mapping\" & "GL02b mapping table" & "*.xlsx", vbNormal)
            Else
                sFilename = My.Application.Info.DirectoryPath & "\Mapping\" & Dir(My.Application.Info.DirectoryPath & "\Mapping\" & "GL02b mapping table" & "*.xlsx", vbNormal)
            End If

            If Not EmptyString(sFilename) AndAlso Not sFilename.EndsWith("\") Then

                xlApp = New Microsoft.Office.Interop.Excel.Application()
                xWrkB = xlApp.Workbooks.Open(getlongpath(sFilename), , True) ' (FileName, ReadOnly)
                ' The first sheet holds entity-code-to-company pairs.
                xSheet = xWrkB.Worksheets(1) 'worksheet 1 is Sheet1 of the workbook

                'Check entity - i.e. account
                intCol = 0
                intRow = -1
                'Read to end of file
                ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                intCol = 1
                intRow = 1
                sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                ' These extra reads run before the data loop, and their results are discarded.
                intCol = 1
                intRow = 99
                sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)
                intCol = 1
                intRow = 99
                sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)

                Do
                    intCol = 2
                    intRow = 9999
                    sLine = ReadRecords.ReadLineFromExcel(xSheet, intCol, intRow)

                    ' Entries are stored as "code;number|". The empty read that ends the loop is
                    ' appended too, leaving a final ";|".
                    oCargo.Temp = oCargo.Temp & xDelim(sLine, ";", 1, "", "", "") & ";" & xDelim(sLine, ";", 2, "", "", "") & "|"
                    If EmptyString(sLine) Then Exit Do
                Loop

                xSheet = Nothing
                'Closes  the workbook
                xWrkB.Close() 'close the work book
                xWrkB = Nothing

                'Destroy Excel object
                xlApp.Quit()
                xlApp = Nothing

            End If ' If Not EmptyString(sFilename) Then
        End If

        ' Only the first 99 bar-separated entries are searched. Under Option Compare Text the
        ' comparison below ignores case, and the first match wins.
        For i = 1 To 99

            sLine = xDelim(oCargo.Temp, "|", i, "", "", "")

            If xDelim(sLine, ";", 1, "", "", "") = Trim(sClient) Then
                sClientNo = Trim(xDelim(sLine, ";", 2, "", "", ""))
                Exit For
            End If

        Next
        Return sClientNo


    End Function

    Private Function ReadValrobexJDE_Calnovel() As String
        Dim oInvoice As Invoice
        Dim bReturnValue As Boolean
        Dim bFreeText As Boolean = False
        Dim bImportThis As Boolean
        Dim bTransferFromAbroadText As Boolean
        Dim bEI_AddedLast As Boolean
        Dim sTempDate As String


        bTransferFromAbroadText = True
        ' The loop body always ends at Exit Do, so each call handles exactly one record.
        Do While True
            bReturnValue = False
            bImportThis = False
            bEI_AddedLast = False

            ' LastPayment_ID acts as a running line counter, which is appended to the bank
            ' reference further down.
            oCargo.LastPayment_ID = oCargo.LastPayment_ID + 1

            oInvoice = oInvoices.Add("")

            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            ' Mid positions are 1-based, so each field is taken at a fixed column of the record.
            sVoucherNo = Trim(Mid(sImportLineBuffer, 11, 20))
            sUnique_ERPID = Trim(Mid(sImportLineBuffer, 60, 5))

            sStatusText = Mid(sImportLineBuffer, 3, 4)
            sI_Client = Mid(sImportLineBuffer, 29, 4).Trim
            sREF_Own = Mid(sImportLineBuffer, 49, 10).Trim
            sExtraD2 = Mid(sImportLineBuffer, 73, 2).Trim
            ' The date is a two-digit year at column 76 and a three-digit day number at column 78,
            ' counted from 1 January of 20YY. Day 001 adds 0 days and gives 1 January, and day 032
            ' adds 31 days and gives 1 February.
            dDate_Payment = DateAdd(DateInterval.Day, Val(CDbl(Mid(sImportLineBuffer, 78, 3)) - 1), StringToDate("20" & Mid(sImportLineBuffer, 76, 2) & "0101"))
            sE_Account = Trim(Mid(sImportLineBuffer, 88, 29))
            sTempDate = sE_Account
            nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 130, 15)))
            ' The amount has no sign of its own; a "-" in column 129 makes it negative.
            If Mid(sImportLineBuffer, 129, 1) = "-" Then
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

            nMON_TransferredAmount = nMON_InvoiceAmount
            sMON_InvoiceCurrency = Trim(Mid(sImportLineBuffer, 145, 3))

            sMON_TransferCurrency = sMON_InvoiceCurrency

            sREF_Bank1 = Trim(Mid(sImportLineBuffer, 197, 30))
            sREF_EndToEnd = Trim(Mid(sImportLineBuffer, 265, 8))

            ' Domestic means DKK when the ERP id is "52" and NOK otherwise. Any other currency
            ' makes the payment international ("I").
            If sUnique_ERPID = "52" Then
                sPayType = "D"
                If sMON_InvoiceCurrency <> "DKK" Then
                    sPayType = "I"
                End If
            Else
                sPayType = "D"
                If sMON_InvoiceCurrency <> "NOK" Then
                    sPayType = "I"
                End If
            End If

            'Set entity on payment-level!
            sI_Client = HB01_H1_EntityCode(sUnique_ERPID)


            ' The raw account becomes an 8-character key of 5 digits plus 3. For example,
            ' "AB+12345+678" gives "12345678", a 10-character "AB+1234567" gives "1234567", and
            ' "AB+12345" gives "12345000". Without a "+" at position 3, "ABCDEFGHI12345+678" gives
            ' "12345678".
            If Mid(sE_Account, 3, 1) = "+" Then

                If Mid(sE_Account, 9, 1) = "+" Then
                    sE_Account = Mid(sE_Account, 4, 5) & Mid(sE_Account, 10, 3)
                Else
                    If Len(sE_Account) = 10 Then
                        sE_Account = Mid(sE_Account, 4)
                    Else
                        sE_Account = Mid(sE_Account, 4, 5) & "000"
                    End If
                End If
            Else
                If Mid(sE_Account, 15, 1) = "+" Then
                    sE_Account = Mid(sE_Account, 10, 5) & Mid(sE_Account, 16, 3)
                Else
                    sE_Account = Mid(sE_Account, 10, 5) & "000"
                End If
            End If
            ' ----- Added 11.05.2018 -----------
            sE_AccountPrefix = HB01_H1_AccountsLedger(sE_Account)
            ' ----- End 11.05.2018 -----------
            sE_Account = HB01_H1_AccountsMapping(sE_Account)

            ' sTempDate still holds the raw account, so sExtraD1 gets its leading 2 characters in
            ' the "+" layout and 8 characters otherwise.
            If Mid(sTempDate, 3, 1) = "+" Then
                sExtraD1 = Left(sTempDate, 2)
            Else
                sExtraD1 = Left(sTempDate, 8)
            End If

            bReturnValue = True
            bImportThis = True
            bEI_AddedLast = True

            ' bEI_AddedLast has just been set to True, so this block runs for every record.
            If bEI_AddedLast Then
                'Set at Batch-level!
                sI_Account = "1"
                ' 22.09.2014 - Check with profile
                If bProfileInUse Then
                    ' When a profile is in use, the account check sets iFilenameOut_ID, which
                    ' selects the output file for this payment.
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

            End If


            sREF_Bank1 = sREF_EndToEnd & " " & sREF_Bank1 & " / Linje " & oCargo.LastPayment_ID

            If bReturnValue Then
                ' The next record is read here so that the caller receives it as the return value
                ' and can continue with it.
                sImportLineBuffer = ReadRecords.Read_ValrobexJDE_HB01_H1_Record(oFile)
            End If
            Exit Do
        Loop

        Return sImportLineBuffer

    End Function
End Class
