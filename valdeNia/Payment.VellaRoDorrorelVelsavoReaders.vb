' Three routines read one payment from the current line in sImportLineBuffer, each for a different
' delimited layout, and fill this Payment's fields from numbered columns. Each then creates one
' Invoice through oInvoices.Add, links it to the file, profile and import format, and hands it the
' same buffer through Import. The Import result replaces the buffer and is returned. Every path
' through each Do loop reaches Exit Do on its first pass, so a call handles exactly one payment
' and one invoice. Option Compare Text makes string equality tests such as the "Salary" checks
' case-insensitive.
Option Compare Text
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess


Partial Public Class Payment

	' InvoiceProperties

	'Payment

	'General properties

#Region "Singapore formats"

    ''' <summary>
    ''' Reads a tab-separated line (sSepSign). Column 19 decides the payment type: a non-empty
    ''' column 19 is domestic and is also stored as the country code. An empty column 19 is
    ''' international.
    ''' </summary>
    Private Function ReadVellaRo() As String
        Dim sTemp As String
        Dim bx_Payment As Boolean
        Dim oInvoice As Invoice
        Dim bExportoInvoice As Boolean
        Dim bExportoPayment As Boolean
        Dim bTreatAsSpecial As Boolean = False
        Dim sSepSign As String = vbTab
        bx_Payment = False
        bTreatAsSpecial = False
        Do

            bExportoInvoice = False
            bExportoPayment = False

            If bx_Payment = False Then

                'Header
                sTemp = xDelim(sImportLineBuffer, sSepSign, 1, "", "", "")
                ' Column 1 is read as day, month and year digits. A seven-character value has lost
                ' the leading zero of a one-digit day, so a zero is added to give eight
                ' characters. Left 2, Mid 3 for 2 and Right 4 then pick day, month and year.
                ' Non-numeric parts fail when DateSerial converts them to Integer.
                If Len(sTemp) = 7 Then
                    sTemp = "0" & sTemp
                End If
                dDate_Payment = DateSerial(Right(sTemp, 4), Mid(sTemp, 3, 2), Left(sTemp, 2))
                sFormatType = "VellaRo"

                sI_Account = xDelim(sImportLineBuffer, sSepSign, 2, "", "", "")
                sI_Name = "Example Company"
                ' Column 4 sets both the transfer and the invoice currency, while the account
                ' currency is fixed at SGD.
                sMON_TransferCurrency = xDelim(sImportLineBuffer, sSepSign, 4, "", "", "")
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, sSepSign, 4, "", "", "")
                sMON_AccountCurrency = "SGD"

                sE_Name = xDelim(sImportLineBuffer, sSepSign, 5, "", "", "")
                sE_Account = Replace(xDelim(sImportLineBuffer, sSepSign, 6, "", "", ""), "-", "")
                ' With no receiver account after dashes are removed, the payment becomes a cheque
                ' with pay code 160 sent to the receiver.
                If Len(Trim(sE_Account)) = 0 Then
                    sPayCode = "160"
                    eCheque = BabelFiles.ChequeType.SendToReceiver
                End If
                sBANK_Name = xDelim(sImportLineBuffer, sSepSign, 7, "", "", "")

                If Not EmptyString(xDelim(sImportLineBuffer, sSepSign, 19, "", "", "")) Then 'Domestic
                    sPayType = "D"
                    ' A numeric column 8 is a bank code that is joined to the branch code in
                    ' column 9, for example "7171" & "001" giving "7171001" with MEPS routing. Any
                    ' other value in column 8 is taken as a SWIFT code.
                    If IsNumeric(xDelim(sImportLineBuffer, sSepSign, 8, "", "", "")) Then
                        sBANK_BranchNo = xDelim(sImportLineBuffer, sSepSign, 8, "", "", "") & xDelim(sImportLineBuffer, sSepSign, 9, "", "", "")
                        eBANK_BranchType = BankBranchType.MEPS
                    Else
                        sBANK_SWIFTCode = Trim(xDelim(sImportLineBuffer, sSepSign, 8, "", "", "")) ' for Deutsche Bank Sing.
                        eBANK_BranchType = BankBranchType.SWIFT
                    End If
                    sREF_Own = xDelim(sImportLineBuffer, sSepSign, 11, "", "", "")

                    sE_Adr1 = xDelim(sImportLineBuffer, sSepSign, 15, "", "", "")
                    sE_Adr2 = xDelim(sImportLineBuffer, sSepSign, 16, "", "", "")
                    sE_City = xDelim(sImportLineBuffer, sSepSign, 17, "", "", "")
                    sE_Zip = xDelim(sImportLineBuffer, sSepSign, 18, "", "", "")
                    sE_CountryCode = xDelim(sImportLineBuffer, sSepSign, 19, "", "", "")

                Else 								'International
                    sPayType = "I"

                    ' Column 8 holds the whole bank address, split into 30-character lines. A
                    ' 75-character value gives Adr1 = 1–30, Adr2 = 31–60 and Adr3 = 61–75.
                    ' Characters past position 90 are dropped.
                    sTemp = xDelim(sImportLineBuffer, sSepSign, 8, "", "", "")
                    sBANK_Adr1 = Left(sTemp, 30)
                    If Len(sTemp) > 30 Then
                        sBANK_Adr2 = Mid(sTemp, 31, 30)
                    End If
                    If Len(sTemp) > 60 Then
                        sBANK_Adr3 = Mid(sTemp, 61, 30)
                    End If
                    sBANK_SWIFTCode = xDelim(sImportLineBuffer, sSepSign, 10, "", "", "")
                    ' A missing SWIFT code in column 10 is replaced by the fixed placeholder so
                    ' the field is never empty.
                    If EmptyString(sBANK_SWIFTCode) Then
                        sBANK_SWIFTCode = "XXXXSGXX"
                    End If
                    sREF_Own = xDelim(sImportLineBuffer, sSepSign, 12, "", "", "")

                    ' A "Salary" value in column 11 sets both charge flags, so all charges fall on
                    ' the payer.
                    If xDelim(sImportLineBuffer, sSepSign, 11, "", "", "") = "Salary" Then
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True
                    End If
                    sE_Adr1 = xDelim(sImportLineBuffer, sSepSign, 14, "", "", "")
                    sE_Adr2 = xDelim(sImportLineBuffer, sSepSign, 15, "", "", "")
                    sE_Adr3 = xDelim(sImportLineBuffer, sSepSign, 16, "", "", "")
                    sE_Zip = xDelim(sImportLineBuffer, sSepSign, 17, "", "", "")
                    ' A zip longer than 9 characters first loses dashes and spaces and is cut to 9
                    ' only if it is still too long. For example, "123-456 7890" (12) becomes
                    ' "1234567890" (10), which becomes "123456789".
                    If Len(sE_Zip) > 9 Then
                        sE_Zip = Replace(Replace(sE_Zip, "-", ""), " ", "")
                    End If
                    If Len(sE_Zip) > 9 Then
                        sE_Zip = Left(sE_Zip, 9)
                    End If
                    sE_CountryCode = xDelim(sImportLineBuffer, sSepSign, 18, "", "", "")
                    ' Address lines are moved up to close gaps. If Adr1 is empty, Adr2 moves into
                    ' it, and if Adr2 is empty too, Adr3 moves up first. With all three empty,
                    ' every line stays empty.
                    If EmptyString(sE_Adr1) Then
                        If EmptyString(sE_Adr2) Then
                            sE_Adr2 = sE_Adr3
                            sE_Adr3 = ""
                        End If
                        sE_Adr1 = sE_Adr2
                        sE_Adr2 = ""
                    End If
                    ' The zip is also written into the first free address line, Adr2 or Adr3. When
                    ' both are filled, it is kept only in sE_Zip.
                    If EmptyString(sE_Adr2) Then
                        sE_Adr2 = sE_Zip
                    Else
                        If EmptyString(sE_Adr3) Then
                            sE_Adr3 = sE_Zip
                        End If
                    End If
                    If EmptyString(sREF_Own) Then
                        sREF_Own = "-"
                    End If
                End If

                bExportoPayment = True
                bExportoInvoice = True

                If bTreatAsSpecial Then
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                ' Line after the first payment
                If sImportLineBuffer = "" Then
                    Exit Do
                Else
                    ' Other payments
                    bExportoInvoice = True
                End If
            End If


            If bExportoInvoice Then

                'Try to set a predefined account
                If bExportoPayment Then
                    ' When a profile is active, the debit account and own reference select the
                    ' output file ID through CheckAccountNo. This runs before the invoice is
                    ' created.
                    If bProfileInUse Then
                        iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    End If
                End If

                'Invoice-object
                oInvoice = oInvoices.Add("")
                ' The invoice must know its file, profile and format before Import runs, because
                ' Import parses the buffer on its own.
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' Import receives the same line that the header was read from. Its return value
                ' replaces the buffer and becomes this routine's result.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bx_Payment = True

            End If
            ' This unconditional exit limits the loop to one pass.
            Exit Do
        Loop


        ' Runs after the invoice is added, so it acts on this payment's newly created invoice.
        AddInvoiceAmountOnPayment()
        ReadVellaRo = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Comma-separated form of the same layout as ReadVellaRo. Domestic lines keep only the bank
    ''' and branch numbers, and international lines keep one bank address line.
    ''' </summary>
    Private Function ReadDorrorelSingapore() As String
        Dim sTemp As String
        Dim bx_Payment As Boolean
        Dim oInvoice As Invoice
        Dim bExportoInvoice As Boolean
        Dim bExportoPayment As Boolean
        Dim bTreatAsSpecial As Boolean = False

        bx_Payment = False
        bTreatAsSpecial = False
        Do

            bExportoInvoice = False
            bExportoPayment = False

            If bx_Payment = False Then

                'Header
                sTemp = xDelim(sImportLineBuffer, ",", 1, "", "", "")
                If Len(sTemp) = 7 Then
                    sTemp = "0" & sTemp
                End If
                dDate_Payment = DateSerial(Right(sTemp, 4), Mid(sTemp, 3, 2), Left(sTemp, 2))
                sFormatType = "DorrorelSingapore"

                sI_Account = xDelim(sImportLineBuffer, ",", 2, "", "", "")
                sMON_TransferCurrency = xDelim(sImportLineBuffer, ",", 4, "", "", "")
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ",", 4, "", "", "")
                sMON_AccountCurrency = "SGD"
                sE_Name = xDelim(sImportLineBuffer, ",", 5, "", "", "")
                sE_Account = Replace(xDelim(sImportLineBuffer, ",", 6, "", "", ""), "-", "")
                If Len(Trim(sE_Account)) = 0 Then
                    sPayCode = "160"
                    eCheque = BabelFiles.ChequeType.SendToReceiver
                End If
                sBANK_Name = xDelim(sImportLineBuffer, ",", 7, "", "", "")
                ' In this layout an empty column 13 marks a domestic payment. The reverse holds in
                ' ReadVellaRo, which tests column 19.
                If EmptyString(xDelim(sImportLineBuffer, ",", 13, "", "", "")) Then 'Domestic
                    sPayType = "D"
                    ' Columns 8 and 9 are always joined as bank and branch number with MEPS
                    ' routing. Unlike ReadVellaRo, there is no numeric test and no SWIFT choice
                    ' here.
                    sBANK_BranchNo = xDelim(sImportLineBuffer, ",", 8, "", "", "") & xDelim(sImportLineBuffer, ",", 9, "", "", "")
                    eBANK_BranchType = BankBranchType.MEPS
                    sREF_Own = xDelim(sImportLineBuffer, ",", 11, "", "", "")
                Else
                    sPayType = "I"

                    ' Column 8 goes into one address line unchanged, with no 30-character split.
                    sBANK_Adr1 = xDelim(sImportLineBuffer, ",", 8, "", "", "")
                    sBANK_SWIFTCode = xDelim(sImportLineBuffer, ",", 10, "", "", "")
                    If EmptyString(sBANK_SWIFTCode) Then
                        sBANK_SWIFTCode = "XXXXSGXX"
                    End If
                    sREF_Own = xDelim(sImportLineBuffer, ",", 12, "", "", "")

                    If xDelim(sImportLineBuffer, ",", 11, "", "", "") = "Salary" Then
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True
                    End If
                End If

                ' The "-" default for an empty own reference covers both domestic and
                ' international lines here. ReadVellaRo applies it only to international lines.
                If EmptyString(sREF_Own) Then
                    sREF_Own = "-"
                End If
                bExportoPayment = True
                bExportoInvoice = True

                If bTreatAsSpecial Then
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                ' Line after the first payment
                If sImportLineBuffer = "" Then
                    Exit Do
                Else
                    ' Other payments
                    bExportoInvoice = True
                End If

            End If

            If bExportoInvoice Then

                'Try to set a predefined account
                If bExportoPayment Then
                    If bProfileInUse Then
                        iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    End If
                End If

                'Invoice-object
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' As in ReadVellaRo, the returned buffer from Import is this routine's result.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bx_Payment = True

            End If
            Exit Do
        Loop


        AddInvoiceAmountOnPayment()
        ReadDorrorelSingapore = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads a comma-separated line whose fields may be wrapped in double quotes. The payment date
    ''' is the current time and the debit account comes from oCargo. Currencies are fixed at USD
    ''' with an SGD account, every payment is international, and the own reference is always
    ''' "Salary".
    ''' </summary>
    Private Function ReadVelsavo() As String
        Dim bx_Payment As Boolean
        Dim oInvoice As Invoice
        Dim bExportoInvoice As Boolean
        Dim bExportoPayment As Boolean
        Dim bTreatAsSpecial As Boolean = False
        bx_Payment = False
        bTreatAsSpecial = False
        Do

            bExportoInvoice = False
            bExportoPayment = False

            If bx_Payment = False Then

                dDate_Payment = Now
                sFormatType = "Velsavo"
                sI_Account = oCargo.I_Account
                sMON_TransferCurrency = "USD"
                sMON_InvoiceCurrency = "USD"
                sMON_AccountCurrency = "SGD"
                sE_Name = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                ' Dashes and dots are removed before the "A/c No" label is stripped. For example,
                ' "A/c No 123-456.7" becomes "A/c No 1234567", which becomes "1234567".
                sE_Account = Replace(Replace(xDelim(sImportLineBuffer, ",", 6, """", "", ""), "-", ""), ".", "")
                sE_Account = Trim(Replace(sE_Account, "A/c No", ""))
                If Len(Trim(sE_Account)) = 0 Then
                    sPayCode = "160"
                    eCheque = BabelFiles.ChequeType.SendToReceiver
                End If
                sBANK_Name = xDelim(sImportLineBuffer, ",", 8, """", "", "")
                ' Columns 10 and 12 are stored as bank address lines, and the SWIFT fallback below
                ' reads them again.
                sBANK_Adr1 = xDelim(sImportLineBuffer, ",", 10, """", "", "")
                sBANK_Adr2 = xDelim(sImportLineBuffer, ",", 12, """", "", "")
                ' The SWIFT code is searched for in column 14, then 12, then 10, with each value
                ' uppercased and its "SWIFT CODE:" label removed. The placeholder is used only
                ' when all three are empty.
                sBANK_SWIFTCode = Trim(Replace(Replace(Trim(UCase(xDelim(sImportLineBuffer, ",", 14, """", "", ""))), "SWIFT CODE:", ""), "SWIFT CODE :", ""))
                If EmptyString(sBANK_SWIFTCode) Then
                    sBANK_SWIFTCode = Trim(Replace(UCase(Trim(xDelim(sImportLineBuffer, ",", 12, """", "", ""))), "SWIFT CODE:", ""))
                    ' Column 12 is rejected if it still contains "SWIFT CODE" after stripping, for
                    ' example when a space stands before the colon, because only "SWIFT CODE:" is
                    ' removed at this step.
                    If EmptyString(sBANK_SWIFTCode) Or InStr(UCase(sBANK_SWIFTCode), "SWIFT CODE") Then
                        sBANK_SWIFTCode = Trim(Replace(Replace(UCase(Trim(xDelim(sImportLineBuffer, ",", 10, """", "", ""))), "SWIFT CODE:", ""), "SWIFT CODE :", ""))
                        If EmptyString(sBANK_SWIFTCode) Then
                            sBANK_SWIFTCode = "XXXXSGXX"
                        End If
                    End If
                End If
                sPayType = "I"

                sREF_Own = "Salary"
                bExportoPayment = True
                bExportoInvoice = True

                ' The first-pass flag is set here, before the invoice is created, and set again
                ' after Import.
                bx_Payment = True

            End If

            If bExportoInvoice Then

                'Try to set a predefined account
                If bExportoPayment Then
                    If bProfileInUse Then
                        iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                    End If
                End If

                'Invoice-object
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' The invoice reads the same quoted line, and its returned buffer is passed back
                ' to the caller.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bx_Payment = True

            End If
            Exit Do

        Loop

        AddInvoiceAmountOnPayment()
        ReadVelsavo = sImportLineBuffer

    End Function


#End Region

End Class
