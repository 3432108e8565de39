' Maps an incoming account code to booking values using a semicolon-delimited table loaded from an
' Excel workbook, and parses one fixed-width bank record into payment and invoice values.
' EvtetroFIKC5_Mapping fills oCargo.ImportedLines from the workbook only while that list is empty,
' so the first call loads the table and later calls search the cached lines. It returns values
' through its ByRef arguments and shared payment fields as well as its result.
' ReadValrobexJDE_EvtetroOCRBBS dispatches on the record type in sImportLineBuffer, fills the
' payment fields and one new Invoice, passes them to EvtetroOCRBBS_Mapping, and returns the buffer
' for the next reader.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Collections.Generic

Partial Public Class Payment

#Region "Mapping routines"

    ''' <summary>
    ''' Returns the mapped account, or sE_Account unchanged when neither search below matches; the
    ''' other ByRef arguments carry the prefix, extra dimensions and references back to the caller.
    ''' </summary>
    Public Function EvtetroFIKC5_Mapping(ByRef sCountry As String, ByRef sE_Account As String, ByRef sAccountPrefix As String, ByRef sExtraD1 As String, ByRef sExtraD2 As String, ByRef sREF_Bank1 As String, ByRef sRefEndToEnd As String, ByRef sInvoiceNo As String, ByRef sType As String) As String
        Dim sMappingFile As String = ""
        Dim sMappingInputLine As String = ""
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim oExcelWB As Microsoft.Office.Interop.Excel.Workbook
        Dim oExcelWS As Microsoft.Office.Interop.Excel.Worksheet
        Dim iSheet As Integer = 1
        Dim oLine As ImportedLine
        Dim sTmp As String = ""
        Dim sTmp2 As String = ""
        Dim lEmtpyCounter As Long = 0
        Dim bFound As Boolean = False
        Dim lCounter As Long

        ' Only DK is listed and it picks sheet 1, which is also the default, so every country
        ' reads the first sheet.
        Select Case sCountry
            Case "DK"
                iSheet = 1
        End Select

        ' Dir$ returns the first file matching the wildcard, or an empty string when none does,
        ' which leaves a path ending in a backslash.
        If Not RunTime() Then
            sMappingFile = "c:\Projects\PelnoVik\PelnoVikEXE\Mapping\" & Dir$("c:\Projects\PelnoVik\PelnoVikEXE\Mapping\" & "Evtetro FIK C5 mappingtabeller*.xlsx")
        Else
            sMappingFile = My.Application.Info.DirectoryPath & "\Mapping\" & Dir$(My.Application.Info.DirectoryPath & "\Mapping\" & "Evtetro FIK C5 mappingtabeller*.xlsx")
        End If

        ' The table is loaded only once per oCargo; later calls reuse the lines already imported.
        If oCargo.ImportedLines.Count = 0 Then
            ' With no workbook found nothing is loaded, so both searches below fail and the
            ' account is returned unmapped.
            If Not EmptyString(sMappingFile) AndAlso Not sMappingFile.EndsWith("\") Then

                oExcel = New Microsoft.Office.Interop.Excel.Application
                oExcelWB = oExcel.Workbooks.Open(FileName:=getlongpath(sMappingFile), ReadOnly:=True)
                oExcelWS = oExcelWB.Worksheets(iSheet)

                Call ReadRecords.ReadLineFromExcel(oExcelWS, 0, -1)

                ' Find first record with Account Instruktion type
                sMappingInputLine = ReadRecords.ReadLineFromExcel(oExcelWS, 1, 1)
                ' lEmtpyCounter is reset on each non-empty line, so reading stops at the tenth empty
                ' line in a row.
                Do While lEmtpyCounter < 10
                    sMappingInputLine = ReadRecords.ReadLineFromExcel(oExcelWS, 9, 9999)
                    If EmptyString(sMappingInputLine) Then
                        lEmtpyCounter = lEmtpyCounter + 1
                    Else
                        ' Import text into a list
                        oLine = oCargo.ImportedLines.Add("")
                        oLine.Text = sMappingInputLine
                        lEmtpyCounter = 0
                    End If
                Loop

                ' The workbook is closed and Excel quit so that no Excel process is left running
                ' after the table is read.
                oExcelWS = Nothing
                oExcelWB.Close()
                oExcelWB = Nothing
                oExcel.Quit()
                oExcel = Nothing

            End If

        End If

        ' run through the lines to find an account
        For lCounter = 0 To oCargo.ImportedLines.Count - 1
            'MappingTable;Index;Description;Account;Reskontro;Name;Text;;Support Info
            If xDelim(oCargo.ImportedLines(lCounter).Text, ";", 1, "", "", "") = sE_Account Then
                ' Option Compare Text makes this match case-insensitive; Exit For leaves lCounter
                ' on the matching line, which the Else branch below reads again.
                sE_Account = Trim$(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 3, "", "", ""))
                bFound = True
                Exit For
            End If
        Next

        ' Fallback: the line whose first field is "Reskontroer DK" supplies the account instead.
        If Not bFound Then
            ' 20.02.2020 - Not found. Try Mapping table
            'Description;COMP-ID;DEBIT ACCOUNT;CREDIT ACCOUNT;MAPPING TABLE;REFERANCE ;EXTRA D1; EXTRA D2;REF BANK1=INNTBETALING; ;;Text Info BB
            For lCounter = 0 To oCargo.ImportedLines.Count - 1
                If xDelim(oCargo.ImportedLines(lCounter).Text, ";", 1, "", "", "") = "Reskontroer DK" Then
                    ' The incoming account is kept in sE_AccountPrefix before field 3 overwrites
                    ' it.
                    sE_AccountPrefix = sE_Account
                    sE_Account = Trim$(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 3, "", "", ""))
                    bFound = True
                    Exit For
                End If
            Next
            If bFound Then
            ' Quotes are stripped from field 6, whose placeholder texts are then replaced by
            ' sAccountPrefix and the incoming sREF_Bank1, which sTmp2 holds because sREF_Bank1 is
            ' overwritten first.
            sTmp = Replace(Trim$(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 6, "", "", "")), """", "")
            sTmp2 = sREF_Bank1
            sREF_Bank1 = Replace(Replace(sTmp, "+ Input ID 4 pos 20-24 +", sAccountPrefix), "  ", " ")
            sREF_Bank1 = Replace(Replace(sREF_Bank1, "+ Input ID 5", sTmp2), "  ", " ")
            sExtraD1 = Trim$(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 5, "", "", ""))
            End If
            ' Set whether or not the fallback line was found.
            sExtraD2 = sAccountPrefix
        Else
            ' Direct hit: fields 4, 5 and 7 supply the prefix and the extra dimensions.
            sAccountPrefix = Trim$(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 4, "", "", ""))
            sExtraD1 = Trim$(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 5, "", "", ""))
            ' For a file-total record the split fields are blanked so that values left over from
            ' earlier transactions in the file are not reused.
            If sType <> "Sum of all records in file" Then
                sExtraD2 = Trim$(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 7, "", "", ""))
                sREF_EndToEnd = ""
            Else
                sExtraD2 = ""
                ' 01.12.2021 - blank these, if PelnoVik used it would have existing split information from other transactions in the file
                sREF_Bank1 = ""
                sREF_EndToEnd = ""
            End If
            sInvoiceNo = ""
            ' If field 6 reads "Text + Input ID 5" and sREF_Bank1 is "1234", the result is "Text
            ' 1234"; for a total record the placeholder becomes empty.
            sTmp = Replace(Trim$(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 6, "", "", "")), """", "")
            sREF_Bank1 = Replace(Replace(sTmp, "+ Input ID 5", sREF_Bank1), "  ", " ")
        End If

        EvtetroFIKC5_Mapping = sE_Account

    End Function


