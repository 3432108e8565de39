' Each call turns the current import record into this Payment's fields, adds one Invoice to
' oInvoices, reads the next record and returns it. Two of the readers split a semicolon-separated
' line by position. The third pulls named fields through oMapping and can read its rows from an
' Excel sheet. All three share sImportLineBuffer: they use it, overwrite it with the following
' record, and return that so the caller can hand it to the next call. Option Compare Text makes
' the "null" checks and other string comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports DGVPrinterHelper
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Payment

#Region "New function Read SG-formats, for imports, reading new records"

    ''' <summary>
    ''' Reads one balance record from the current line into the Payment fields by field position,
    ''' adds an invoice with the customer number and two of the amounts, then returns the next line
    ''' read from oFile.
    ''' </summary>
    Private Function ReadQuaneRia_SaldoAq() As String
        Dim bReadOK As Boolean
        Dim bLegalLine As Boolean
        Dim bCreatePayment As Boolean = False
        Dim bCreateInvoice As Boolean
        Dim bFirstRecord As Boolean = True
        Dim sCustomerNo As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext

        ' The body always reaches Exit Do, so this loop runs exactly once per call and only serves
        ' as a block.
        Do While True
            bReadOK = False
            bCreateInvoice = False

            bLegalLine = True
            ' Items in SG_Finans linestructure is separated by ";"
            ' Set fixed values
            sPayCode = "720" ' BankgiroMedJournalnr
            ' The client number joins fields 1 and 2, so a line starting "A;B;" gives "A_B". Field
            ' 2 is also reused as the voucher type.
            sVB_ClientNo = xDelim(sImportLineBuffer, ";", 1) & "_" & xDelim(sImportLineBuffer, ";", 2)
            ' Disse er 160 + 60, men vi bygger alt + 60
            sI_Account = sVB_ClientNo  'From the clientno which come from bank

            sVoucherType = xDelim(sImportLineBuffer, ";", 2)
            sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 3)

            ' Fikset 15.02.2006 - nytt spes på disketten. Dette er EMAIL!
            sNOTI_NotificationType = "EMAIL"
            iNOTI_NotificationParty = valdeNia.BabelFiles.NotificationParty.I_Debitor '4
            sNOTI_NotificationAttention = xDelim(sImportLineBuffer, ";", 4)

            sCustomerNo = xDelim(sImportLineBuffer, ";", 6)
            sE_Name = xDelim(sImportLineBuffer, ";", 7)

            ' 02.04.2019 added If... / Else
            If xDelim(sImportLineBuffer, ";", 8) = "null" Then
                ' Under Option Strict Off the number 0 is stored in this string field as "0".
                sExtraI1 = 0 'Length of file has been 0 in some cases
            Else
                sExtraI1 = xDelim(sImportLineBuffer, ";", 8)
            End If

            ' 02.04.2019 added If... / Else
            If xDelim(sImportLineBuffer, ";", 9) = "null" Then
                nMON_InvoiceAmount = 0
            Else
                ' Dots are removed and the result is divided by 100, so the text must carry
                ' exactly two decimals: "1.234.50" becomes 123450 and then 1234.5, while "12.5"
                ' would become 1.25. Val stops at the first character it cannot read, so "12,50"
                ' gives 12 before the division and 0.12 after it.
                nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 9), ".", "")) / 100
            End If
            ' 02.04.2019 added If... / Else
            If xDelim(sImportLineBuffer, ";", 11) = "null" Then
                nMON_TransferredAmount = 0
            Else
                nMON_TransferredAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 11), ".", "")) / 100
            End If
            ' The same null-or-amount pattern repeats for the odd fields 13 to 21. The even fields
            ' between them are not read here.
            If xDelim(sImportLineBuffer, ";", 13) = "null" Then
                nMON_AccountAmount = 0
            Else
                nMON_AccountAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 13), ".", "")) / 100
            End If
            If xDelim(sImportLineBuffer, ";", 15) = "null" Then
                nMON_LocalAmount = 0
            Else
                nMON_LocalAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 15), ".", "")) / 100
            End If
            If xDelim(sImportLineBuffer, ";", 17) = "null" Then
                nMON_EuroAmount = 0
            Else
                nMON_EuroAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 17), ".", "")) / 100
            End If
            If xDelim(sImportLineBuffer, ";", 19) = "null" Then
                nMON_ChargesAmount = 0
            Else
                nMON_ChargesAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 19), ".", "")) / 100
            End If
            If xDelim(sImportLineBuffer, ";", 21) = "null" Then
                nMON_OriginallyPaidAmount = 0 'We will find out later
            Else
                nMON_OriginallyPaidAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 21), ".", "")) / 100
            End If

            If xDelim(sImportLineBuffer, ";", 23) = "null" Then
                sExtraI2 = 0
            Else
                sExtraI2 = xDelim(sImportLineBuffer, ";", 23) 'Period
            End If
            ' Field 26 has no null check, so a literal "null" is stored unchanged.
            sExtraI3 = xDelim(sImportLineBuffer, ";", 26) '100 for case 20 for debit at the bank

            If xDelim(sImportLineBuffer, ";", 27) = "null" Then
                sExtraD1 = 0 'Length of file has been 0 in some cases
            Else
                sExtraD1 = xDelim(sImportLineBuffer, ";", 27) 'date
            End If

            '20.07.2011
            If xDelim(sImportLineBuffer, ";", 28) = "null" Then
                sExtraD2 = 0
            Else
                sExtraD2 = xDelim(sImportLineBuffer, ";", 28) 'date
            End If

            sExtraD3 = PadRight(xDelim(sImportLineBuffer, ";", 29), 3, " ") 'Interesttype

            ' Payment and value dates are not taken from the line. Both are set to the run date as
            ' an eight-digit year-month-day string.
            DATE_Payment = VB6.Format(Date.Today, "YYYYMMDD")
            DATE_Value = VB6.Format(Date.Today, "YYYYMMDD")

            sStatusCode = "02"

            bLegalLine = True
            bReadOK = True  'This is not used !

            If bLegalLine Then
                If bProfileInUse Then
                    ' Only when a profile is in use, the output file id is looked up from
                    ' I_Account and sREF_Own. This reader does not assign sREF_Own, so the field
                    ' keeps whatever value it already had.
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile)
                End If
            End If

            bCreateInvoice = True

            If bCreateInvoice Then
                ' Exactly one invoice is added per record. Only the customer number and the
                ' invoice and transferred amounts go onto it; the other amounts stay on the
                ' Payment fields.
                oInvoice = oInvoices.Add
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.CustomerNo = sCustomerNo
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oInvoice.ImportFormat = iImportFormat
                bCreatePayment = True
                bFirstRecord = True
            End If

            ' bReadOK is always True at this point, so the next record is always read, and it
            ' becomes the return value.
            If bReadOK Then
                ' New 06.03.2018; all reading are done in ReadRecords.vb;
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
            End If
            Exit Do
        Loop

        ReadQuaneRia_SaldoAq = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one invoice-history record by field position. It has the same single-pass structure as
    ''' the balance reader, but its layout differs: it sets an invoice number, three dates with a
    ''' fixed fallback, bank and own references, and amounts without null checks.
    ''' </summary>
    Private Function ReadQuaneRia_FakturaHistorikkAq() As String
        Dim bReadOK As Boolean
        Dim bLegalLine As Boolean
        Dim bCreatePayment As Boolean = False
        Dim bCreateInvoice As Boolean
        Dim bFirstRecord As Boolean = True
        Dim sCustomerNo As String
        Dim sInvoiceNo As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext

        Do While True
            bReadOK = False
            bCreateInvoice = False

            bLegalLine = True
            ' Items in SG_Finans linestructure is separated by ";"
            ' Set fixed values
            sPayCode = "705" ' BankstrukturerteData
            ' Here the client number is field 1 alone, unlike the balance reader, which joins
            ' fields 1 and 2.
            sVB_ClientNo = xDelim(sImportLineBuffer, ";", 1)
            ' Code from the clientno which come from bank
            sI_Account = sVB_ClientNo

            sNOTI_NotificationType = "EMAIL"
            iNOTI_NotificationParty = valdeNia.BabelFiles.NotificationParty.I_Debitor '4
            sNOTI_NotificationAttention = xDelim(sImportLineBuffer, ";", 2)

            sCustomerNo = xDelim(sImportLineBuffer, ";", 3)
            sE_Name = Trim(xDelim(sImportLineBuffer, ";", 4))

            sInvoiceNo = xDelim(sImportLineBuffer, ";", 5)

            sExtraD1 = xDelim(sImportLineBuffer, ";", 6) 'FILKOBNr

            ' An empty or null date field falls back to the fixed string "19900101", so each date
            ' field always gets a value.
            If EmptyOrNullString(xDelim(sImportLineBuffer, ";", 7)) = False Then
                dDate_Payment = StringToDate(xDelim(sImportLineBuffer, ";", 7))
            Else
                dDate_Payment = StringToDate("19900101")
            End If

            If EmptyOrNullString(xDelim(sImportLineBuffer, ";", 8)) = False Then
                dDATE_Value = StringToDate(xDelim(sImportLineBuffer, ";", 8))
            Else
                dDATE_Value = StringToDate("19900101")
            End If

            If EmptyOrNullString(xDelim(sImportLineBuffer, ";", 9)) = False Then
                dERA_Date = StringToDate(xDelim(sImportLineBuffer, ";", 9))
            Else
                dERA_Date = StringToDate("19900101")
            End If

            ' sExtraD2 keeps the raw text rather than a converted date, and uses the same fallback
            ' string.
            If EmptyOrNullString(xDelim(sImportLineBuffer, ";", 10)) = False Then
                sExtraD2 = xDelim(sImportLineBuffer, ";", 10)
            Else
                sExtraD2 = "19900101"
            End If
            sExtraD3 = Trim(xDelim(sImportLineBuffer, ";", 11))
            sExtraD4 = Trim(xDelim(sImportLineBuffer, ";", 12))
            sExtraD5 = Trim(xDelim(sImportLineBuffer, ";", 13)) 'Markør debitor

            sREF_Bank1 = Trim(xDelim(sImportLineBuffer, ";", 14))
            sREF_Bank2 = Trim(xDelim(sImportLineBuffer, ";", 15))
            sREF_Own = Trim(xDelim(sImportLineBuffer, ";", 16))

            ' Both dots and commas are removed before Val, so "1.234,50" and "1,234.50" both
            ' become 123450 and then 1234.5. Two decimals are assumed. A "null" field gives Val 0.
            nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ";", 17), ".", ""), ",", "")) / 100
            nMON_TransferredAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ";", 18), ".", ""), ",", "")) / 100

            sStatusCode = "02"

            bLegalLine = True
            bReadOK = True  'This is not used !

            If bLegalLine Then
                If bProfileInUse Then
                    ' Unlike the balance reader, sREF_Own here comes from field 16 of the current
                    ' line.
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile)
                End If
            End If

            bCreateInvoice = True

            If bCreateInvoice Then
                oInvoice = oInvoices.Add
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.CustomerNo = sCustomerNo
                ' The invoice number is set only by this reader; the balance reader leaves it
                ' unset.
                oInvoice.InvoiceNo = sInvoiceNo
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oInvoice.ImportFormat = iImportFormat
                bCreatePayment = True
                bFirstRecord = True
            End If

            If bReadOK Then
                ' New 06.03.2018; all reading are done in ReadRecords.vb;
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
            End If
            Exit Do
        Loop

        ReadQuaneRia_FakturaHistorikkAq = sImportLineBuffer

    End Function

