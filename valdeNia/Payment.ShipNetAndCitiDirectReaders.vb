' Two readers turn one payment record of an imported file into this payment's fields and then
' attach its invoices. One reads semicolon-separated ShipNet lines and the other reads
' '#'-separated CitiDirect US flat-file lines. Each takes fields by position from
' sImportLineBuffer with xDelim and sets the pay type, codes, dates and amounts. It then adds an
' Invoice to oInvoices, gives it the shared oFile, oProfile and iImportFormat, and lets
' Invoice.Import read the lines that follow. The buffer that Import returns goes back to the
' caller as the next record's first line, so the buffer must hold the payment line on entry.
' Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class Payment

    'PayTypeCode and PayCode determines the PayType

    ' Complete dataline as buffer
    ''' <summary>
    ''' Parses one ShipNet payment line from sImportLineBuffer, then attaches the invoice lines that
    ''' follow it. The loop exits on its second pass, because bFirstInvoice is True by then. It also
    ''' exits earlier if the stream is exhausted and the buffer is empty. Returns the first line not
    ''' consumed here, which is the start of the next payment.
    ''' </summary>
    Private Function ReadShipNet() As String
        Dim bAccountsOK As Boolean
        Dim bGetNextline As Boolean
        Dim bLastline As Boolean

        Dim oInvoice As Invoice
        Dim bFirstInvoice As Boolean
        Dim sParts As String
        ' dInvoiceDate and sCurrentDefinition are only used below as text holders for the month
        ' and year parts of the two date fields, while sParts holds the day.
        Dim dInvoiceDate As String
        Dim sCurrentDefinition As String
        Dim sTmp As String
        bFirstInvoice = False
        bLastline = False

        Do While True

            bAccountsOK = False
            bGetNextline = False

            If Not bFirstInvoice Then

                If Len(xDelim(sImportLineBuffer, ";", 4, "", "", "")) = 3 Then
                    sPayType = "I"
                ElseIf Val(xDelim(sImportLineBuffer, ";", 4, "", "", "")) = 2 Then
                    sPayType = "S"
                ElseIf Val(xDelim(sImportLineBuffer, ";", 4, "", "", "")) < 4 Then
                    sPayType = "M"
                Else
                    sPayType = "D"
                End If
                ' The pay code is derived from the same field 4 together with the pay type just
                ' chosen, so the pay type must be set first.
                sPayCode = bbSetPayCode(xDelim(sImportLineBuffer, ";", 4, "", "", ""), sPayType, "ShipNet", True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                sStatusCode = "00"

                sI_Account = xDelim(sImportLineBuffer, ";", 8, "", "", "")
                sI_Name = xDelim(sImportLineBuffer, ";", 11, "", "", "")
                sI_Adr1 = xDelim(sImportLineBuffer, ";", 12, "", "", "")
                sI_Adr2 = xDelim(sImportLineBuffer, ";", 13, "", "", "")
                sI_Adr3 = xDelim(sImportLineBuffer, ";", 14, "", "", "")
                sI_Zip = xDelim(sImportLineBuffer, ";", 15, "", "", "")
                sI_City = xDelim(sImportLineBuffer, ";", 16, "", "", "")
                sI_CountryCode = xDelim(sImportLineBuffer, ";", 17, "", "", "")
                sE_Account = xDelim(sImportLineBuffer, ";", 9, "", "", "")
                sE_Name = xDelim(sImportLineBuffer, ";", 18, "", "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ";", 19, "", "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, ";", 20, "", "", "")
                sE_Adr3 = xDelim(sImportLineBuffer, ";", 21, "", "", "")
                sE_Zip = xDelim(sImportLineBuffer, ";", 22, "", "", "")
                sE_City = xDelim(sImportLineBuffer, ";", 23, "", "", "")
                sE_CountryCode = xDelim(sImportLineBuffer, ";", 24, "", "", "")

                sNOTI_NotificationIdent = xDelim(sImportLineBuffer, ";", 27, "", "", "")
                sNOTI_NotificationAttention = xDelim(sImportLineBuffer, ";", 28, "", "", "")
                sBANK_Name = xDelim(sImportLineBuffer, ";", 29, "", "", "")
                sBANK_Adr1 = xDelim(sImportLineBuffer, ";", 30, "", "", "")
                sBANK_Adr2 = xDelim(sImportLineBuffer, ";", 31, "", "", "")
                sBANK_Adr3 = xDelim(sImportLineBuffer, ";", 33, "", "", "") & " " & xDelim(sImportLineBuffer, ";", 32, "", "", "")
                sBANK_CountryCode = xDelim(sImportLineBuffer, ";", 35, "", "", "")

                sBANK_SWIFTCode = xDelim(sImportLineBuffer, ";", 37, "", "", "")

                'Find the type of bank branchnumber
                '----------------------------------
                If xDelim(sImportLineBuffer, ";", 38, "", "", "") <> "" Then
                    ' The branch number is the raw field with any "//" removed, and it is left as
                    ' it was when field 38 is empty. The Select below classifies it by the first
                    ' two characters after "//" is removed, so "//SC123456" gives SortCode and
                    ' branch number 123456.
                    sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ";", 38, "", "", ""), "//", "")
                End If
                Select Case Left$(Replace(xDelim(sImportLineBuffer, ";", 38, Chr(34), "", ""), "//", ""), 2)
                    Case ""
                        eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                    Case "SW"
                        eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                    Case "FW"
                        eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                        ' For Fedwire, sort code, Bankleitzahl and Chips, Replace drops every
                        ' occurrence of the two letters from the branch number, not only the
                        ' leading ones. A SWIFT branch number keeps its SW letters.
                        sBANK_BranchNo = Replace(sBANK_BranchNo, "FW", "")
                    Case "SC"
                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                        sBANK_BranchNo = Replace(sBANK_BranchNo, "SC", "")
                    Case "BL"
                        eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                        sBANK_BranchNo = Replace(sBANK_BranchNo, "BL", "")
                    Case "CH"
                        eBANK_BranchType = BabelFiles.BankBranchType.Chips
                        sBANK_BranchNo = Replace(sBANK_BranchNo, "CH", "")
                    Case Else
                        eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                End Select

                sBANK_SWIFTCodeCorrBank = xDelim(sImportLineBuffer, ";", 39, "", "", "")

                If Len(xDelim(sImportLineBuffer, ";", 40, "", "", "")) > 0 Then
                    ' A non-empty field 40 is taken as the message to the bank and sets the
                    ' notification party to 1. An empty field leaves both members untouched.
                    iNOTI_NotificationParty = 1
                    sNOTI_NotificationMessageToBank = xDelim(sImportLineBuffer, ";", 40, "", "", "")
                End If

                ' Field 44 is the value date as DDMMYYYY. For example, "15032017" splits into day
                ' 15, month 03 and year 2017, which gives DateSerial(2017, 3, 15). When the field
                ' is blank, dDATE_Value is not changed.
                sTmp = Trim$(xDelim(sImportLineBuffer, ";", 44, "", "", ""))
                If sTmp <> "" Then
                    sParts = Left$(sTmp, 2)
                    dInvoiceDate = Mid$(sTmp, 3, 2)
                    sCurrentDefinition = Mid$(sTmp, 5)
                    dDATE_Value = DateSerial(CInt(sCurrentDefinition), CInt(dInvoiceDate), CInt(sParts))
                End If

                ' Field 45 is split the same way into dDate_Payment.
                sTmp = Trim$(xDelim(sImportLineBuffer, ";", 45, "", "", ""))
                sParts = Left$(sTmp, 2)
                dInvoiceDate = Mid$(sTmp, 3, 2)
                sCurrentDefinition = Mid$(sTmp, 5)
                dDate_Payment = DateSerial(CInt(sCurrentDefinition), CInt(dInvoiceDate), CInt(sParts))

                sMON_TransferCurrency = Trim$(xDelim(sImportLineBuffer, ";", 50, "", "", ""))
                sMON_InvoiceCurrency = Trim$(xDelim(sImportLineBuffer, ";", 51, "", "", ""))

                ' Exchange rates, the forward contract rate and charges are only assigned when
                ' their fields are non-empty, so an empty field keeps the member's earlier value.
                If xDelim(sImportLineBuffer, ";", 52, "", "", "") <> "" Then
                    nERA_ExchRateAgreed = xDelim(sImportLineBuffer, ";", 52, "", "", "")
                End If
                sERA_DealMadeWith = Trim$(xDelim(sImportLineBuffer, ";", 53, "", "", ""))
                sFRW_ForwardContractNo = Trim$(xDelim(sImportLineBuffer, ";", 58, "", "", ""))
                If xDelim(sImportLineBuffer, ";", 59, "", "", "") <> "" Then
                    nFRW_ForwardContractRate = Trim$(xDelim(sImportLineBuffer, ";", 59, "", "", ""))
                End If

                If xDelim(sImportLineBuffer, ";", 54, "", "", "") <> "" Then
                    nMON_AccountExchRate = xDelim(sImportLineBuffer, ";", 54, "", "", "")
                End If
                If xDelim(sImportLineBuffer, ";", 55, "", "", "") <> "" Then
                    nMON_LocalExchRate = xDelim(sImportLineBuffer, ";", 55, "", "", "")
                End If

                sREF_Bank1 = Trim$(xDelim(sImportLineBuffer, ";", 57, "", "", ""))
                sREF_Bank2 = Trim$(xDelim(sImportLineBuffer, ";", 56, "", "", ""))

                If xDelim(sImportLineBuffer, ";", 60, "", "", "") <> "" Then
                    nMON_ChargesAmount = xDelim(sImportLineBuffer, ";", 60, "", "", "")
                End If

                ' Fields 61 and 62 decide the domestic and foreign charge flags. Only "OUR", in
                ' any case, sets a flag, and any other value, including empty, clears it.
                If Trim$(xDelim(sImportLineBuffer, ";", 61, "", "", "")) = "OUR" Then
                    bMON_ChargeMeDomestic = True
                Else
                    bMON_ChargeMeDomestic = False
                End If

                If Trim$(xDelim(sImportLineBuffer, ";", 62, "", "", "")) = "OUR" Then
                    bMON_ChargeMeAbroad = True
                Else
                    bMON_ChargeMeAbroad = False
                End If

                sFormatType = "ShipNet"
                ' Field 7 is the own reference, which CheckAccountNo below also receives.
                sREF_Own = xDelim(sImportLineBuffer, ";", 7, "", "", "")

                ' Setting both flags here is what lets the account check and the invoice import
                ' below run on the first pass.
                bAccountsOK = True
                bGetNextline = True

                'Skip past the rest of the lines in this payment
                If bLastline Then
                    Do While Not oFile.AtEndOfStream

                        oFile.SkipLine()

                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            Else
                Exit Do
            End If


            If bAccountsOK Then

                If bProfileInUse Then
                    ' The result of checking I_Account and the own reference is kept in
                    ' iFilenameOut_ID. Without a profile, iFilenameOut_ID keeps its earlier value.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If


            If bGetNextline Then

                ' One Invoice is added for the payment line. Its Import reads the lines after the
                ' payment line and returns the first line it did not consume, which replaces the
                ' buffer.
                oInvoice = oInvoices.Add("")

                'Assign reference to objects file and profile to the class
                '---------------------------------------------------------
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bFirstInvoice = True

            End If


            '20.04.2017 - Perhaps there is no more lines to read ?
            If oFile.AtEndOfStream Then
                ' At the end of the stream with an empty buffer there is nothing left to parse, so
                ' the loop stops here rather than on the next pass.
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        ' This runs after the invoice is attached, so it works on the invoices imported above.
        AddInvoiceAmountOnPayment()

        ' The returned buffer is the line Invoice.Import stopped at.
        ReadShipNet = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one '#'-separated CitiDirect US flat-file record. Only the Book and Funds Transfer
    ''' pre-format method fills payment fields, but every call adds one invoice and returns the line
    ''' that Invoice.Import leaves in the buffer.
    ''' </summary>
    Private Function ReadCitiDirectUSFlatFile() As String
        Dim bAccountsOK As Boolean
        Dim bInvoiceOK As Boolean
        Dim oInvoice As Invoice
        Dim sTmp As String
        Dim sParts As String
        Dim dInvoiceDate As String
        Dim sCurrentDefinition As String
        Dim sAccount As String
        Dim sName As String

        bInvoiceOK = False

        Select Case ePaymentMethod

            Case BabelFiles.PaymentMethod.Book_and_Funds_Transfer_PreFormat

                ' Field 4 is the value date as YYYYMMDD, the reverse of the ShipNet order. For
                ' example, "20170315" gives year 2017 from Left 4, month 03 from Mid 5,2 and day
                ' 15 from Right 2, so DateSerial(2017, 3, 15). A blank field leaves dDATE_Value
                ' unchanged.
                sTmp = xDelim(sImportLineBuffer, "#", 4, "", "", "")
                If sTmp <> "" Then
                    sParts = Right$(sTmp, 2)
                    dInvoiceDate = Mid$(sTmp, 5, 2)
                    sCurrentDefinition = Left$(sTmp, 4)
                    dDATE_Value = DateSerial(CInt(sCurrentDefinition), CInt(dInvoiceDate), CInt(sParts))
                End If

                ' Only "Y" in field 5, in any case, sets priority, and any other value clears it.
                If xDelim(sImportLineBuffer, "#", 5, "", "", "") = "Y" Then bPriority = True Else bPriority = False
                sAccount = xDelim(sImportLineBuffer, "#", 6, "", "", "")
                sName = xDelim(sImportLineBuffer, "#", 7, "", "", "")
                ' Field 10 is turned into the invoice amount by ConvertToAmount, and the
                ' transferred amount is set equal to it.
                nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, "#", 10, "", "", ""), "", ",.", False, False)
                nMON_TransferredAmount = nMON_InvoiceAmount

                sREF_Own = xDelim(sImportLineBuffer, "#", 25, "", "", "")

                ' Every record of this method gets pay type D, fixed pay code 150 and status 00.
                sPayType = "D"
                sPayCode = "150"

                sStatusCode = "00"

        End Select


        'We optimistically add an invoice, hope for the best, but ......
        If bAccountsOK Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' The invoice is added whatever the payment method is.
        oInvoice = oInvoices.Add("")

        'Assign reference to objects file and profile to the class
        '-----------------------------------
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        ' The payment's amounts are copied into the invoice before Import runs, so the invoice
        ' starts with the same invoice and transferred amounts as the payment.
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
        sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

        bInvoiceOK = True

        ' This check runs whether or not a profile is in use, and its result overwrites
        ' iFilenameOut_ID.
        iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)

        ReadCitiDirectUSFlatFile = sImportLineBuffer

    End Function
End Class
