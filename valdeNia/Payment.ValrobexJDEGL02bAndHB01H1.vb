' Reads one ledger line from an import file into this payment and one invoice, in one of two
' layouts: semicolon-delimited (GL02b) or fixed-width (HB01_H1). Each reader adds a single
' invoice, fills the payment fields, and asks resource.CheckAccountNo for an output file when a
' profile is in use. It then reads the next record into sImportLineBuffer and returns it, so the
' caller always holds the line for the following call. The HB01_H1 reader maps accounts through a
' table loaded once from an Excel sheet into oCargo.ImportedLines. Option Compare Text makes every
' string comparison below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices

Partial Public Class Payment

    '17.03.2017 - Added next three

    Private Function ReadValrobexJDE_GL02b() As String

        ' Parses the semicolon-delimited line already held in sImportLineBuffer into this payment
        ' and one new invoice. The Do loop always leaves after one pass. Each call also advances
        ' oCargo.LastPayment_ID by one.
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim bFromSundry As Boolean
        Dim bToSundry As Boolean
        Dim sLine As String = ""
        Dim sImportLine As String = ""
        Dim iCheckForDebitCredit As Integer = 0
        ' bFromGL is declared here but not read anywhere in the function.
        Dim bFromGL As Boolean = False

        Dim bFirstRun As Boolean = True

        Do While True

            bFromSundry = False
            bx = False
            bToSundry = False

            ' The payment ID is raised before any field is read, so every line gets a new ID even
            ' if later parsing fails.
            oCargo.LastPayment_ID = oCargo.LastPayment_ID + 1

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' start reading
            Me.sI_Client = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 3, "", "", "")
            Me.sExtraD2 = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 4, "", "", "")
            Me.sVoucherNo = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 5, "", "", "")
            sLine = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 8, "", "", "")
            ' The date field is expected as yyyymmdd, for example "20170317", and the three pieces
            ' are joined back into that same order for StringToDate.
            Me.dDate_Payment = vb_Utils.StringToDate(Left(sLine, 4) & Mid(sLine, 5, 2) & Right(sLine, 2))
            Me.sE_Account = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 9, "", "", "")
            ' The internal account starts as the external one, but it is overwritten with "1"
            ' further down.
            Me.sI_Account = Me.sE_Account
            Me.sE_AccountPrefix = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 10, "", "", "")
            Me.sExtraD1 = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 11, "", "", "")
            Me.sREF_EndToEnd = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 25, "", "", "")
            Me.sREF_Bank1 = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 29, "", "", "")

            sMON_InvoiceCurrency = vb_Utils.xDelim(Me.sImportLineBuffer, ";", 31, "", "", "")
            ' Field 33 is converted with "." as the decimal sign. The result is used as the
            ' invoice amount, the transferred amount and the new invoice's amount.
            Me.nMON_InvoiceAmount = CDbl(vb_Utils.ConvertToAmount(vb_Utils.xDelim(Me.sImportLineBuffer, ";", 33, "", "", ""), "", ".", True, False))
            Me.nMON_TransferredAmount = Me.nMON_InvoiceAmount
            oInvoice.MON_InvoiceAmount = Me.nMON_InvoiceAmount

            ' end reading
            bx = True
            ' All three flags are set to True here, so each guarded block below always runs.
            bFromSundry = True
            bToSundry = True

            If bToSundry Then
                If Me.bProfileInUse Then
                    ' I_Account is read here while sI_Account still holds field 9. The second
                    ' lookup below runs after it is set to "1", and that later result replaces
                    ' iFilenameOut_ID.
                    Me.iFilenameOut_ID = resource.CheckAccountNo(Me.I_Account, Me.sREF_Own, Me.oProfile, False)
                End If
            End If
            Me.sPayType = "D"

            If bToSundry Then
                Me.sI_Account = "1"
                If Me.bProfileInUse Then
                    Me.iFilenameOut_ID = resource.CheckAccountNo(Me.I_Account, Me.sREF_Own, Me.oProfile, False)
                End If
            End If

            ' The next line is read only after this line is fully parsed, because the buffer is
            ' overwritten. The new line is what the function returns.
            If bx Then
                'read new
                Me.sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            ' next-statement
            Exit Do

        Loop

        ' Return last read line
        ReadValrobexJDE_GL02b = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Parses one fixed-width record. It maps the client code and the account, picks a currency and
    ''' payment type, then reads the next record with the layout's own reader. Unlike the GL02b
    ''' reader, it does not touch oCargo.LastPayment_ID.
    ''' </summary>
    Private Function ReadValrobexJDE_HB01_H1() As String

        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim bFromSundry As Boolean = False
        Dim bToSundry As Boolean
        ' sStartYear keeps the raw client code from columns 29-32. The Select below overwrites
        ' sI_Client, and the currency and ExtraD1 rules still need the raw code.
        Dim sStartYear As String

        Dim bFirstRun As Boolean = True

        Do While True

            bx = False
            bFromSundry = False
            bToSundry = False

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' start reading
            sUnique_ERPID = Left(sImportLineBuffer, 2) ' Unique ERP-ID
            sStatusText = Mid(sImportLineBuffer, 3, 4) 'Statuskode
            ' The date is built from columns 33-34, 36-37 and 39-40 in reverse order with "20" in
            ' front. A field laid out as dd.mm.yy at column 33 becomes 20yymmdd.
            dDate_Payment = vb_Utils.StringToDate("20" & Mid(sImportLineBuffer, 39, 2) & Mid(sImportLineBuffer, 36, 2) & Mid(sImportLineBuffer, 33, 2))
            dDATE_Value = dDate_Payment
            sI_Client = Mid(sImportLineBuffer, 29, 4).Trim()
            sStartYear = sI_Client
            sREF_Own = Mid(sImportLineBuffer, 49, 10).Trim()

            sE_Account = Trim(Mid(sImportLineBuffer, 60, 8))

            ' Records with these seven ERP IDs carry a 13-character amount at column 68; all other
            ' records carry an 11-character one. Val reads digits up to the first invalid
            ' character and uses "." as the decimal sign. A blank field gives 0.
            If sUnique_ERPID = "12" Or sUnique_ERPID = "20" Or sUnique_ERPID = "21" Or sUnique_ERPID = "24" _
                Or sUnique_ERPID = "32" Or sUnique_ERPID = "74" Or sUnique_ERPID = "77" Then
                nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 68, 13)))
            Else
                nMON_InvoiceAmount = Val(Trim(Mid(sImportLineBuffer, 68, 11)))
            End If

            ' Column 59 marks the sign. "K" or "C" (either case, because of Option Compare Text)
            ' negates the amount, so "1250.50" with "C" becomes -1250.5.
            If Mid(sImportLineBuffer, 59, 1) = "K" Or Mid(sImportLineBuffer, 59, 1) = "C" Then
                'Make it negative
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

            ' The reference fields shift right by two for the wide-amount IDs. In both branches
            ' the bank reference ends at column 146 (97+50-1 and 99+48-1), which leaves columns
            ' 147-149 for the currency.
            If Not (sUnique_ERPID = "12" Or sUnique_ERPID = "20" Or sUnique_ERPID = "21" Or sUnique_ERPID = "24" _
                Or sUnique_ERPID = "32" Or sUnique_ERPID = "74" Or sUnique_ERPID = "77") Then
                sExtraD1 = Mid(sImportLineBuffer, 79, 8)
                sREF_EndToEnd = Mid(sImportLineBuffer, 87, 10).Trim()
                sREF_Bank1 = Mid(sImportLineBuffer, 97, 50).Trim()
            Else
                sExtraD1 = Mid(sImportLineBuffer, 81, 8)
                sREF_EndToEnd = Mid(sImportLineBuffer, 89, 10).Trim()
                sREF_Bank1 = Mid(sImportLineBuffer, 99, 48).Trim()
            End If

            ' Codes not listed here keep their raw value. Codes "80", "84" and "90" all map to the
            ' same target.
            Select Case sI_Client
                Case "10"
                    sI_Client = "23980"
                Case "19"
                    sI_Client = "25116"
                Case "24"
                    sI_Client = "25118"
                Case "26"
                    sI_Client = "23982"
                Case "34"
                    sI_Client = "24713"
                Case "47"
                    sI_Client = "24718"
                Case "50"
                    sI_Client = "24721"
                Case "52"
                    sI_Client = "28983"
                Case "70"
                    sI_Client = "23966"
                Case "73"
                    sI_Client = "23968"
                Case "74"
                    sI_Client = "23969"
                Case "78"
                    sI_Client = "23970"
                Case "80"
                    sI_Client = "23972"
                Case "82"
                    sI_Client = "23979"
                Case "84"
                    sI_Client = "23972"
                Case "85"
                    sI_Client = "23973"
                Case "90"
                    sI_Client = "23972"
                Case "92"
                    sI_Client = "23976"
                Case "93"
                    sI_Client = "23977"
                Case "97"
                    sI_Client = "25117"
                Case "99999"
                    sI_Client = "24359"
            End Select

            ' The prefix is looked up from the raw account before the mapping replaces it, so
            ' these two lines must stay in this order.
            sE_AccountPrefix = HB01_H1_AccountsLedger(sE_Account)
            sE_Account = HB01_H1_AccountsMapping(sE_Account)

            'Choose Currency
            If sStartYear = "10" And sI_Client = "23980" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "19" And sI_Client = "25116" Then
                sMON_InvoiceCurrency = "SEK"
            ElseIf sStartYear = "24" And sI_Client = "25118" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "26" And sI_Client = "23982" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "34" And sI_Client = "24713" Then
                sMON_InvoiceCurrency = "SEK"
            ElseIf sStartYear = "47" And sI_Client = "24718" Then
                sMON_InvoiceCurrency = "SEK"
            ElseIf sStartYear = "50" And sI_Client = "24721" Then
                sMON_InvoiceCurrency = "DKK"
            ElseIf sStartYear = "52" And sI_Client = "28983" Then
                sMON_InvoiceCurrency = "DKK"
            ElseIf sStartYear = "70" And sI_Client = "23966" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "73" And sI_Client = "23968" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "74" And sI_Client = "23969" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "78" And sI_Client = "23970" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "80" And sI_Client = "23972" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "82" And sI_Client = "23979" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "84" And sI_Client = "23972" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "85" And sI_Client = "23973" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "90" And sI_Client = "23972" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "92" And sI_Client = "23976" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "93" And sI_Client = "23977" Then
                sMON_InvoiceCurrency = "NOK"
            ElseIf sStartYear = "97" And sI_Client = "25117" Then
                sMON_InvoiceCurrency = "DKK"
            End If

            ' 29.07.2024 - added check for different invoicecurrency
            If Not vb_Utils.EmptyString(Mid(sImportLineBuffer, 147, 3)) Then
                If sMON_InvoiceCurrency <> Mid(sImportLineBuffer, 147, 3) Then
                    sPayType = "I"
                Else
                    sPayType = "D"
                End If
                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 147, 3)
            Else
                sPayType = "D"
            End If

            ' 12.09.2022
            If sUnique_ERPID = "74" Then
                ' This compares strings, not numbers: "2999999" is less than "3000000", but "999"
                ' is not, because "9" sorts after "3".
                If sE_Account < "3000000" Then sExtraD1 = sStartYear
            End If
            If sUnique_ERPID = "85" Then
                If Left(sE_Account, 1) = "1" Or Left(sE_Account, 1) = "2" Then sExtraD1 = sStartYear
            End If

            ' Any record that still has no ExtraD1 falls back to the raw client code.
            If vb_Utils.EmptyString(sExtraD1) Then
                sExtraD1 = sStartYear
            End If
            ' Changed 18.12.2015, Sak: 4642528
            If sUnique_ERPID = "20" Or sUnique_ERPID = "21" Then

                ' For IDs 20 and 21 the bank reference becomes the end-to-end reference, a space,
                ' the old bank reference, then " / Linje ", oCargo.Temp, "-" and nIndex. Only the
                ' outer ends are trimmed.
                sREF_Bank1 = Trim((sREF_EndToEnd & " " & sREF_Bank1) & " / Linje " & oCargo.Temp & "-" & nIndex.ToString)

            End If

            ' end reading
            bx = True
            bFromSundry = True
            bToSundry = True

            If bToSundry Then

                sI_Account = "1"
                If Me.bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

            End If

            If bx Then
                'read new
                sImportLineBuffer = ReadRecords.Read_ValrobexJDE_HB01_H1_Record(oFile)
            End If

            ' next-statement
            Exit Do

        Loop

        ' Return last read line
        ReadValrobexJDE_HB01_H1 = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Returns the account paired with sE_Account in the mapping table, or the input unchanged when
    ''' no row matches. The table is stored in oCargo.ImportedLines from index
    ''' Val(oCargo.StatusCode) onward as "from;to" texts. The first match wins.
    ''' </summary>
    Private Function HB01_H1_AccountsMapping(ByVal sE_Account As String) As String

        Dim sScreenLines As String = ""
        ' Mapping-Dataset-parameters

        Dim sMap As String = ""
        Dim sNewKontoOrg As String
        Dim sNewKonto As String

        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xlWb As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWs As Microsoft.Office.Interop.Excel.Worksheet
        Dim s As Short
        Dim oImportedLine As ImportedLine
        Dim n As Long

        ' The sheet is loaded only while the collection has no entry past the StatusCode offset,
        ' so later calls reuse the rows already stored.
        If oCargo.ImportedLines.Count < Val(oCargo.StatusCode) + 1 Then

            'Load the file with Mappings
            If Not vb_Utils.RunTime() Then
                ' Dir returns the first file matching the wildcard. If none matches, sMap is only
                ' the folder path, and File.Exists rejects it, so nothing is loaded.
                sMap = "c:\Projects\PelnoVik\PelnoVikEXE\Mapping\" & Dir("c:\Projects\PelnoVik\PelnoVikEXE\Mapping\GL02b mapping table*.xlsx")
            Else
                sMap = My.Application.Info.DirectoryPath & "\Mapping\" & Dir(My.Application.Info.DirectoryPath & "\Mapping\GL02b mapping table*.xlsx")
            End If

            If Not vb_Utils.EmptyString(sMap) AndAlso File.Exists(sMap) Then
                ' Open Excel
                xlApp = New Microsoft.Office.Interop.Excel.Application
                ' The Finally block quits Excel even when opening the workbook or reading rows
                ' throws.
                Try
                xlWb = xlApp.Workbooks.Open(vb_Utils.getlongpath(sMap), , True)
                ' Set reference to the sheet (2nd sheet) 
                xlWs = xlWb.Worksheets(2)

                ' The first two ReadLineFromExcel calls come before the row loop, and their
                ' results are not stored as mapping rows.
                ReadRecords.ReadLineFromExcel(xlWs, 0, -1)
                sScreenLines = ReadRecords.ReadLineFromExcel(xlWs, 1, 1)
                ' Each row adds its first two columns as "a;b". The loop stops only after adding
                ' the empty row, so the stored table ends with a ";" entry.
                Do
                    sScreenLines = ReadRecords.ReadLineFromExcel(xlWs, 4, 99999999)

                    oImportedLine = oCargo.ImportedLines.Add("")
                    oImportedLine.Text = vb_Utils.xDelim(sScreenLines, ";", 1, "", "", "") & ";" & vb_Utils.xDelim(sScreenLines, ";", 2, "", "", "")
                Loop While Not vb_Utils.EmptyString(sScreenLines)
                ' Close Excel
                xlWs = Nothing
                xlWb.Close()
                xlWb = Nothing
                Finally
                    xlApp.Quit()
                    xlApp = Nothing
                End Try
            End If
        End If

        ' The search starts at the StatusCode offset. It skips any entries stored before it.
        For n = Val(oCargo.StatusCode) To oCargo.ImportedLines.Count - 1
            'Find new account based on kundenumber from JDE....
            sNewKontoOrg = vb_Utils.xDelim(oCargo.ImportedLines(n).Text, ";", 1, "", "", "")
            If sNewKontoOrg = sE_Account Then
                sNewKonto = vb_Utils.xDelim(oCargo.ImportedLines(n).Text, ";", 2, "", "", "")
                sE_Account = Trim(sNewKonto)
                Exit For
            End If
        Next

        Return sE_Account

    End Function

End Class
