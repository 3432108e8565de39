' Maps an incoming account and voucher type to a target account and reference fields, and turns
' one semicolon-separated import record into a payment with one Invoice. EvtetroFaktura_Mapping
' loads its rules once from an Excel workbook into oCargo.ImportedLines, scans those cached rows,
' and falls back to a final default row when nothing matches. ReadValrobexJDE_EvtetroNets parses
' the record held in sImportLineBuffer, sets client, currency and merge key by iImportFormat, and
' hands the account to EvtetroNets_Mapping. It then reads the next record and returns it. Under
' Option Compare Text, every string comparison here, rule matching included, ignores case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports valdeNia.BabelFiles

Partial Public Class Payment

#Region "Mapping EvtetroFaktura"
    ''' <summary>
    ''' Returns the mapped account. sE_Account and sVoucherType are passed by value, so the caller's
    ''' account variable is untouched and only the ByRef arguments carry the other results back.
    ''' </summary>
    Public Function EvtetroFaktura_Mapping(ByRef sCountry As String, sVoucherType As String, sE_Account As String, ByRef sAccountPrefix As String, ByRef sSupplierNo As String, ByRef sExtraD1 As String, ByRef sExtraD2 As String, ByRef sInvoiceNo As String, ByRef sREF_Bank1 As String, ByRef sRefEndToEnd As String) As String

        ' New 03.09.2021
        ' Mapping last for Evtetro Faktura til Jde
        ' Det finnes en Mapping Evtetro Faktura.xlsx
        ' I stedet for XMLFile koder hentes fra denne filen.
        Dim sPath As String = ""
        Dim sSeachFile As String = ""
        Dim xlsMapApp As Microsoft.Office.Interop.Excel.Application
        Dim xlsMapBook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlsMapSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim y As Integer = 1
        Dim sLine As String = ""
        Dim xlsLine As ImportedLine
        Dim bSpecial As Boolean = False
        Dim sAcc As String
        Dim sSplitChar As String
        Dim sFieldSplitString As String
        Dim bAccountMatch As Boolean

        ' The incoming account is kept here because sE_Account is overwritten with the mapped
        ' value below. The original is still needed for the prefix, supplier and ExtraD2 outputs.
        sAcc = sE_Account

        ' Picks the worksheet by country. Any other code leaves y at 1, the same sheet as DK.
        Select Case sCountry
            Case "DK"
                y = 1
            Case "NO"
                y = 2
            Case "NO_A"
                y = 3
            Case "SE"
                y = 4
            Case "SE_A"
                y = 5
            Case "FI"
                y = 6
            Case "NL"
                y = 7
        End Select

        Dim xcc As Long = 0

        ' Rules are read only while the cache is empty. The sheet chosen by sCountry on that first
        ' call therefore serves every later call that finds the cache filled, whatever country it
        ' passes.
        If oCargo.ImportedLines.Count = 0 Then
            If vb_Utils.RunTime() Then
                sPath = My.Application.Info.DirectoryPath & "\Mapping\"
            Else
                sPath = "c:\Projects\PelnoVik\PelnoVikEXE\Mapping\"
            End If

            ' Dir returns an empty string when no workbook matches the pattern. sSeachFile then
            ' equals sPath, the load is skipped and the cache stays empty.
            sSeachFile = sPath & Dir(sPath & "Evtetro Faktura mapping*.xlsx")
            If sSeachFile <> sPath Then
                xlsMapApp = New Microsoft.Office.Interop.Excel.Application
                Try
                ' The workbook is opened read-only. The Finally block closes it and quits Excel
                ' even if reading throws.
                xlsMapBook = xlsMapApp.Workbooks.Open(CStr(vb_Utils.getlongpath(sSeachFile)), , True) ' filename, updatelinks, readonly
                xlsMapSheet = xlsMapBook.Worksheets(y)

                ReadRecords.ReadLineFromExcel(xlsMapSheet, 0, -1)

                ' read first sheet line
                sLine = ReadRecords.ReadLineFromExcel(xlsMapSheet, 1, 1)

                ' y is reused here as a count of empty lines in a row, so reading stops after the
                ' fifth empty line in a row.
                y = 0
                Do
                    sLine = ReadRecords.ReadLineFromExcel(xlsMapSheet, 9, 9999)
                    If vb_Utils.EmptyString(sLine) Then
                        ' Newline in DATA
                        y = y + 1
                        If y > 4 Then Exit Do
                    Else
                        y = 0
                    End If
                    sSplitChar = ";"
                    sFieldSplitString = vb_Utils.xDelim(sLine, sSplitChar, 2, "", "", "")
                    ' Rows whose second field is empty, blank rows included, are not cached, so
                    ' every cached row has an account value to match against.
                    If Not vb_Utils.EmptyString(sFieldSplitString) Then
                        xlsLine = oCargo.ImportedLines.Add("")
                        xlsLine.Text = sLine
                    End If
                Loop
                Finally

                xlsMapSheet = Nothing
                If xlsMapBook IsNot Nothing Then xlsMapBook.Close()
                xlsMapBook = Nothing
                xlsMapApp.Quit()
                xlsMapApp = Nothing
                End Try
            End If
        End If

        xcc = 0
        ' Scans in cache order; the first row whose field 2 equals the incoming account and whose
        ' field 1 equals the voucher type wins. Example: for the row F;1920;4000;;D1;"R1" with
        ' inputs F and 1920, the result is 4000, sExtraD1 becomes D1 and sREF_Bank1 becomes R1
        ' with the quotes removed.
        Do While xcc <= oCargo.ImportedLines.Count - 1
            sLine = oCargo.ImportedLines(xcc).Text
            sSplitChar = ";"
            sFieldSplitString = vb_Utils.xDelim(sLine, sSplitChar, 2, "", "", "")
            oCargo.ImportedLines(xcc).Text = sLine
            bAccountMatch = (sFieldSplitString = sE_Account)
            sLine = oCargo.ImportedLines(xcc).Text
            sSplitChar = ";"
            sFieldSplitString = vb_Utils.xDelim(sLine, sSplitChar, 1, "", "", "")
            oCargo.ImportedLines(xcc).Text = sLine
            If bAccountMatch And sFieldSplitString = sVoucherType Then
                sLine = oCargo.ImportedLines(xcc).Text
                sSplitChar = ";"
                sFieldSplitString = vb_Utils.xDelim(sLine, sSplitChar, 3, "", "", "")
                oCargo.ImportedLines(xcc).Text = sLine
                sE_Account = Trim(sFieldSplitString)

                ' For F vouchers, prefix and supplier are cleared. For other types, prefix,
                ' supplier and ExtraD2 all receive the original incoming account.
                If sVoucherType = "F" Then
                    sAccountPrefix = ""
                    sSupplierNo = ""
                    sExtraD1 = Trim(vb_Utils.xDelim(sLine, sSplitChar, 5, "", "", ""))
                    oCargo.ImportedLines(xcc).Text = sLine
                    sREF_Bank1 = Replace(Trim(vb_Utils.xDelim(sLine, sSplitChar, 6, "", "", "")), Chr(34), "", 1, -1, vbTextCompare)
                    oCargo.ImportedLines(xcc).Text = sLine
                Else
                    ' Only this account value also takes sREF_Bank1 from field 6. Other non-F
                    ' matches leave sREF_Bank1 as the caller passed it.
                    If sAcc = "Øreavrunding" Then
                        sAccountPrefix = sAcc
                        sSupplierNo = sAcc
                        sExtraD1 = Trim(vb_Utils.xDelim(sLine, sSplitChar, 5, "", "", ""))
                        oCargo.ImportedLines(xcc).Text = sLine
                        sExtraD2 = sAcc
                        sREF_Bank1 = Replace(Trim(vb_Utils.xDelim(sLine, sSplitChar, 6, "", "", "")), Chr(34), "", 1, -1, vbTextCompare)
                        oCargo.ImportedLines(xcc).Text = sLine
                    Else
                        sAccountPrefix = sAcc
                        sSupplierNo = sAcc
                        sExtraD1 = Trim(vb_Utils.xDelim(sLine, sSplitChar, 5, "", "", ""))
                        oCargo.ImportedLines(xcc).Text = sLine
                        sExtraD2 = sAcc
                    End If
                End If
                bSpecial = True
                Exit Do
            End If
            xcc = xcc + 1
        Loop

        ' Without a match, the last cached row acts as the default rule, or the row before it for
        ' NO_A. This needs at least one cached row, and two for NO_A.
        xcc = CInt(oCargo.ImportedLines.Count) - 1
        If sCountry = "NO_A" Then
            xcc = CInt(oCargo.ImportedLines.Count) - 2
        End If
        ' The fallback fills the same outputs as a match, except that sREF_Bank1 is never changed
        ' here.
        If Not bSpecial Then
            If sVoucherType = "F" Then
                sFieldSplitString = oCargo.ImportedLines(xcc).Text
                sSplitChar = ";"
                sE_Account = Trim(vb_Utils.xDelim(sFieldSplitString, sSplitChar, 3, "", "", ""))
                oCargo.ImportedLines(xcc).Text = sFieldSplitString
                sSupplierNo = ""
                sAccountPrefix = ""
                sExtraD1 = Trim(vb_Utils.xDelim(sFieldSplitString, sSplitChar, 5, "", "", ""))
                oCargo.ImportedLines(xcc).Text = sFieldSplitString
            Else
                sFieldSplitString = oCargo.ImportedLines(xcc).Text
                sSplitChar = ";"
                sE_Account = Trim(vb_Utils.xDelim(sFieldSplitString, sSplitChar, 3, "", "", ""))
                oCargo.ImportedLines(xcc).Text = sFieldSplitString
                sSupplierNo = sAcc
                sAccountPrefix = sAcc
                sExtraD1 = Trim(vb_Utils.xDelim(sFieldSplitString, sSplitChar, 5, "", "", ""))
                oCargo.ImportedLines(xcc).Text = sFieldSplitString
                sExtraD2 = sAcc
            End If
        End If

        ' Invoice number and end-to-end reference are kept only for D vouchers. Every other type
        ' clears them, whether or not a row matched.
        If sVoucherType = "D" Then
        Else
            sInvoiceNo = ""
        End If

        If sVoucherType = "D" Then
        Else
            sRefEndToEnd = ""
        End If

        EvtetroFaktura_Mapping = sE_Account

    End Function