#End Region

#Region "New function ReadPelnoVikMapping, for output"
    ''' <summary>
    ''' Builds one outgoing payment record from named fields fetched through oMapping, not by
    ''' position. It maps the Type value to a pay type and code, adds one invoice with a freetext,
    ''' and reads the next row from the Excel sheet if one is set, otherwise from oFile.
    ''' </summary>
    Private Function ReadPelnoVikMappingOut() As String
        ' Used to create a file to export back to back in
        ' PelnoVik-mapping format
        ' Initiated to send clients invoicedata to suppliers FIK;
        '      (from PelnoVik:)  V21
        Dim bReadOK As Boolean
        Dim bLegalLine As Boolean
        Dim bCreatePayment As Boolean
        Dim bCreateInvoice As Boolean
        Dim bFirstRecord As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim lCounter As Integer

        ' For debugging
        Dim sErrString As String

        ' sErrString is updated before each step, so it always names the last step started.
        sErrString = "Initiate"

        bCreatePayment = False
        bCancel = False
        bCreateInvoice = True
        bLegalLine = True
        bReadOK = True

        sFormatType = "PelnoVik_Mapping_Out"

        ' These defaults are partly overwritten below: the mapped Currency replaces both
        ' currencies, and the mapped Type replaces sPayType.
        sPayType = "D"  'Suppliers wants invoices on supplierpayments
        sPayCode = "150"
        sMON_TransferCurrency = "NOK"
        sMON_InvoiceCurrency = "NOK"
        'SPR-5854 (116) 23.05.2019
        '10.06.2019 Debet = E_konto. Credit = I_Konto

        sErrString = "sI_Account"
        sI_Account = oMapping.GetData(sImportLineBuffer, "I_Account")
        sErrString = "sE_Account"
        sE_Account = oMapping.GetData(sImportLineBuffer, "E_Account")
        sErrString = "sE_Name"
        sE_Name = oMapping.GetData(sImportLineBuffer, "Name")
        sErrString = "sE_Adr1"
        sE_Adr1 = oMapping.GetData(sImportLineBuffer, "Adr1")
        sErrString = "sE_Adr2"
        sE_Adr2 = oMapping.GetData(sImportLineBuffer, "Adr2")
        sErrString = "sE_Zip"
        sE_Zip = oMapping.GetData(sImportLineBuffer, "Zip")
        sErrString = "sE_City"
        sE_City = oMapping.GetData(sImportLineBuffer, "City")
        sErrString = "sBANK_Swiftcode"
        sBANK_SWIFTCode = oMapping.GetData(sImportLineBuffer, "SWIFT")
        sErrString = "sBANK_BranchNo"
        sBANK_BranchNo = oMapping.GetData(sImportLineBuffer, "BranchNo")
        sErrString = "nMON_InvoiceAmount"
        ' Unlike the positional readers, the amount is not divided by 100, so "1234.50" gives
        ' 1234.5. Val stops at a comma, so "1234,50" gives 1234.
        nMON_InvoiceAmount = Val(oMapping.GetData(sImportLineBuffer, "Amount"))
        sErrString = "nMON_TransferCurrency"
        sMON_TransferCurrency = oMapping.GetData(sImportLineBuffer, "Currency")
        sErrString = "nMON_InvoiceCurrency"
        sMON_InvoiceCurrency = sMON_TransferCurrency
        sErrString = "dDate_Payment"
        ' Under Option Strict Off the mapped string is converted to a date implicitly. Text that
        ' cannot be converted raises an InvalidCastException.
        dDate_Payment = oMapping.GetData(sImportLineBuffer, "PaymentDate")
        sErrString = "sREF_Own"
        sREF_Own = oMapping.GetData(sImportLineBuffer, "OwnRef")
        sErrString = "sPayType"
        ' Whatever Type value matches none of the cases below is kept as it is, with sPayCode left
        ' at "150".
        sPayType = oMapping.GetData(sImportLineBuffer, "Type")

        ' BACS or B becomes pay type M with code 250. SALARY or S becomes S with code 203. CHAPS
        ' or C becomes D with code 150 and priority.
        If UCase(sPayType) = "BACS" Or UCase(sPayType) = "B" Then
            sPayType = "M"
            sPayCode = "250"
        ElseIf UCase(sPayType) = "SALARY" Or UCase(sPayType) = "S" Then
            sPayType = "S"
            sPayCode = "203"
        ElseIf UCase(sPayType) = "CHAPS" Or UCase(sPayType) = "C" Then
            'Changed 23.02.2021
            sPayType = "D"
            ' bPriority is set to True only in this branch of this method.
            bPriority = True 'CHAPS-payment
            sPayCode = "150"
        End If

        sErrString = "CheckAccountNo"
        If bLegalLine Then
            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile)
            End If
        End If

        bCreateInvoice = True

        ' --------- Create new structure
        If bCreateInvoice Then
            sErrString = "oInvoices.Add()"
            oInvoice = oInvoices.Add
            oInvoice.objFile = Me.oFile
            ' set xlsheet for later setting of invoicedetails fields on export
            oInvoice.objXLSheet = Me.oXLWSheet

            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat

            sErrString = "oInvoices.MON_InvoiceAmount"
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

            sErrString = "oInvoices.Ref_Own"
            oInvoice.REF_Own = sREF_Own

            sErrString = "oFreetexts.Add"
            ' Each invoice gets exactly one freetext, taken from the mapped Freetext field.
            oFreetext = oInvoice.Freetexts.Add
            sErrString = "oFreetexts.Text"
            oFreetext.Text = oMapping.GetData(sImportLineBuffer, "Freetext")
            ' 04.07.2019 - because in some cases there is no freetext
            If EmptyString(oFreetext.Text) Then
                ' A single dot replaces an empty freetext, so the freetext is never left empty.
                oFreetext.Text = "."
            End If
        End If

        If bReadOK Then
            ' All reading are done in ReadRecords.vb;
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
            Else
                sErrString = "Read new record"
                If Not oXLWSheet Is Nothing Then
                    '20170922 - Exceil-file may be structured with "piles" of unrelated info
                    ' Skip empty lines, at most 100 of them
                    sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 99, 99999999)
                    lCounter = 0
                    ' A row counts as blank when nothing but separators remains. One read happens
                    ' before the loop. lCounter reaches 101 on the 101st retry, and then that last
                    ' read, blank or not, is replaced by "EXIT".
                    Do While EmptyString(Replace(sImportLineBuffer, ";", ""))
                        lCounter = lCounter + 1
                        sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 99, 99999999)
                        If lCounter > 100 Then
                            sImportLineBuffer = "EXIT"
                            Exit Do
                        End If
                    Loop
                Else
                    ' Without an Excel sheet, the next record comes from oFile in the same way as
                    ' in the positional readers.
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
                End If
            End If
        End If

        sErrString = "AddInvoiceAmountOnPayment()"
        ' This call happens once per record, after the invoice has been added and the next line
        ' has been read.
        AddInvoiceAmountOnPayment()

        ' The return value is "" at end of stream, "EXIT" after too many blank rows, or otherwise
        ' the next record.
        ReadPelnoVikMappingOut = sImportLineBuffer

    End Function ' ReadPelnoVikMapping

#End Region

End Class
