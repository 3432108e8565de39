Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Linq
Imports Scripting
Imports valdeNia.Data
Imports valdeNia.Fakturakort
Imports System.Windows.Forms
Imports System.Reflection

Partial Public Class Payment
    ' For å overskrive informasjon om mottaker:
    ' Har ikke egne properties for disse, brukes bare her, og sendes ikke videre;

    'Hexagon MON-type
    ' Hexagon Delivery method:
    'Added BB payment amount, to catch up diff in lenght between
    '    specified amount in header and sum of invoices
    '09.09.2010 Added next 2 vars. Used to make faktiskbeløp =0 for ISS_LonnsTrekk

    'SRI Access - sendes ikke videre;

#Region "HexagonFile (Valvoro)"
    ''' <summary>
    ''' Reads one payment as six records in a fixed order (payer account, sort code, receiver name,
    ''' amount, reference, one more). The value in each record starts at column 5. Creates exactly
    ''' one invoice and fixes pay type, codes and currencies to GBP.
    ''' </summary>
    Private Function ReadHexagon() As String

        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim bx As Boolean = False
        Dim bfirst As Boolean = False
        Dim bMON_ChargeMeAbroad As Boolean
        Dim bretValue As Boolean = False

        dDate_Payment = StringToDate(oCargo.DATE_Payment)
        sFormatType = "Hexagon"
        sI_Account = oCargo.I_Account

        'Account of payer
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ' The payer account is zero-filled on the left to 8 characters, so "123456" becomes
        ' "00123456".
        sE_Account = Mid(sImportLineBuffer, 5)
        sE_Account = PadLeft(sE_Account, 8, "0")


        'SortCode (Bank Branch)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sBANK_BranchNo = Mid(sImportLineBuffer, 5)
        eBANK_BranchType = BabelFiles.BankBranchType.SortCode

        'Name of receiver
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        sE_Name = Trim(Mid(sImportLineBuffer, 5))


        'Extra information if BetType is treated as Domestic Payment
        'or Credit
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        'Create Invoice;
        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat

        ' Val reads up to the first character that is not part of a number and uses "." as the
        ' decimal sign. The amount is stored in hundredths, so "12.50" becomes 1250.
        oInvoice.MON_InvoiceAmount = Val(Mid(sImportLineBuffer, 5)) * 100

        'Create Freetext;
        oFreetext = oInvoice.Freetexts.Add("")
        'Er neste linje en utfyllende linje
        'Avsenderreferansen til payer (mesling)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ' When the reference record only repeats the receiver name, it carries no reference. Two
        ' client accounts then get fixed text, and other accounts use oCargo.Special when it is
        ' set.
        If Trim(Mid(sImportLineBuffer, 5)) <> sE_Name Then
            oFreetext.Text = Trim(Mid(sImportLineBuffer, 5))
        Else
            'PROBLEM, 90% vil ikke komme dekomponert, må triksA !
            If sI_Account = "62840001" Then
                oFreetext.Text = "VALMELOR Exploration UK"
            ElseIf sI_Account = "62848001" Then
                oFreetext.Text = "VALMELOR Reservoir Ltd"
            ElseIf Len(oCargo.Special) > 0 Then
                oFreetext.Text = oCargo.Special
            Else
                oFreetext.Text = Trim(Mid(sImportLineBuffer, 5))
            End If

        End If
        'Reference of payer
        sREF_Own = "BACS"
        ' REF_Own comes from the same reference record as the freetext, so this must run before
        ' the next read replaces the buffer.
        oInvoice.REF_Own = Trim(Mid(sImportLineBuffer, 5))
        ' Needs the following pseudo-values in PelnoVik
        ' BETFOR04 = AccountNo for payer
        ' BETFOR06 = "S", for non-priority (D for Priority)
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' Needs the following pseudo-values in PelnoVik
        ' BETFOR01 = "203" TransType
        ' BETFOR02 = "00" Status
        ' BETFOR05  = "GBP" Valuta overføring
        ' BETFOR07  = "GBP" Valuta betaling
        sPayType = "S"
        sPayCode = "203"
        sStatusCode = "00"
        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"

        bretValue = True

        bfirst = True

        bMON_ChargeMeAbroad = False

        '02.01.2007 - New change
        '-----------------------
        If bretValue Then
            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        nMON_InvoiceAmount = 0
        AddInvoiceAmountOnPayment()

        ' Returns the last line read, so the caller carries on from it.
        Return sImportLineBuffer

    End Function

#End Region
#Region "ISS - Lønnstrekk"
    ''' <summary>
    ''' Parses the line already held in sImportLineBuffer rather than reading a new one. Positions
    ''' are 1-based, fixed-width columns.
    ''' </summary>
    Private Function ReadISS_LonnsTrekk() As String

        ' New PelnoVik 06.04.2011
        ' Changed lines with invoicedate and kommentar to utbetalingsdate to payment
        ' Based on fast structured file.

        Dim bMissingPostCode As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim bx As Boolean = False
        Dim sOwnRef As String
        Dim bOK As Boolean
        Dim bPostcodeExists As Boolean
        Dim bAmountAdded As Boolean

        ' bx is set after the first invoice, so the second pass always exits. At most one invoice
        ' is created per call.
        Do While True
            Dim bCreateInvoice As Boolean = False
            Dim bfirst As Boolean = False

            If bx = False Then
                sOwnRef = "F"
                sFormatType = "ISS_LonnsTrekk"

                sI_Account = Mid$(sImportLineBuffer, 1, 11)
                ' The receiver account is 11 characters from column 210.
                sE_Account = Mid$(sImportLineBuffer, 210, 11)
                sE_Name = Mid$(sImportLineBuffer, 115, 30)
                sE_Adr1 = Mid$(sImportLineBuffer, 156, 25)
                sE_Zip = Mid$(sImportLineBuffer, 182, 4)
                sE_City = Mid$(sImportLineBuffer, 189, 20)
                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                'Have to check accountno. Payment for all rejects are sent to KREF.no account, used as dummy
                bOK = False
                If IsNumeric(sE_Account) Then
                    ' A 10-digit account may have lost a leading zero. It is tried with "0" in
                    ' front and kept that way only if the check passes.
                    If Len(sE_Account) = 10 Then
                        If CheckAccountNoNOR("0" & sE_Account) Then
                            sE_Account = "0" & sE_Account
                            bOK = True
                        Else
                            bOK = False
                        End If
                    Else
                        bOK = CheckAccountNoNOR(sE_Account)
                    End If
                End If
                If Not bOK Then
                    ' Any account that fails the check goes to the dummy "00000000019" rather than
                    ' stopping the import. Non-numeric accounts always end up here.
                    sE_Account = "00000000019"
                End If
                ' Catches accounts of any length other than 11, even ones that passed the check.
                If Len(sE_Account) <> 11 Then
                    sE_Account = "00000000019"
                End If
                'Have to check postno.
                bPostcodeExists = False
                If IsNumeric(sE_Zip) Then
                    bPostcodeExists = True

                End If

                ' A 4-character code must be numeric. A 3-character code is
                ' accepted only when the city starts with "OSL", and it gets a leading zero, so
                ' "150" with "OSLO" becomes "0150".
                If Len(sE_Zip) <> 4 Then
                    ' If more than 3 positions, try to check if postnr &poststed is stored in same field in the file
                    If Len(sE_Zip) = 3 And (UCase(Left$(sE_City, 3)) = "OSL") Then
                        ' be kind with Oslo;
                        sE_Zip = "0" & sE_Zip
                        bPostcodeExists = True
                    Else
                        bPostcodeExists = False
                    End If

                Else
                    bPostcodeExists = IsNumeric(sE_Zip)
                End If
                If Not bPostcodeExists Then
                    ' MsgBox waits for the user to click OK. The import of this file then stops.
                    MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                    bMissingPostCode = True
                End If

                bfirst = True
                bCreateInvoice = True

                If bMissingPostCode Then
                    ' Remove all remaining lines
                    While Not oFile.AtEndOfStream
                        ' Every remaining line is skipped so nothing more from this file is
                        ' imported. "ERROR" is returned to the caller instead of a data line.
                        oFile.SkipLine()
                    End While
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                Exit Do
            End If

            If bfirst Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

            End If

            If bCreateInvoice Then
                'Create Invoice
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                ' Import reads the invoice lines itself and returns the next unread line, which
                ' becomes the new buffer.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bx = True 'Set bx
            End If

            ' The loop ends here only when the file is finished and nothing is buffered. Otherwise
            ' it still ends on the next pass, because bx is now True.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        ' add amount if more than one fakturaer on utbetaling
        bAmountAdded = AddInvoiceAmountOnPayment()

        ReadISS_LonnsTrekk = sImportLineBuffer

    End Function
#End Region

#Region "SRI Access"
    ''' <summary>
    ''' Parses the semicolon-delimited line already held in sImportLineBuffer. Fields are counted
    ''' from 1, and quote characters are stripped where Chr(34) is passed.
    ''' </summary>
    Private Function ReadSRI_Access() As String

        'The file consist only of payments

        Dim oInvoice As valdeNia.Invoice
        Dim sTmpString As String
        Dim sMonth As String
        Dim sDay As String
        Dim sYear As String
        Dim bx As Boolean = False
        Dim bfirst As Boolean
        Dim bretValue As Boolean
        Dim bError As Boolean = False
        Dim bStatus As Boolean
        Dim bPostcodeOK As Boolean
        Dim bAmountAdded As Boolean

        Do While True
            bfirst = False
            bretValue = False

            If bx = False Then
                ' Spaces and dots are removed from the account, so "1234.56.78901" becomes
                ' "12345678901".
                sI_Account = Replace(Replace(xDelim(sImportLineBuffer, ";", 1, Chr(34), "", ""), " ", ""), ".", "")
                sTmpString = xDelim(sImportLineBuffer, ";", 2, "", "", "")
                ' The date field must contain a space after the date, because the text before the
                ' first space is taken as the date.
                sTmpString = Left(sTmpString, InStr(sTmpString, " ") - 1)
                sMonth = Left(sTmpString, InStr(sTmpString, ".") - 1)
                sDay = Mid(sTmpString, InStr(sTmpString, ".") + 1, 2)
                ' The second part is taken as two characters. For a one-digit value that includes
                ' the dot, so the dot is cut off here.
                If Right(sDay, 1) = "." Then
                    sDay = Left(sDay, 1)
                End If
                sYear = Right(sTmpString, 4)
                ' The first part (held in sMonth) is passed to DateSerial as the day and the
                ' second part (sDay) as the month. The field is therefore read as day.month.year,
                ' so "5.12.2016 10:00" gives 5 December 2016.
                dDate_Payment = DateSerial(Int(sYear), Int(sDay), Int(sMonth))
                sE_Account = Replace(Replace(xDelim(sImportLineBuffer, ";", 3, Chr(34), "", ""), " ", ""), ".", "")
                sE_Name = xDelim(sImportLineBuffer, ";", 4, Chr(34), "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ";", 5, Chr(34), "", "")
                ' Currency in field 19 decides the layout. NOK means a domestic payment with
                ' address fields 6 to 8, and anything else means an international one with bank
                ' details.
                If xDelim(sImportLineBuffer, ";", 19, Chr(34), "", "") = "NOK" Then
                    'Norwegian payment
                    sPayType = "D"
                    sE_Adr2 = xDelim(sImportLineBuffer, ";", 6, Chr(34), "", "")
                    sE_Zip = xDelim(sImportLineBuffer, ";", 7, Chr(34), "", "")
                    sE_City = xDelim(sImportLineBuffer, ";", 8, Chr(34), "", "")
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100
                    'Added all lines below 12.12.2016
                    'Have to check accountno.
                    bStatus = False
                    If IsNumeric(sE_Account) Then
                        If Len(sE_Account) = 10 Then
                            If CheckAccountNoNOR("0" & sE_Account) Then
                                sE_Account = "0" & sE_Account
                                bStatus = True
                            Else
                                bStatus = False
                            End If
                        Else
                            bStatus = CheckAccountNoNOR(sE_Account)
                        End If
                    End If
                    'WE EXPECT ACCOUNT AS A RESULT FROM CHECK ACCOUNTNO
                    If bStatus = False Or Len(sE_Account) <> 11 Then
                        MsgBox("Feil i mottakers kontonummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                        bError = True
                    End If
                    bretValue = True
                    bPostcodeOK = False
                    If IsNumeric(sE_Zip) Then
                        bPostcodeOK = True
                    End If
                    If Len(sE_Zip) <> 4 Then
                        ' If more than 3 positions, try to check if postnr &poststed is stored in same field in the file
                        If Len(sE_Zip) = 3 And (UCase(Left$(sE_City, 3)) = "OSL") Then
                            ' be kind with Oslo;
                            sE_Zip = "0" & sE_Zip
                            bPostcodeOK = True
                        Else
                            bPostcodeOK = False
                        End If
                    Else
                        bPostcodeOK = IsNumeric(sE_Zip)
                    End If
                    If Not bPostcodeOK Then
                        MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                        bError = True
                    End If
                Else
                    sPayType = "I"
                    ' In the international layout, fields 7 and 8 are joined with a space into
                    ' address 2.
                    sE_Adr2 = xDelim(sImportLineBuffer, ";", 7, Chr(34), "", "") & " " & xDelim(sImportLineBuffer, ";", 8, Chr(34), "", "")
                    sE_Adr3 = xDelim(sImportLineBuffer, ";", 9, Chr(34), "", "")
                    sE_CountryCode = xDelim(sImportLineBuffer, ";", 10, Chr(34), "", "")
                    sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 19, Chr(34), "", "")
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                    sMON_AccountCurrency = sMON_InvoiceCurrency
                    sBANK_Name = xDelim(sImportLineBuffer, ";", 13, Chr(34), "", "")
                    sBANK_Adr1 = xDelim(sImportLineBuffer, ";", 15, Chr(34), "", "")
                    sBANK_Adr2 = xDelim(sImportLineBuffer, ";", 16, Chr(34), "", "")
                    sBANK_Adr3 = xDelim(sImportLineBuffer, ";", 17, Chr(34), "", "")
                    sBANK_CountryCode = xDelim(sImportLineBuffer, ";", 18, Chr(34), "", "")
                    sBANK_SWIFTCode = xDelim(sImportLineBuffer, ";", 14, Chr(34), "", "")
                    bMON_ChargeMeDomestic = True
                    bMON_ChargeMeAbroad = False
                    bretValue = True
                End If
                sFormatType = "SRI Access"
                bfirst = True

                ' bError can be set by both the account check and the postcode check, so the user
                ' may see two messages before the import stops.
                If bError Then
                    ' Remove all remaining lines
                    While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    End While
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                Exit Do
            End If

            '02.01.2007 - New change
            '-----------------------
            If bretValue Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If


            If bfirst Then
                'Create Invoice
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                ' Import consumes the invoice lines and returns the next unread line.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bx = True 'Set bx
            End If

            If oFile.AtEndOfStream = True Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If

            End If
        Loop

        bAmountAdded = AddInvoiceAmountOnPayment()

        ReadSRI_Access = sImportLineBuffer

    End Function

#End Region

End Class
