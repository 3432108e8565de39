Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Xml.Schema
Imports valdeNia.BabelFiles

Partial Public Class Payment

#Region "Local variables used by class"

	' Fields only used for spesifiv formattypes
    ' XNET 03.09.2012
    ' XNET 06.09.2012
    ' XNET 07.09.2012 - Added payment related fields
    ' XokNET Moved the following fields from Invoice-class because they are ment to be a part of payment-class
    ' XNET 23.06.2011 - New variable for different types of payments in DnBNOR TBI

    ' New variables, 21 jan 2010
    ' New variables, 03 oct 2011
	' A variable to store CountryCode for Bank
	' New 03.02.2012
    ' New 21.02.2012
    ' XNET 11.02.2014
    ' XNET 28.11.2012
    ' If several profiles, these variables are needed (yes, I know, it's ugly!)
    ' XokNET 17.10.2013 - added next line
#End Region

    Private Function ReadDnBNOR_US_Penta() As String

        ' Added 14.09.2017 - For ZenmeTro US SWIFT in PENTA
        ' Codes:
        '-----------------
        'A	150	Domestic ACH Payments
        'C	160	Domestic Specialized Payments/Checks
        'I	403	International Payment
        'L	150	Canadian ACH Payments
        'W	160	Domestic Wire Payment
        'H -> 406
        'D -> Sterling Payment (MelvenixSage UK ?)
        'F	Swift(MT 103) Payment (150 or 151)

        ' Create 1 payment from 1 Cargo-record
        '---------------------------

        ' local variabler
        Dim sTmpAccountno1 As String
        Dim bx As Boolean
        Dim bFirstPaymentOfFile As Boolean
        Dim oInvoice As Invoice
        Dim bNewPayment As Boolean
        Dim bNewInvoice As Boolean
        Dim oFreeText As FreeText

        ' Going from containing payments and invoices
        ' to containing only invoices
        bx = False
        bFirstPaymentOfFile = True

        ' Each call handles exactly one line: an invoice is always added on the first pass and bx
        ' then ends the loop on the second.
        Do While True
            bNewPayment = False
            bNewInvoice = False

            If bx Then
                Exit Do
            End If

            ' The one-letter record type in column 1 decides pay code, pay type and TBI type, and
            ' for some types the country and branch type.
            sTmpAccountno1 = Left$(sImportLineBuffer, 1)

            Select Case sTmpAccountno1

                Case "A" '   -ACH -> Brukes ikke for ZenmeTro US SWIFT Payment in PENTA - men for MelvenixBroadVision ?
                    sPayCode = "150"
                    sPayType = "D"
                    sDnBNORTBIPayType = "ACH"
                    sE_CountryCode = "US"
                    eBANK_BranchType = BabelFiles.BankBranchType.US_ABA

                Case "C" '   -Check Brukes ikke for ZenmeTro US SWIFT Payment in PENTA
                    sE_Account = "CHEQUE"
                    sPayCode = "160"
                    sPayType = "D"
                    sDnBNORTBIPayType = "GEN"
                    sE_CountryCode = "US"
                    sBANK_SWIFTCode = "IRVTUS3N"
                    eBANK_BranchType = BabelFiles.BankBranchType.SWIFT

                Case "W"    ' wire payment
                    ' 150 stays: the writers send pay code 160 as a cheque (PAYMUL PAI 23 for pay type I)
                    sPayCode = "150"
                    sPayType = "I"
                    sDnBNORTBIPayType = "GEN"

                Case "I" ' International payment
                    sPayCode = "403"
                    sPayType = "D"
                    sDnBNORTBIPayType = "GEN"
                    sE_CountryCode = "US"

                Case "L" '   -Interline payment
                    sPayCode = "150"
                    sPayType = "D"
                    sDnBNORTBIPayType = "ACH"
                    sE_CountryCode = "CA"

                Case "H" ' Not in use yet
                ' VB cases do not fall through, so "H" and "D" lines set no pay code, pay type or
                ' TBI type here and keep whatever values those fields already hold.
                Case "D" ' Also called "Sterling payment"
                Case "F" ' Present in TBI GML
                    sPayCode = "150"
                    sPayType = "I"
                    sDnBNORTBIPayType = "GEN"

                Case Else

            End Select

            sI_Account = oCargo.I_Account
            ' Fixed layout: column 1 is the record type, 2-4 the currency, 5-19 the amount with
            ' "." as decimal sign, and 20-25 the payment date as YYMMDD.
            sMON_InvoiceCurrency = Mid(sImportLineBuffer, 2, 3)
            sMON_TransferCurrency = sMON_InvoiceCurrency
            ' XNET 18.02.2014 - allowed either "," or "." as decimal sign. Amount now also a part of the Payment-object
            nMON_InvoiceAmount = ConvertToAmount(Mid(sImportLineBuffer, 5, 15), "", ".", True, False)
            nMON_TransferredAmount = nMON_InvoiceAmount
            ' The century is always taken as 20, so "170914" gives 14 Sep 2017. A non-numeric or
            ' impossible date makes CInt or DateSerial throw.
            Me.dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 20, 2)), CInt(Mid(sImportLineBuffer, 22, 2)), CInt(Mid(sImportLineBuffer, 24, 2)))
            ' For ACH only 22 name characters are used, otherwise 35.
            If sDnBNORTBIPayType = "ACH" Then
                sE_Name = Trim(Mid(sImportLineBuffer, 26, 22))
            Else
                sE_Name = Trim(Mid(sImportLineBuffer, 26, 35))
            End If
            sE_Adr1 = Trim(Mid(sImportLineBuffer, 61, 35))
            sE_Adr2 = Trim(Mid(sImportLineBuffer, 96, 35))
            sE_Adr3 = Trim(Mid(sImportLineBuffer, 131, 35))
            ' Cheques keep the "CHEQUE" marker set for type "C", so account, country and
            ' beneficiary bank routing are not read for them.
            If sE_Account <> "CHEQUE" Then
                sE_Account = Trim(Mid(sImportLineBuffer, 166, 35))
                ' Changed 27.10.2017 - Changed from ITEC to IBAN.
                sE_CountryCode = Mid(sImportLineBuffer, 201, 2)
                ' The single character in column 203 is appended to the account from columns
                ' 166-200.
                sE_Account = sE_Account & Trim(Mid(sImportLineBuffer, 203, 1))
            End If
            sE_AccountSuffix = Mid(sImportLineBuffer, 204, 3)
            ' A blank ACH class code in columns 204-206 defaults to "CCD".
            If sDnBNORTBIPayType = "ACH" And EmptyString(sE_AccountSuffix) Then
                sE_AccountSuffix = "CCD"
            End If
            sBANK_Name = Trim(Mid(sImportLineBuffer, 207, 35))
            sBANK_Adr1 = Trim(Mid(sImportLineBuffer, 242, 35))
            sBANK_Adr2 = Trim(Mid(sImportLineBuffer, 277, 35))
            sBANK_Adr3 = Trim(Mid(sImportLineBuffer, 312, 35))
            If sE_Account <> "CHEQUE" Then
                sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 347, 34))

                ' Changed 11.02.2014 - do more logic, in case of branchnumber that looks like a SWIFT-code:
                If Len(sBANK_BranchNo) = 9 Then
                    eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                Else
                    sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 347, 34))
                    sBANK_BranchNo = ""
                    If Len(sBANK_SWIFTCode) > 6 Then
                        eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                    Else
                        eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
                    End If
                End If
                sBANK_CountryCode = Mid(sImportLineBuffer, 381, 2)
            End If

            sBANK_NameAddressCorrBank1 = Trim(Mid(sImportLineBuffer, 383, 35))
            sBANK_NameAddressCorrBank2 = Trim(Mid(sImportLineBuffer, 418, 35))
            sBANK_NameAddressCorrBank3 = Trim(Mid(sImportLineBuffer, 453, 35))
            sBANK_NameAddressCorrBank4 = Trim(Mid(sImportLineBuffer, 488, 35))
            sBANK_SWIFTCodeCorrBank = Trim(Mid(sImportLineBuffer, 523, 34))
            ' A correspondent code that is 9 characters long and numeric is a Fedwire routing
            ' number, so it is stored as the branch number. Any other non-blank value is SWIFT. A
            ' blank leaves the branch type unchanged.
            If Len(sBANK_SWIFTCodeCorrBank) = 9 And IsNumeric(sBANK_SWIFTCodeCorrBank) Then
                sBANK_BranchNoCorrBank = Trim(Mid(sImportLineBuffer, 523, 34))
                eBANK_BranchTypeCorrBank = BankBranchType.Fedwire
            ElseIf Not EmptyString(sBANK_SWIFTCodeCorrBank) Then
                eBANK_BranchTypeCorrBank = BankBranchType.SWIFT
            End If

            bNewPayment = True
            bNewInvoice = False

            If bFirstPaymentOfFile Then

                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

                bFirstPaymentOfFile = False

            End If

            ' add an invoice;
            If bNewPayment Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.VB_Profile = oProfile
                ' Import consumes the current line and returns the next one, which this function
                ' passes back to the caller.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bx = True
            End If

        Loop

        ' Called after the invoice is added, so its amount is included.
        AddInvoiceAmountOnPayment()

        ReadDnBNOR_US_Penta = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one 100-character record from the cargo text. Columns are sort code 1-6, account 7-14,
    ''' own account 24-31, reference 65-82 and name 83-100.
    ''' </summary>
    Private Function Read_MelveNix_UK_Sage() As String

        ' local variabler
        Dim bNewInvoice As Boolean
        Dim oInvoice As Invoice
        Dim bNewPayment As Boolean
        Dim bx As Boolean
        Dim bImported As Boolean
        Dim bReadLine As Boolean

        bImported = False

        Do While True

            bNewInvoice = False

            sPayType = "D"

            sE_Name = Trim$(Mid$(sImportLineBuffer, 83, 18))

            bReadLine = True
            bNewInvoice = False

            sI_Account = Trim$(Mid$(sImportLineBuffer, 24, 8))
            sFormatType = "MelveNix_UK_Sage"

            ' Always domestic payments

            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
            sBANK_BranchNo = Mid$(sImportLineBuffer, 1, 6)
            sE_Account = Mid$(sImportLineBuffer, 7, 8)

            sREF_Own = Trim$(Mid$(sImportLineBuffer, 65, 18))


            ' This layout has no date field, so the payment date comes from the cargo.
            Me.dDate_Payment = StringToDate(oCargo.DATE_Payment)
            ' UK sort-code transfers only, so currency and both countries are fixed.
            sMON_InvoiceCurrency = "GBP"
            sI_CountryCode = "GB"
            sE_CountryCode = "GB"

            bNewPayment = True
            bNewInvoice = True

            If bx Then
                Do Until oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop
                sImportLineBuffer = "ERROR"
                Exit Do
            End If

            If bNewPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' add an invoice;
            If bNewInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bImported = True
                bReadLine = True
            End If

            If bReadLine Then
                ' The cargo text holds the records back to back, 100 characters each. The next
                ' record is taken from the front, and the consumed part is cut off only when the
                ' record is not the contra record.
                sImportLineBuffer = Left$(oCargo.ImportedLines.Item(1).Text, 100)
                ' A reference starting with "CONTRA" marks the balancing record that closes the
                ' batch. Returning "EOF" stops the caller without importing it as a payment.
                If Mid$(sImportLineBuffer, 65, 10) = "CONTRA    " Then
                    sImportLineBuffer = "EOF"
                Else
                    oCargo.ImportedLines.Item(1).Text = Mid$(oCargo.ImportedLines(1).Text, 101)
                End If

                Exit Do
            End If

        Loop

        AddInvoiceAmountOnPayment()

        Read_MelveNix_UK_Sage = sImportLineBuffer

    End Function

End Class
