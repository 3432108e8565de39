' Three readers in the Payment partial class each turn the line in sImportLineBuffer into payment
' fields and add one Invoice with one Freetext to oInvoices. Each returns the next unread line so
' the caller can start the following payment from it. They loop with ReadGenericRecord, but each
' payment takes a single line: a flag lets the first pass parse and makes the next pass exit. When
' bProfileInUse is set, CheckAccountNo picks iFilenameOut_ID from the account and reference.
' Option Compare Text makes the string tests case-insensitive, and Option Strict Off allows
' implicit conversions such as assigning a number to sPayCode.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DataLayer
Imports valdeNia.BabelFiles
Partial Public Class Payment


#Region "Local variables to hold property values"

#End Region


#Region "Private methods, read and export file"

    ''' <summary>
    ''' Reads one fixed-width line. On entry sImportLineBuffer must already hold the payment line,
    ''' because the first pass parses it before anything is read.
    ''' </summary>
    Private Function ReadGC_Galtarel_UK() As String
        ' Most functions starts with a Do Until Loop, to be able to loop
        ' through the complete functions if the file contains more than one
        ' payment

        Dim bExportoPayment As Boolean
        Dim bFreeTextExists As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sTxt As String
        Dim sDate As String
        Dim sAmount As String
        Dim nStartPos As Integer
        Dim bFirstPayment As Boolean
        Dim bFreeTextAdded As Boolean

        ' True means the line is still to be parsed. It is cleared after parsing, so the next pass
        ' hits Exit Do with the newly read line still in the buffer for the caller.
        bFirstPayment = True
        bFreeTextAdded = False
        Do

            bExportoPayment = False
            bFreeTextExists = False

            sFormatType = "GC_Galtarel_UK"

            If bFirstPayment = True Then

                sE_Account = Trim(Mid$(sImportLineBuffer, 16, 34)) 'Debitors accountno.
                sE_Name = Trim(Mid$(sImportLineBuffer, 50, 35))

                ' Positions 112-116 hold the method. BACS gives a domestic sort-code payment,
                ' CHAPS a priority sort-code payment, and any other text an international SWIFT
                ' payment.
                sTxt = Trim(Mid$(sImportLineBuffer, 112, 5))
                If sTxt = "BACS" Then
                    sPayType = "M"
                    sPayCode = "250"
                    sDnBNORTBIPayType = "ACH"
                    eBANK_BranchType = BankBranchType.SortCode
                    ' The sort code is the first six characters of the line.
                    sBANK_BranchNo = Left$(sImportLineBuffer, 6)
                    sBANK_CountryCode = "GB"
                    ' 04.02.2019 - Payee must not be longer than 16 in autogiro/BACS
                    sE_Name = Left$(sE_Name, 16)
                Else
                    If sTxt = "CHAPS" Then
                        sDnBNORTBIPayType = "GEN"
                        sPayCode = "150"
                        sPayType = "D"
                        bPriority = True
                        eBANK_BranchType = BankBranchType.SortCode
                        sBANK_BranchNo = Left$(sImportLineBuffer, 6)
                        sBANK_CountryCode = "GB"
                        ' A CHAPS account starting with two letters other than GB, such as an IBAN
                        ' "DE89...", is treated as international. The bank country is then
                        ' characters 5-6 of the BIC, so "ABCDDEFF500" gives "DE".
                        If IsNumeric(Left$(sE_Account, 2)) = False Then
                            If Left$(sE_Account, 2) <> "GB" Then
                                sDnBNORTBIPayType = "GEN"
                                sPayCode = "150"
                                sPayType = "I"
                                eBANK_BranchType = BankBranchType.SWIFT
                                sBANK_SWIFTCode = Trim$(Left$(sImportLineBuffer, 11))
                                sBANK_CountryCode = Mid$(sBANK_SWIFTCode, 5, 2)
                                bPriority = False
                                sE_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                                sBANK_BranchNo = ""
                            End If

                        End If
                    Else
                        ' This path handles any method text that is neither BACS nor CHAPS.
                        sDnBNORTBIPayType = "GEN"
                        sPayCode = "150"
                        sPayType = "I"
                        eBANK_BranchType = BankBranchType.SWIFT
                        sBANK_SWIFTCode = Trim$(Left$(sImportLineBuffer, 11))
                        sBANK_CountryCode = Mid$(sBANK_SWIFTCode, 5, 2)
                        sE_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                        sBANK_BranchNo = ""
                    End If
                End If

                ' Possibly start in Pos.130
                For nStartPos = 130 To 140
                    ' Finds the first non-space character in positions 130-140. If all are spaces,
                    ' nStartPos ends at 141. Every later field is an offset from nStartPos.
                    If Mid$(sImportLineBuffer, nStartPos, 1) <> " " Then
                        Exit For
                    End If
                Next nStartPos

                sDate = Mid$(sImportLineBuffer, nStartPos, 10)
                ' The date is read as dd?mm?yyyy, so "05/03/2019" becomes 5 March 2019. CInt
                ' raises an error if any part is not numeric. The value is replaced below by the
                ' cargo payment date.
                dDate_Payment = DateSerial(CInt(Right$(sDate, 4)), CInt(Mid$(sDate, 4, 2)), CInt(Left$(sDate, 2)))
                ' The currency code at nStartPos+29 is used for transfer, invoice and account
                ' currency alike.
                sMON_TransferCurrency = Mid$(sImportLineBuffer, nStartPos + 29, 3)
                sMON_InvoiceCurrency = sMON_TransferCurrency
                sMON_AccountCurrency = sMON_TransferCurrency
                ' 07.02.2019 - changed to RemoveLeadingCharacters
                sAmount = vb_Utils.RemoveLeadingCharacters(Mid$(sImportLineBuffer, nStartPos + 34, 17), "0")
                ' Leading zeros are removed before Val, which reads up to the first character it
                ' cannot parse. For example, "00000000012345.67" gives 12345.67.
                nMON_InvoiceAmount = Val(sAmount)
                ' Any sign character other than "C", including a blank, makes the amount negative.
                If Mid$(sImportLineBuffer, nStartPos + 52, 1) <> "C" Then
                    ' debet
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If

                dDate_Payment = StringToDate(oCargo.DATE_Payment)

                sI_Account = Trim$(Mid$(sImportLineBuffer, nStartPos + 53, 10))


                sREF_Own = Trim$(Mid$(sImportLineBuffer, nStartPos + 14, 10))

                bExportoPayment = True
                bFirstPayment = False
            Else
                Exit Do
            End If

            If bExportoPayment Then
                If bProfileInUse = True Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If
            If bExportoPayment Then
                ' Create invoice
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

                oInvoice.REF_Own = sREF_Own

                ' LAge Freetext-objekt:
                oFreetext = oInvoice.Freetexts.Add("")
                sTxt = Trim$(Mid$(sImportLineBuffer, nStartPos + 63))
                oFreetext.Text = sTxt


                bFreeTextAdded = True
            End If

            ' The loop ends here only if the stream is finished and the buffer is empty. Otherwise
            ' the next line is read, and the following pass exits at the Else branch.
            If oFile.AtEndOfStream = True And sImportLineBuffer = vbNullString Then
                Exit Do
            Else
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If

        Loop

        Return sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one fixed-width GBP sort-code line. Here bFirstPayment works the other way round:
    ''' False means nothing has been parsed yet.
    ''' </summary>
    Private Function ReadBACSTel() As String
        Dim bExportoPayment, bFreeTextExists, bFirstPayment As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFreeTextAdded As Boolean

        bFirstPayment = False
        bFreeTextAdded = False
        Do

            bExportoPayment = False
            bFreeTextExists = False

            ' A line with CONTRA at position 65 gives no payment and no invoice.
            If Mid$(sImportLineBuffer, 65, 6) = "CONTRA" Then
                ' Our Oracle search finds all lines, but we shall only use the BACS lines, Dr CONTRA
            Else

                If bFirstPayment = False Then

                    bExportoPayment = True
                    bFirstPayment = True
                    sFormatType = "BACSTel"

                    sPayType = "M"
                    sPayCode = "200"
                    sMON_TransferCurrency = "GBP"
                    sMON_InvoiceCurrency = "GBP"
                    sMON_AccountCurrency = "GBP"
                    ' Exchange rates are fixed at 100 because all three currencies are GBP.
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100
                    eBANK_BranchType = BankBranchType.SortCode

                    sE_Name = Mid$(sImportLineBuffer, 83, 16)
                    sBANK_BranchNo = Mid$(sImportLineBuffer, 1, 6)
                    sE_Account = Mid$(sImportLineBuffer, 7, 8)
                    ' The 11 characters at position 36 go through CDbl, which raises an error if
                    ' they are not numeric.
                    nMON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 36, 11))
                    dDate_Payment = StringToDate(oCargo.DATE_Payment)
                    ' The cargo payment date is passed through GetBankday with country "GB" and
                    ' offset 0.
                    dDate_Payment = GetBankday(dDate_Payment, "GB", 0)
                    sI_Account = Mid$(sImportLineBuffer, 24, 8)
                    ' The 16-character payee name also serves as the own reference.
                    sREF_Own = sE_Name

                Else
                    Exit Do
                End If

            End If

            If bExportoPayment Then
                If bProfileInUse = True Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If
            If bExportoPayment Then

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

                ' LAge Freetext-objekt:
                oFreetext = oInvoice.Freetexts.Add("")
                ' The free text is the 18 characters starting at position 47.
                oFreetext.Text = Mid$(sImportLineBuffer, 47, 18)

                oInvoice.REF_Own = sREF_Own

                bFreeTextAdded = True
            End If

            ' The next line is read only after a payment has been parsed. At end of stream the
            ' buffer becomes "", so the test below exits.
            If bFirstPayment = True Then
                If oFile.AtEndOfStream = True Then
                    sImportLineBuffer = ""
                Else
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                End If

            End If

            If EmptyString(sImportLineBuffer) = True Then
                ' 11.02.2019 - Added test on UTL1, to avoid runtime error and thus really bad layout in  report....
                Exit Do
            Else
                ' A line starting "UTL1" also stops the loop and is returned to the caller
                ' unparsed.
                If Left$(sImportLineBuffer, 4) = "UTL1" Then
                    Exit Do
                End If
            End If

        Loop

        ' Added 04.01.2017
        ' All payments read in this format are domestic, so it is safe to add this here:
        Dim bRetValue As Boolean = AddInvoiceAmountOnPayment()
        ' Returns the line that stopped the loop: empty, a UTL1 line, or the line after the
        ' payment.
        Return sImportLineBuffer

    End Function

    ' Fenbeza UK
    Private Function ReadFenbeZa_UK() As String
        ' Most functions starts with a Do Until Loop, to be able to loop
        ' through the complete functions if the file contains more than one
        ' payment

        Dim bFirstPayment As Boolean
        Dim oInvoice As Invoice
        Dim oFree As Freetext
        Dim oClient As Client
        Dim oAccount As Account
        Dim bExportoPayment As Boolean
        Dim sOldImportLinebuffer As String

        ' bCancel is reset at the start of each call.
        bCancel = False
        bFirstPayment = False
        Do

            bExportoPayment = False

            ' Each record is one payment, so the second pass leaves the loop with the next line
            ' already in the buffer.
            If bFirstPayment = True Then
                Exit Do
            End If

            sFormatType = "FenbeZa_UK"

            ' Always one recordtype
            ' Recordtype is ending with ;
            bExportoPayment = True
            bFirstPayment = True

            ' Field 1 is the record type. "UIW20101" is a domestic GBP sort-code payment, and any
            ' other type is read with the cross-border field layout and a SWIFT bank.
            If xDelim(sImportLineBuffer, ";", 1, "", "", "") = "UIW20101" Then
                sPayType = "M"
                sPayCode = "200"
                sMON_TransferCurrency = "GBP"
                sMON_InvoiceCurrency = "GBP"
                sMON_AccountCurrency = "GBP"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100
                eBANK_BranchType = BankBranchType.SortCode
                sI_Account = xDelim(sImportLineBuffer, ";", 8, "", "", "")
                ' A 10-character account starting "00" is cut to its last 8 characters, so
                ' "0012345678" becomes "12345678".
                If Len(sI_Account) = 10 And Left(sI_Account, 2) = "00" Then
                    sI_Account = Mid(sI_Account, 3)
                End If

                sE_Name = xDelim(sImportLineBuffer, ";", 5, "", "", "")
                sBANK_BranchNo = xDelim(sImportLineBuffer, ";", 3, "", "", "")
                sE_Account = xDelim(sImportLineBuffer, ";", 4, "", "", "")
                ' The amount is field 2, read by ConvertToAmount with "," and "." as the separator
                ' characters.
                nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 2, "", "", ""), "", ",.", True, False)
                dDate_Payment = StringToDate(xDelim(sImportLineBuffer, ";", 7, "", "", ""))
                sREF_Own = xDelim(sImportLineBuffer, ";", 10, "", "", "")
            Else
                sI_Account = xDelim(sImportLineBuffer, ";", 13, "", "", "") 'Debitors accountno.
                If Len(sI_Account) = 10 And Left(sI_Account, 2) = "00" Then
                    sI_Account = Mid(sI_Account, 3)
                End If
                sREF_Own = xDelim(sImportLineBuffer, ";", 15, """", "", "") 'Reference
                nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 2, "", "", ""), "", ",.", True, False)
                sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 11, "", "", "")
                sMON_TransferCurrency = sMON_InvoiceCurrency
                dDate_Payment = StringToDate(xDelim(sImportLineBuffer, ";", 12, "", "", ""))
                ' Field 10 sets the charges. OUR charges both domestic and abroad to the payer,
                ' BEN charges neither, and any other value, such as SHA or blank, charges only
                ' domestic.
                If xDelim(sImportLineBuffer, ";", 10, "", "", "") = "OUR" Then
                    bMON_ChargeMeDomestic = True
                    bMON_ChargeMeAbroad = True
                ElseIf xDelim(sImportLineBuffer, ";", 10, "", "", "") = "BEN" Then
                    bMON_ChargeMeDomestic = False
                    bMON_ChargeMeAbroad = False
                Else
                    bMON_ChargeMeDomestic = True
                    bMON_ChargeMeAbroad = False
                End If
                sE_Name = xDelim(sImportLineBuffer, ";", 8, "", "", "")
                sE_Account = xDelim(sImportLineBuffer, ";", 3, "", "", "")
                sBANK_Name = xDelim(sImportLineBuffer, ";", 4, "", "", "")
                sBANK_Adr1 = xDelim(sImportLineBuffer, ";", 5, "", "", "")
                sBANK_Adr2 = xDelim(sImportLineBuffer, ";", 6, "", "", "")
                sBANK_Adr3 = xDelim(sImportLineBuffer, ";", 7, "", "", "")
                eBANK_BranchType = BankBranchType.SWIFT
                sBANK_SWIFTCode = xDelim(sImportLineBuffer, ";", 9, "", "", "")
                sPayType = "I"
                sBANK_CountryCode = Mid$(sBANK_SWIFTCode, 5, 2)
                ' Because Option Strict is Off, the number 150 is stored in the string field as
                ' "150".
                sPayCode = 150
            End If

            ' Now, start exporting to our collections
            If bProfileInUse = True Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
            If bExportoPayment = True Then

                oInvoice = oInvoices.Add("")
                ' This reader attaches oXLWSheet to the invoice, while the other two readers
                ' attach oFile.
                oInvoice.objXLSheet = oXLWSheet
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

                ' Reference and free text are set only for UIW20101 (fields 10 and 9) and UIW10500
                ' (fields 15 and 14). Other record types get an invoice with only the amount.
                If xDelim(sImportLineBuffer, ";", 1, "", "", "") = "UIW20101" Then
                    ' Structuered
                    oInvoice.REF_Own = xDelim(sImportLineBuffer, ";", 10, "", "", "")
                    oFree = oInvoice.Freetexts.Add("")
                    oFree.Text = xDelim(sImportLineBuffer, ";", 9, "", "", "")
                Else
                    If xDelim(sImportLineBuffer, ";", 1, "", "", "") = "UIW10500" Then
                        ' CrossBorder
                        oInvoice.REF_Own = xDelim(sImportLineBuffer, ";", 15, "", "", "")
                        oFree = oInvoice.Freetexts.Add("")
                        oFree.Text = xDelim(sImportLineBuffer, ";", 14, "", "", "")
                    End If
                End If

                bExportoPayment = True
            End If

            If bFirstPayment = True Then
                If oFile.AtEndOfStream = True Then
                    sImportLineBuffer = ""
                Else
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                End If
            End If

            ' An empty buffer after end of stream ends the loop. Otherwise the bFirstPayment test
            ' at the top exits and leaves the new line for the caller.
            If sImportLineBuffer = vbNullString Then
                Exit Do
            End If

        Loop

        ' Called once after the loop, just before the last line read is returned to the caller.
        AddInvoiceAmountOnPayment()

        Return sImportLineBuffer

    End Function

#End Region

End Class
