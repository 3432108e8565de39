' Looks up per-country account mappings from an Excel workbook and reads single payment records
' from a fixed-position import file. EvtetroNets_Mapping loads the workbook rows into
' oCargo.ImportedLines as semicolon-delimited text. It then matches an account against field 1 and
' returns the replacement account, filling prefix, extra-dimension and bank-reference outputs
' through ByRef arguments. ReadValrobexJDE_EvtetroFIKC5 parses one buffered record into payment
' and invoice state, passes the account through a mapping call, and returns the next buffered line
' to the caller. With Option Compare Text, plain string equality and Select Case matching ignore
' case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Compatibility


Partial Public Class Payment

#Region "Various Mapping"
    ''' <summary>
    ''' Returns the mapped account from field 2 of the matching row, or the input sE_Account
    ''' unchanged when no row matches. With sType "Total" only the last four cached rows are
    ''' searched and sExtraD2 comes back empty.
    ''' </summary>
    Public Function EvtetroNets_Mapping(ByRef sCountry As String, ByRef sE_Account As String, ByRef sAccountPrefix As String, ByRef sExtraD1 As String, ByRef sExtraD2 As String, ByRef sREF_Bank1 As String, ByRef sRefEndToEnd As String, ByRef sType As String) As String
        Dim sMappingFilename As String = ""
        Dim sExcelLine As String = ""
        Dim xlApp As Excel.Application
        Dim xlBook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet
        ' The worksheet is chosen by index: DK is sheet 1, NO sheet 2 and SE sheet 3, and any
        ' other country falls back to sheet 1.
        Dim iCountryCol As Integer = 1 'DK by default
        Dim oImportedLine As ImportedLine
        Dim sSQL As String = ""
        Dim nMissingRows As Long = 0
        Dim lCounter As Long

        Select Case sCountry
            Case "DK"
                iCountryCol = 1
            Case "NO"
                iCountryCol = 2
            Case "SE"
                iCountryCol = 3
        End Select

        If Not RunTime() Then
            ' Dir returns the first file matching the wildcard, or an empty string when none
            ' exists. In that case the path ends in a backslash and the check below skips loading.
            sMappingFilename = "c:\Projects\PelnoVik\PelnoVikEXE\Mapping\" & Dir("c:\Projects\PelnoVik\PelnoVikEXE\Mapping\Evtetro Nets mapping*.xlsx")
        Else
            sMappingFilename = My.Application.Info.DirectoryPath & "\Mapping\" & Dir(My.Application.Info.DirectoryPath & "\Mapping\Evtetro Nets mapping*.xlsx")
        End If
        ' If already xferred to Cargo, the lines are already there
        If oCargo.ImportedLines.Count = 0 Then
            If Not EmptyString(sMappingFilename) AndAlso Not sMappingFilename.EndsWith("\") Then
                xlApp = New Excel.Application
                xlBook = xlApp.Workbooks.Open(getlongpath(sMappingFilename), ReadOnly:=True)
                xlSheet = xlBook.Worksheets(iCountryCol)

                ReadLineFromExcel(xlSheet, 0, -1) 'Reading headerline

                sExcelLine = ReadLineFromExcel(xlSheet, 1, 1)

                'Read until too many lines have been empty
                Do While nMissingRows < 10
                    sExcelLine = ReadLineFromExcel(xlSheet, 9, 9999)
                    ' Ten consecutive empty rows end the read, and any non-empty row resets the
                    ' counter, so gaps of up to nine blank rows inside the sheet do not stop it.
                    If EmptyString(sExcelLine) Then
                        nMissingRows = nMissingRows + 1
                    Else
                        oImportedLine = oCargo.ImportedLines.Add()
                        oImportedLine.Text = sExcelLine
                        nMissingRows = 0
                    End If
                Loop

                ' Releasing the sheet, closing the workbook and quitting the application keeps the
                ' Excel instance started above from staying open after the rows are cached.
                xlSheet = Nothing
                xlBook.Close()
                xlBook = Nothing
                xlApp.Quit()
                xlApp = Nothing
            End If
        End If

        ' lCounter is read after the loops. A For loop that finishes without Exit For leaves it
        ' one past its last value, equal to Count, so the later test is true only after a match.
        lCounter = 0
        If sType <> "Total" Then
            ' For transactions
            For lCounter = 0 To oCargo.ImportedLines.Count - 1
                ' Field 1 is compared to the account, and Option Compare Text makes this ignore
                ' case. On a match, sE_Account is overwritten with field 2 and the loop exits with
                ' lCounter on the matching row.
                If xDelim(oCargo.ImportedLines(lCounter).Text, ";", 1) = sE_Account Then
                    sE_Account = Trim(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 2))
                    Exit For
                End If
            Next lCounter
        Else
            ' Get the values for the totals from the last lines
            For lCounter = oCargo.ImportedLines.Count - 4 To oCargo.ImportedLines.Count - 1
                ' With 10 cached rows, for example, the totals search covers indices 6 to 9.
                If xDelim(oCargo.ImportedLines(lCounter).Text, ";", 1).ToUpper = sE_Account.ToUpper Then
                    sE_Account = Trim(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 2))
                    Exit For
                End If
            Next lCounter
        End If

        ' A matching line was found
        If lCounter < oCargo.ImportedLines.Count Then
            sAccountPrefix = Trim(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 3))
            sExtraD1 = Trim(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 4))
            If sType <> "Total" Then
                sExtraD2 = Trim(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 6))
            Else
                sExtraD2 = ""
            End If

            ' Field 5 holds a template. Its quotes are stripped, the literal "+ Input ID 9" is
            ' replaced with the caller's incoming sREF_Bank1, and double spaces are collapsed
            ' once, so sREF_Bank1 returns as the filled-in template.
            sSQL = Replace(Trim(xDelim(oCargo.ImportedLines(lCounter).Text, ";", 5)), """", "")
            sREF_Bank1 = Replace(Replace(sSQL, "+ Input ID 9", sREF_Bank1), "  ", " ")
        End If

        Return sE_Account

    End Function



    ''' <summary>
    ''' Handles one record per call, because the loop body reaches Exit Do on its first pass.
    ''' Returns the next line read from oFile after a 030 record, or an empty string after an 080
    ''' record or at end of stream.
    ''' </summary>
    Private Function ReadValrobexJDE_EvtetroFIKC5() As String
        Dim bContinue As Boolean
        Dim bAccountOK, bAccountNotExists As Boolean
        Dim bIsLast As Boolean
        Dim sBBStatus As String = Nothing
        Dim oInvoice As Invoice

        bContinue = False
        Do While True
            bAccountOK = False
            bIsLast = False
            bAccountNotExists = False
            ' The record type sits at positions 3-5: 030 carries a payment, and 080 clears the
            ' buffer and stops.
            Select Case Mid$(sImportLineBuffer, 3, 3)
                Case "030"
                    If bContinue Then Exit Do
                    sFormatType = "ValrobexJDE_EvtetroFIKC5"
                    sI_Account = oCargo.I_Account
                    sPayType = "D"
                    ' The value date takes its year from positions 6-9, month from 10-11 and day
                    ' from 12-13, and it also becomes the payment date.
                    dDATE_Value = DateSerial(CInt(Mid$(sImportLineBuffer, 6, 4)), CInt(Mid$(sImportLineBuffer, 10, 2)), CInt(Mid$(sImportLineBuffer, 12, 2)))
                    dDate_Payment = dDATE_Value

                    sPayCode = "510"
                    sE_Account = Mid$(sImportLineBuffer, 20, 5)

                    ' The 11-character amount at positions 69-79 is negated, so a field reading
                    ' 00000012500 becomes -12500.
                    nMON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 69, 11)) * -1 'Invert amount
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_AccountAmount = nMON_InvoiceAmount

                    sMON_TransferCurrency = "DKK"
                    sMON_InvoiceCurrency = "DKK"
                    sMON_AccountCurrency = "DKK"
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100

                    bAmountSetTransferred = True
                    bAmountSetInvoice = True
                    oInvoice = oInvoices.Add()
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    ' Positions 25-32 give the invoice number with leading "0" characters removed,
                    ' so 00045678 gives 45678. The same value feeds sREF_Bank1 and sREF_EndToEnd.
                    oInvoice.InvoiceNo = RemoveLeadingCharacters(Mid$(sImportLineBuffer, 25, 8), "0")
                    sREF_Bank1 = RemoveLeadingCharacters(Mid$(sImportLineBuffer, 25, 8), "0")
                    ' Use Invoice no also as REF_EndToEnd
                    sREF_EndToEnd = sREF_Bank1
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.ImportFormat = iImportFormat

                    bAccountOK = True
                    bIsLast = False
                    bAccountNotExists = True

                Case "080"
                    sImportLineBuffer = ""
                    Exit Do
                Case Else
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011")
            End Select

            sI_Client = "24721"
            ' Passes country DK with the account, references and invoice number, and the returned
            ' value replaces sE_Account.
            sE_Account = EvtetroFIKC5_Mapping("DK", sE_Account, sE_AccountPrefix, sExtraD1, sExtraD2, sREF_Bank1, sREF_EndToEnd, oInvoice.InvoiceNo, "")

            ' Only a 030 record sets bAccountNotExists, so the output file ID is looked up from
            ' sI_Account only for payment records and only when a profile is in use.
            If bAccountNotExists Then
                If bProfileInUse = True Then
                    ' Use sI_Account to get the import account
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
                Exit Do
            End If

            If bAccountOK Then
                ' Only a parsed 030 record advances the input; otherwise the buffer is returned
                ' unchanged.
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If
            Exit Do
        Loop
        ReadValrobexJDE_EvtetroFIKC5 = sImportLineBuffer

    End Function
#End Region

End Class