#End Region ' Mapping routines

    ''' <summary>
    ''' Makes one pass over the current buffer line and returns the line the next reader should
    ''' start from, or "" at the end of the file.
    ''' </summary>
    Private Function ReadValrobexJDE_EvtetroOCRBBS() As String
        Dim oInvoice As Invoice
        Dim bFromLevelUnder As Boolean = False
        Dim bReadLine As Boolean, bCreateObject As Boolean, bCheckAccount As Boolean

        Do While True
            bReadLine = False
            bCreateObject = False
            bCheckAccount = False

            ' The first eight characters give the record type.
            Select Case Left$(sImportLineBuffer, 8)
                Case "NY091330"
                    ' Amount record
                    If bFromLevelUnder Then
                        Exit Do
                    End If
                    sFormatType = "ValrobexJDE_EvtetroOCRBBS"
                    sI_Account = oCargo.I_Account
                    sPayType = "D"
                    ' Positions 16–21 hold the value date as day, month and two-digit year, and
                    ' "20" is prefixed to the year.
                    dDATE_Value = DateSerial(CInt("20" & Mid$(sImportLineBuffer, 20, 2)), CInt(Mid$(sImportLineBuffer, 18, 2)), CInt(Mid$(sImportLineBuffer, 16, 2)))
                    dDate_Payment = dDATE_Value
                    sPayCode = "510"
                    ' Five characters from position 60 serve as both the account code and the
                    ' purpose code.
                    sE_Account = Mid$(sImportLineBuffer, 60, 5)
                    sPurposeCode = sE_Account
                    ' The amount is negated, so a field reading 12500 is stored as -12500.
                    nMON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 33, 17)) * -1
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_AccountAmount = nMON_InvoiceAmount
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100
                    bAmountSetTransferred = True
                    bAmountSetInvoice = True

                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    ' Positions 65–72 with leading zeros removed, so "00012345" becomes "12345".
                    oInvoice.InvoiceNo = RemoveLeadingCharacters(Mid$(sImportLineBuffer, 65, 8), "0")
                    sREF_Bank1 = oInvoice.InvoiceNo
                    ' These 25 characters also cover the account code and invoice number fields.
                    sREF_EndToEnd = Mid$(sImportLineBuffer, 50, 25)
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.ImportFormat = iImportFormat

                    bReadLine = True
                    bCreateObject = False
                    bCheckAccount = True
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                ' The end record clears the buffer and stops parsing.
                Case "NY090088"
                    ' End record
                    sImportLineBuffer = ""
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)
            End Select

            sI_Client = "23980"
            ' The mapping runs after the Select, so its results override the account and
            ' references set above.
            sE_Account = EvtetroOCRBBS_Mapping("NO", sE_Account, sE_AccountPrefix, sExtraD1, sExtraD2, sREF_Bank1, sREF_EndToEnd, oInvoice.InvoiceNo, "")

            ' The account check runs only for an amount record and only when a profile is in use.
            If bCheckAccount Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' At end of stream the buffer is cleared, so callers see "" as the end-of-file signal.
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
                Exit Do
            End If

            If bReadLine Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            ' The loop always makes a single pass, and Exit Do is used as an early return.
            Exit Do
        Loop

        ReadValrobexJDE_EvtetroOCRBBS = sImportLineBuffer

    End Function

End Class