#End Region

#Region "Mapping EvtetroNets"
    ''' <summary>
    ''' Handles the record already in sImportLineBuffer. The Do body ends with Exit Do, so it runs
    ''' once per call and creates a single Invoice.
    ''' </summary>
    Private Function ReadValrobexJDE_EvtetroNets() As String

        Dim oInvoice As Invoice
        Dim bCreateNewPayment, bContinue, bCreateNewFreetext, bCreateNewInvoice As Boolean
        Dim sTmpDate As String
        Dim sTempYear, sTempMonth, sTempDay, sTempWeekday As String

        sTempYear = ""
        sTempMonth = ""
        sTempDay = ""
        sTempWeekday = ""

        bCreateNewPayment = False
        bContinue = True

        Do
            bCreateNewInvoice = False
            bCreateNewFreetext = False
            bCreateNewPayment = False

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            sTmpDate = vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "")
            ' Field 1 must hold a space after the date and "/" separators; otherwise InStr returns
            ' 0 and Left gets a negative length. Example: 05/03/2021 10:00 gives sTmpDate
            ' 05/03/2021, month 03 and day 05, so StringToDate receives 20210503 (year, then first
            ' part, then second part).
            sTmpDate = Left(sTmpDate, InStr(sTmpDate, " ", CompareMethod.Text) - 1)
            sTempMonth = Mid(sTmpDate, InStr(sTmpDate, "/", CompareMethod.Text) + 1)
            sTempMonth = Left(sTempMonth, InStr(sTempMonth, "/", CompareMethod.Text) - 1)
            sTempMonth = Right$("0" & sTempMonth, 2)
            sTempDay = Right$("0" & Left(sTmpDate, InStr(sTmpDate, "/", CompareMethod.Text) - 1), 2)
            dDate_Payment = vb_Utils.StringToDate(Right(sTmpDate, 4) & sTempDay & sTempMonth)

            ' Field 2 supplies both the account and the purpose code. For the three known formats,
            ' the account is then replaced by the mapping result below.
            sE_Account = vb_Utils.xDelim(sImportLineBuffer, ";", 2, "", "", "")
            sPurposeCode = vb_Utils.xDelim(sImportLineBuffer, ";", 2, "", "", "")
            '----- Store the amount in Invoice.MON_InvoiceAmount -----
            nMON_InvoiceAmount = vb_Utils.ConvertToAmount(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", "")), "", ",", True, False)

            ' Field 4 is parsed with a comma as the decimal separator. A Credit in field 3 negates
            ' it, so credits are carried as negative amounts on both the payment and the invoice.
            If Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", "")) = "Credit" Then
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If

            ' Collect totalsum
            nMON_TransferredAmount = nMON_InvoiceAmount
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.MON_TransferredAmount = nMON_InvoiceAmount

            ' Both references take the first 25 characters of field 9.
            sREF_EndToEnd = Left(vb_Utils.xDelim(sImportLineBuffer, ";", 9, "", "", ""), 25)
            sREF_Bank1 = Left(vb_Utils.xDelim(sImportLineBuffer, ";", 9, "", "", ""), 25)

            bCreateNewInvoice = True
            bCreateNewFreetext = True
            bCreateNewPayment = True

            If bCreateNewPayment Then
                '----- Check if Profile is added -----
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            sPayType = "D"

            ' Each known format fixes the client number, the country passed to the mapping and the
            ' currency. For any other format, sI_Client, currency and account keep whatever values
            ' they already held.
            If iImportFormat = 1839 Then
                sI_Client = "24721"
                sE_Account = EvtetroNets_Mapping("DK", sE_Account, sE_AccountPrefix, sExtraD1, sExtraD2, sREF_Bank1, sREF_EndToEnd, "")

                sMON_InvoiceCurrency = "DKK"
            End If

            If iImportFormat = 1846 Then
                sI_Client = "23980"
                sE_Account = EvtetroNets_Mapping("NO", sE_Account, sE_AccountPrefix, sExtraD1, sExtraD2, sREF_Bank1, sREF_EndToEnd, "")

                sMON_InvoiceCurrency = "NOK"
            End If

            If iImportFormat = 1847 Then
                sI_Client = "24718"
                sE_Account = EvtetroNets_Mapping("SE", sE_Account, sE_AccountPrefix, sExtraD1, sExtraD2, sREF_Bank1, sREF_EndToEnd, "")

                sMON_InvoiceCurrency = "SEK"
            End If

            ' Payments merge only when client, the first 10 characters of the payment date string
            ' and currency all agree.
            sMergeCriteria = sI_Client & Left(vb_Utils.DateToString(dDate_Payment), 10) & sMON_InvoiceCurrency

            bMergeThis = True   ' Default

            bCreateNewInvoice = True
            bCreateNewFreetext = True
            bCreateNewPayment = True
            If bCreateNewPayment Then

                sI_Account = "1"

                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If   'If bCreateNewPayment Then

            If bCreateNewInvoice Then
                ' Reads the next record into the buffer. The buffer is also the return value, so
                ' the caller continues from that record.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            Exit Do
        Loop

        Return sImportLineBuffer

    End Function

#End Region

End Class
