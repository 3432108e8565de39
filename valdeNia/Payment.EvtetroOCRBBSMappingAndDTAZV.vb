Option Compare Text
Option Strict Off
Option Explicit On
Imports valdeNia.BabelFiles
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class Payment

#Region "   Local veriables"
    ' added 24.10.08 - missing setting of Cargo when returning transactions
    ' added 06.04.09
    ' end 060409
    ' XNET 22.04.2013

    ' For å lese flere linjer til en post:
#End Region

    'In Evtetro OCR handling we need to get sE_Account twice before transforming so 
    ' we do an early extraction of E_Account in Payment class ReadRecords
    Public Function EvtetroOCRBBS_Mapping(ByRef sCountry As String, ByRef _
                        sE_Account As String, _
                        ByRef sAccountPrefix As String, ByRef sExtraD1 As String, _
                        ByRef sExtraD2 As String, ByRef sREF_Bank1 As String, _
                        ByRef sRefEndToEnd As String, ByRef sInvoiceNo As String, ByRef sType As String) As String

        Dim sMappingFile As String = ""
        Dim sTmp As String = ""
        Dim oExcel As Excel.Application
        Dim oBk2 As Excel.Workbook
        Dim oSheet As Excel.Worksheet
        Dim lCounter As Integer = 1
        Dim oImportedLine As ImportedLine
        Dim lCheckForEmptyLineCounter As Long = 0
        Dim bFoundValue As Boolean = False


        Select Case sCountry 'This value is set directly at point of call to the mapping function!
            Case "NO"
                lCounter = 1 'Worksheet 1 is Norwegian interface to EvtetroOCR
        End Select

        If Not RunTime() Then
            sMappingFile = "c:\Projects\PelnoVik\PelnoVikEXE\Mapping\" & Dir("c:\Projects\PelnoVik\PelnoVikEXE\Mapping\Evtetro OCR BBS mappingtabeller.xlsx")
        Else
            'Fjernet Replace() rundt App.Path, for å få denne til å virke med Development/ under utvikling
            sMappingFile = My.Application.Info.DirectoryPath & "\Mapping\" & Dir(My.Application.Info.DirectoryPath & "\Mapping\Evtetro OCR BBS mappingtabeller.xlsx")
        End If

        'We stop reading after a predefined number of empty records
        If oCargo.ImportedLines.Count = 0 Then
            ' The sheet is only read while oCargo holds no imported lines, so later calls on the
            ' same cargo reuse the cached rows.
            If Not EmptyString(sMappingFile) AndAlso Not sMappingFile.EndsWith("\") Then
                'Create a new application
                oExcel = New Excel.Application
                Try
                'Point to the book
                oBk2 = oExcel.Workbooks.Open(getlongpath(sMappingFile), ReadOnly:=True)
                oSheet = oBk2.Worksheets(lCounter)

                'Read headers first
                ReadLineFromExcel(oSheet, 0, -1)
                sTmp = ReadLineFromExcel(oSheet, 1, 1)

                ' The counter is reset on each row with data, so ten empty rows in a row end the
                ' read.
                Do While lCheckForEmptyLineCounter < 10
                    sTmp = ReadLineFromExcel(oSheet, 9, 9999)

                    If EmptyString(sTmp) Then
                        lCheckForEmptyLineCounter += 1
                    Else
                        'Imported from Excel
                        oImportedLine = oCargo.ImportedLines.Add("")
                        oImportedLine.Text = sTmp
                        lCheckForEmptyLineCounter = 0
                    End If
                Loop

                Finally
                'Destruction from Excel
                oSheet = Nothing
                If oBk2 IsNot Nothing Then oBk2.Close()
                oBk2 = Nothing
                oExcel.Quit()
                oExcel = Nothing
                End Try
            End If
        End If

        'Find the line for the account
        Dim i As Long = 0
        For i = 0 To oCargo.ImportedLines.Count - 1

            ' Option Compare Text makes this match on column 1 case-insensitive.
            If xDelim(oCargo.ImportedLines(i).Text, ";", 1, "", "", "") = sE_Account Then
                'Column 3 replaces E_Account
                sE_Account = Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 3, "", "", "")) 'Companynumber
                bFoundValue = True
                Exit For
            End If
        Next i

        If Not bFoundValue Then
            For i = 0 To oCargo.ImportedLines.Count - 1

                If xDelim(oCargo.ImportedLines(i).Text, ";", 1, "", "", "") = "Reskontroer NO" Then
                    ' No row matched the account itself, so the row "Reskontroer NO" is used and
                    ' the incoming account is kept in the field sE_AccountPrefix.
                    sE_AccountPrefix = sE_Account
                    'Column 3 replaces E_Account
                    sE_Account = Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 3, "", "", "")) 'LedgerAccount
                    bFoundValue = True
                    Exit For
                End If
            Next i

            If bFoundValue Then
            Dim sTmpREF_Bank As String
            '19.02.2023 - Must remove "-attars
            sTmp = Replace(Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 6, "", "", "")), """", "")
            ' sREF_Bank1 is overwritten on the next line, so its incoming value is kept here for
            ' the "+ Input ID 13c" placeholder.
            sTmpREF_Bank = sREF_Bank1
            ' Column 6 is a template; its "+ Input ID 13b pos 60-64 +" placeholder takes the
            ' account prefix and a double space left by the removal is collapsed.
            sREF_Bank1 = Replace(Replace(sTmp, "+ Input ID 13b pos 60-64 +", sAccountPrefix), "  ", " ")
            sREF_Bank1 = Replace(Replace(sREF_Bank1, "+ Input ID 13c", sTmpREF_Bank), "  ", " ")

            'sExtraD1 is company name (enterprise name)
            sExtraD1 = Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 5, "", "", ""))

            sExtraD2 = sAccountPrefix
            End If

        Else
            ' So line is same as we look for, use line
            sE_Account = Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 3, "", "", ""))

            sAccountPrefix = Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 4, "", "", ""))


            sExtraD1 = Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 5, "", "", ""))


            ' For "Total" both ExtraD2 and the invoice number are cleared; otherwise column 7
            ' fills ExtraD2.
            If sType <> "Total" Then 'Avdragskonto

                sExtraD2 = Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 7, "", "", ""))

            Else
                'Trinn
                sExtraD2 = ""
                sInvoiceNo = ""
            End If

            '19.02.2023 - Must remove "-attars
            sTmp = Replace(Trim(xDelim(oCargo.ImportedLines(i).Text, ";", 6, "", "", "")), """", "")
            sREF_Bank1 = Replace(Replace(sTmp, "+ Input ID 13c", sREF_Bank1), "  ", " ")
        End If

        ' sE_Account is also returned through ByRef, so the caller gets the mapped account either
        ' way.
        EvtetroOCRBBS_Mapping = sE_Account

    End Function
    ''' <summary>
    ''' Parses one fixed-position DTAZV record in sImportLineBuffer; every offset is a 1-based Mid
    ''' position.
    ''' </summary>
    Private Function ReadDTAZV() As String
        Dim oInvoice As Invoice
        Dim sTmp As String
        Dim bIsAcceptGiroLine As Boolean

        sBANK_I_SWIFTCode = Mid(sImportLineBuffer, 6, 8) 'Bank-Leitzahl des Absenders
        eBANK_I_BranchType = BankBranchType.Bankleitzahl
        sI_Account = Mid(sImportLineBuffer, 17, 10) 'Konto-Nr. des Absenders
        ' The two-digit year is prefixed with "20", so "240315" becomes 15 March 2024.
        dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 27, 2)), CInt(Mid(sImportLineBuffer, 29, 2)), CInt(Mid(sImportLineBuffer, 31, 2))) 'JJMMTT

        bIsAcceptGiroLine = Mid(sImportLineBuffer, 54, 3) = "///" And Mid(sImportLineBuffer, 54, 5) <> "/////"
        If bIsAcceptGiroLine Then
            sBANK_BranchNo = Mid(sImportLineBuffer, 57, 8) 'Bank-Leitzahl des Empfängers
            eBANK_BranchType = BankBranchType.Bankleitzahl
        Else
            ' XNET - We have to check if we have
            ' Sort Code (GB)
            If Mid(sImportLineBuffer, 54, 5) = "/////" Then
                ' Five slashes also begin with "//", so this test has to come before the two-slash
                ' test.
                sBANK_BranchNo = Mid(sImportLineBuffer, 59, 6)
                eBANK_BranchType = BankBranchType.SortCode
            ElseIf Mid(sImportLineBuffer, 54, 2) = "//" Then
                ' With double / before sortcode, remove them
                sBANK_BranchNo = Mid(sImportLineBuffer, 56, 9)
                eBANK_BranchType = BankBranchType.Fedwire
            Else
                sBANK_BranchNo = ""
                sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 54, 11)) 'BIC (bzw. SWIFT - Anschrift)
                eBANK_BranchType = BankBranchType.SWIFT
            End If
        End If
        sBANK_CountryCode = Mid(sImportLineBuffer, 65, 2) 'Bankland
        sBANK_Name = Mid(sImportLineBuffer, 68, 35) 'Bankbezeichnung
        sBANK_Adr1 = Mid(sImportLineBuffer, 103, 35)
        sBANK_Adr2 = Mid(sImportLineBuffer, 138, 35)
        sBANK_Adr3 = Mid(sImportLineBuffer, 173, 35)
        sE_CountryCode = Mid(sImportLineBuffer, 208, 2)
        sE_Name = Mid(sImportLineBuffer, 211, 35)
        sE_Adr1 = Mid(sImportLineBuffer, 246, 35)
        sE_Adr2 = Mid(sImportLineBuffer, 281, 35)
        sE_Adr3 = Mid(sImportLineBuffer, 316, 35)
        sE_Account = Trim(Replace(Mid(sImportLineBuffer, 421, 35), "/", ""))
        sMON_InvoiceCurrency = Mid(sImportLineBuffer, 456, 3)
        ' Whole part and hundredths are joined before Val, so "00000000000125" and "50" give
        ' 12550.
        nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 459, 14) & Mid(sImportLineBuffer, 473, 2))
        ' No currency conversion is made; the transferred amount equals the invoice amount.
        nMON_TransferredAmount = nMON_InvoiceAmount

        sTmp = Mid(sImportLineBuffer, 616, 2)
        Select Case sTmp
            Case "12"
                bToOwnAccount = True
                sPayCode = "403"
            Case "02"
                sE_Account = ""
            Case "11", "07", "10", "06", "09"
                sPayCode = "150"
            Case Else
                sPayCode = "150"
        End Select

        sNOTI_NotificationMessageToBank = Mid(sImportLineBuffer, 624, 25)

        ' 00 charges domestic costs only, 01 all costs, 02 none; any other value is treated like
        ' 00.
        sTmp = Mid(sImportLineBuffer, 649, 2)
        If sTmp = "00" Then
            bMON_ChargeMeDomestic = True
            bMON_ChargeMeAbroad = False
        ElseIf sTmp = "01" Then
            bMON_ChargeMeDomestic = True
            bMON_ChargeMeAbroad = True
        ElseIf sTmp = "02" Then
            bMON_ChargeMeDomestic = False
            bMON_ChargeMeAbroad = False
        Else
            bMON_ChargeMeDomestic = True
            bMON_ChargeMeAbroad = False
        End If

        ' Every branch here sets sPayCode, so this instruction code decides the final pay code;
        ' from the code at 616 only bToOwnAccount and a cleared account remain.
        sTmp = Mid(sImportLineBuffer, 651, 2)
        Select Case sTmp
            Case "00"
                sPayCode = "150"
            Case "10"
                sPayCode = "150"
                sPayType = "I"
            Case "11"
                sPayCode = "176"
                bPriority = True
            Case "15"
                sPayCode = "150"
                sPayType = "I"
            Case Else
                sPayCode = "150"
        End Select

        sREF_Own = Mid(sImportLineBuffer, 653, 27)

        ' If a known profile is used then check the account
        If bProfileInUse Then
            iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
        End If

        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        ' Invoice.Import continues from this buffer and returns the next unread line, which
        ' becomes this function's result.
        sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

        ReadDTAZV = sImportLineBuffer

    End Function
    ''' <summary>
    ''' One comma-separated export line becomes one payment carrying one invoice and one freetext.
    ''' </summary>
    Private Function ReadSyronex() As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext

        bCancel = False
        Dim bPayment As Boolean = False
        Dim bInvoice As Boolean = False
        Dim bFilterOK As Boolean = True

        sFormatType = "Syronex"

        'Comma delimeter stateswith: , (Linebreak)
        '"sBank code"       1
        'Kontonummer 2
        'Company name 3
        'Amount (ends in .00 so transform to ... 4
        'Kid if existent or INVOICE+"sORNo"  5
        'Order number 6
        'Bankaccount no 7
        ' BankName 8
        'Currency 9
        sImportLineBuffer = Trim$(sImportLineBuffer)

        'Transform sImportLinebuffer comma separations
        eBANK_BranchType = BankBranchType.SWIFT
        sBANK_SWIFTCode = xDelim(sImportLineBuffer, ",", 1, Chr(34), "", "")
        ' Spaces are removed so the account compares as one unbroken number.
        sE_Account = Replace(xDelim(sImportLineBuffer, ",", 2, Chr(34), "", ""), " ", "")
        sE_Name = xDelim(sImportLineBuffer, ",", 3, Chr(34), "", "")

        nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 4, Chr(34), "", ""), "", ".,", True, False)
        sMON_TransferCurrency = xDelim(sImportLineBuffer, ",", 9, Chr(34), "", "")
        sMON_InvoiceCurrency = sMON_TransferCurrency

        ' The record has no date, so the payment is dated today without a time part.
        dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Microsoft.VisualBasic.Day(Date.Today))
        sREF_Own = xDelim(sImportLineBuffer, ",", 5, Chr(34), "", "")
        'Unsure about the following 3
        sI_Account = Replace(xDelim(sImportLineBuffer, ",", 7, Chr(34), "", ""), " ", "")
        sPayType = "I"
        sPayCode = "150"


        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own
        oFreeText = oInvoice.Freetexts.Add("")
        oFreeText.Text = "Syronex Dublin " & sREF_Own

        'Unsure also about which account to choose
        If bFilterOK Then
            ' If a known profile is used then check the account
            If bProfileInUse Then

                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If
        End If
        ' This reader fetches the next line itself; at end of stream the buffer becomes
        ' vbNullString.
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = vbNullString
        End If

        ' Runs after the invoice is added, so that invoice's amount is included.
        AddInvoiceAmountOnPayment()

        ReadSyronex = sImportLineBuffer


    End Function
End Class
