' Reads payments from two semicolon-separated Excel exports into this Payment, one payment per
' call, with sImportLineBuffer as the shared cursor. Each reader starts from the record already in
' the buffer, fills the payment fields from its columns, and adds Invoice objects whose Import
' method consumes further lines and hands back the next unread record. That record is returned so
' the caller can start the next payment from it, or "" at end of file. The CyraTor reader checks
' account and postal code, shows a message box on failure, skips the rest of the file and returns
' "ERROR". Both readers end in AddInvoiceAmountOnPayment.
Option Compare Text
Option Strict Off
Option Explicit On
Imports vbLog
Imports Scripting
Imports System.IO


Partial Public Class Payment

#Region "Private variables used for read and write file"
    ' Private variabler
#End Region

#Region "Special read files"

    ''' <summary>
    ''' Reads one payment from the CyraTor export, starting at the record already held in
    ''' sImportLineBuffer. It returns the next unconsumed record, "ERROR" after a validation
    ''' failure, or "" at end of file.
    ''' </summary>
    Private Function ReadCyraTorExcelFile() As String
        ' Excel-export, oppsett kommet fra CyraTor
        Dim oInvoice As Invoice = Nothing
        ' Set once the first data line has been imported. After that the loop steps past D lines
        ' until another record is met.
        Dim bFoundD As Boolean = False
        Dim bCreateNewBatch As Boolean
        ' Once set by any failed check it stays True for the rest of the call, so the test after
        ' the branch drains the file and returns "ERROR".
        Dim lCancelValidation As Boolean = False

        Do While True
            ' Reset on each pass so Invoice.Import runs only for a data line read in this pass,
            ' never for T or D lines.
            bCreateNewBatch = False
            Dim bLinesAreScanned As Boolean = False
            Dim bAccountChecksOK As Boolean
            Dim bPostalCodeCheckOK As Boolean
            Dim sDatoRec As String
            Dim sDateFormat As String

            If Not bFoundD Then
                ' A T line carries the payee in fields 3 to 8 and an amount in field 22. Its
                ' amount goes onto an invoice created here, not through Invoice.Import.
                If vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "") = "T" Then
                    sDatoRec = vb_Utils.xDelim(sImportLineBuffer, ";", 2, "", "", "")
                    sDateFormat = "F"
                    ' The date is DD.MM.YYYY: year from the last 4 characters, month from
                    ' characters 4-5, day from the first 2. For example, "24.12.2020" becomes 24
                    ' December 2020.
                    dDate_Payment = DateSerial(CInt(Microsoft.VisualBasic.Right(sDatoRec, 4)), CInt(Mid(sDatoRec, 4, 2)), CInt(Microsoft.VisualBasic.Left(sDatoRec, 2)))
                    '05.11.2019
                    'Endret fra PayType "A" til "M" fordi vi ønsker å zippe og sende epost.
                    sFormatType = "CyraTorExcel"
                    sPayType = "M"
                    sPayCode = "222"
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100

                    'Saksbehandler;account.;Navn;Sted;anvisende enhet(navn);beskrivelse av utgiften;type utgift;stedkostnad;
                    'fra dato;til dato;resultat sted;anvisende ansatt-nr.;Navn;belop;valuta;belopVAR;valutaVAR;orgnr;Adr1;adr2;adr3; sone 1 – antall km:;
                    sE_Name = vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", "")
                    ' Spaces and dots are removed before checking, so "1234.56.78901" becomes
                    ' "12345678901".
                    sE_Account = Replace(Replace(vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", ""), " ", ""), ".", "")
                    bAccountChecksOK = False
                    ' A non-numeric value stays invalid. A 10-digit value is tried with a leading
                    ' zero and kept padded only if that passes. Any other length is checked as it
                    ' stands.
                    If IsNumeric(sE_Account) Then
                        If Len(sE_Account) = 10 Then
                            If vb_Utils.CheckAccountNoNOR("0" & sE_Account) Then
                                sE_Account = "0" & sE_Account
                                bAccountChecksOK = True
                            Else
                                bAccountChecksOK = False
                            End If
                        Else
                            bAccountChecksOK = vb_Utils.CheckAccountNoNOR(sE_Account)
                        End If
                    End If
                    If bAccountChecksOK = False Then
                        MsgBox("Feil i mottakers kontonummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                        lCancelValidation = True
                    Else
                        ' Even a number that passed the check is rejected unless it is exactly 11
                        ' characters long.
                        If Len(sE_Account) <> 11 Then
                            MsgBox("Feil i mottakers kontonummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                            lCancelValidation = True
                        End If
                    End If

                    sE_Adr1 = vb_Utils.xDelim(sImportLineBuffer, ";", 6, "", "", "")
                    sE_Adr3 = vb_Utils.xDelim(sImportLineBuffer, ";", 5, "", "", "")
                    sE_Zip = vb_Utils.xDelim(sImportLineBuffer, ";", 7, "", "", "")
                    bPostalCodeCheckOK = False
                    If IsNumeric(sE_Zip) Then
                        bPostalCodeCheckOK = True
                    End If
                    ' A 3-character code gets a leading zero, so "150" becomes "0150". After that,
                    ' only a numeric code of exactly 4 characters passes. Any other length fails.
                    If Len(sE_Zip) <> 4 Then
                        If Len(sE_Zip) = 3 Then
                            sE_Zip = "0" & sE_Zip
                            bPostalCodeCheckOK = IsNumeric(sE_Zip)
                        Else
                            bPostalCodeCheckOK = False
                        End If
                    Else
                        bPostalCodeCheckOK = IsNumeric(sE_Zip)
                    End If
                    If bPostalCodeCheckOK = False Then
                        MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                        lCancelValidation = True
                    End If
                    sE_City = vb_Utils.xDelim(sImportLineBuffer, ";", 8, "", "", "")

                    ' The invoice is created only while the collection is empty. Later T lines in
                    ' the same call add onto that same oInvoice, so lines with 100,00 and 50,50
                    ' give an invoice amount of 150.5.
                    If oInvoices.Count = 0 Then
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.REF_Own = "RALVEVIO"
                    End If

                    oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount + CDbl(vb_Utils.ConvertToAmount(vb_Utils.xDelim(sImportLineBuffer, ";", 22, "", "", ""), "", ".,", True, False))

                    ' The T line is consumed here. An empty buffer at end of file makes the exit
                    ' check below return "".
                    If Not oFile.AtEndOfStream Then
                        sImportLineBuffer = ReadGenericRecord(oFile, False)
                    Else
                        sImportLineBuffer = ""
                    End If
                    bCreateNewBatch = False

                Else
                    ' D lines met before any data line are skipped. At end of stream the D line
                    ' stays in the buffer, and the check further down turns it into "".
                    If vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "") = "D" Then
                        bCreateNewBatch = False
                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        End If
                    Else
                        sDatoRec = vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "")
                        sDateFormat = "F"
                        ' The year is taken as everything from character 7 on, so "24.12.2020"
                        ' gives year 2020, month 12 and day 24.
                        dDate_Payment = DateSerial(CInt(Mid(sDatoRec, 7)), CInt(Mid(sDatoRec, 4, 2)), CInt(Microsoft.VisualBasic.Left(sDatoRec, 2)))
                        ' sImportLineBuffer blir brukt til å sende tilbake neste dbatch- record

                        sFormatType = "CyraTorExcel"
                        sPayType = "M"
                        sPayCode = "222"
                        sMON_TransferCurrency = "NOK"
                        sMON_InvoiceCurrency = "NOK"
                        sMON_AccountCurrency = "NOK"
                        nMON_AccountExchRate = 100
                        nMON_LocalExchRate = 100

                        ' Data lines use a different column layout from T lines: account 27, name
                        ' 28, zip 29, Adr1 30, Adr3 3, notification fields 31 and 32.
                        sE_Name = vb_Utils.xDelim(sImportLineBuffer, ";", 28, "", "", "")
                        sE_Account = Replace(Replace(vb_Utils.xDelim(sImportLineBuffer, ";", 27, "", "", ""), " ", ""), ".", "")
                        bAccountChecksOK = False
                        If IsNumeric(sE_Account) Then
                            If Len(sE_Account) = 10 Then
                                If vb_Utils.CheckAccountNoNOR("0" & sE_Account) Then
                                    sE_Account = "0" & sE_Account
                                    bAccountChecksOK = True
                                Else
                                    bAccountChecksOK = False
                                End If
                            Else
                                bAccountChecksOK = vb_Utils.CheckAccountNoNOR(sE_Account)
                            End If
                        End If
                        If bAccountChecksOK = False Then
                            MsgBox("Feil i mottakers kontonummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                            lCancelValidation = True
                        Else
                            If Len(sE_Account) <> 11 Then
                                MsgBox("Feil i mottakers kontonummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Kontonr.:   " & sE_Account & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                                lCancelValidation = True
                            End If
                        End If

                        sE_Adr1 = vb_Utils.xDelim(sImportLineBuffer, ";", 30, "", "", "")
                        sE_Adr3 = vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", "")
                        sE_Zip = vb_Utils.xDelim(sImportLineBuffer, ";", 29, "", "", "")
                        bPostalCodeCheckOK = False
                        If IsNumeric(sE_Zip) Then
                            bPostalCodeCheckOK = True
                        End If
                        If Len(sE_Zip) <> 4 Then
                            If Len(sE_Zip) = 3 Then
                                sE_Zip = "0" & sE_Zip
                                bPostalCodeCheckOK = IsNumeric(sE_Zip)
                            Else
                                bPostalCodeCheckOK = False
                            End If
                        Else
                            bPostalCodeCheckOK = IsNumeric(sE_Zip)
                        End If
                        If bPostalCodeCheckOK = False Then
                            MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                            lCancelValidation = True
                        End If

                        ' epostadresse: W (Reference Own)
                        ' faxnr.: X (Reference Bank)
                        iNOTI_NotificationParty = 4
                        sNOTI_NotificationAttention = vb_Utils.xDelim(sImportLineBuffer, ";", 32, "", "", "")
                        sNOTI_NotificationIdent = vb_Utils.xDelim(sImportLineBuffer, ";", 31, "", "", "")
                        ' FAX is chosen whenever field 31 is non-blank, or when both fields are
                        ' blank. EMAIL is chosen only when field 31 is blank and field 32 is
                        ' filled.
                        If (Len(Microsoft.VisualBasic.Trim(sNOTI_NotificationIdent)) > 0 Or Len(Microsoft.VisualBasic.Trim(sNOTI_NotificationAttention)) = 0) Then
                            sNOTI_NotificationType = "FAX"
                        Else
                            sNOTI_NotificationType = "EMAIL"
                        End If

                        ' Lets Invoice.Import below read this record and its following lines.
                        bCreateNewBatch = True
                    End If
                End If

                bLinesAreScanned = True

                ' The remaining lines are skipped so the caller gets nothing more to read.
                ' AddInvoiceAmountOnPayment still runs on this path.
                If lCancelValidation Then
                    Do While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    GoTo Exit_Function
                End If

            Else
                ' After an import, D lines are stepped past. The first other record clears bFoundD
                ' without reading a new line, so the next pass handles that same record in the
                ' first branch.
                If vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "") = "D" Then
                    If Not oFile.AtEndOfStream Then
                        sImportLineBuffer = ReadGenericRecord(oFile, False)
                    End If
                Else
                    bFoundD = False
                End If
            End If

            If bLinesAreScanned Then
                If bProfileInUse Then
                    ' Runs on every pass that handled a T or data line, using I_Account and
                    ' sREF_Own as they stand at that moment.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bCreateNewBatch Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                ' Import starts from the current record and returns the next record it did not
                ' consume, which becomes the new buffer.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bFoundD = True
            End If

            ' Only an empty buffer ends the call here. At end of stream with a record still
            ' buffered, that record goes through the checks below.
            If oFile.AtEndOfStream Or sImportLineBuffer = "" Then
                If sImportLineBuffer = "" Then
                    GoTo Exit_Function
                End If
            End If

            If vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "") = "D" Then
                ' A D line as the last line of the file is discarded, and the call returns "".
                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                    GoTo Exit_Function
                End If
            Else
                ' The payment continues only while the next record has the same account: field 27
                ' for a data line, field 3 for a T line. Otherwise the record stays in the buffer
                ' for the next call. The comparison is with the stripped and padded sE_Account, so
                ' a raw field such as "1234.56.78901" does not match "12345678901".
                If vb_Utils.xDelim(sImportLineBuffer, ";", 27, "", "", "") <> Me.sE_Account And vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", "") <> Me.sE_Account Then
                    GoTo Exit_Function
                End If
            End If
        Loop

Exit_Function:

        ' Runs on every exit, including the "ERROR" path, after all invoices for this payment are
        ' added.
        AddInvoiceAmountOnPayment()

        ReadCyraTorExcelFile = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one payment from the ZenmeTro Stockholm export, always in DKK. Each call builds exactly one
    ''' invoice from the current record.
    ''' </summary>
    Private Function ReadZenmeTroStockholmExcelFile() As String
        Dim oInvoice As Invoice
        Dim bFoundD As Boolean = False
        Dim bCreateNewBatch As Boolean
        Dim bLinesAreScanned As Boolean
        Dim lCancelValidation As Boolean = False

        Do While True
            bCreateNewBatch = False
            bLinesAreScanned = False
            Dim sDatoInn As String
            Dim sDateFormat As String

            ' bFoundD starts False, so the first pass always reads the payment fields from the
            ' current record.
            If Not bFoundD Then
                sDateFormat = "F"
                sDatoInn = vb_Utils.xDelim(sImportLineBuffer, ";", 12, "", "", "")
                ' Unlike the CyraTor layout, this date is MM.DD.YYYY: month from the first 2
                ' characters, day from characters 4-5. For example, "03.15.2020" becomes 15 March
                ' 2020.
                dDate_Payment = DateSerial(CInt(Microsoft.VisualBasic.Right(sDatoInn, 4)), CInt(Microsoft.VisualBasic.Left(sDatoInn, 2)), CInt(Mid(sDatoInn, 4, 2)))
                ' sImportLineBuffer blir brukt til å sende tilbake neste dbatch- record
                sFormatType = "ZenmeTroStockholmExcel"
                sPayType = "D"
                sMON_TransferCurrency = "DKK"
                sMON_InvoiceCurrency = "DKK"
                sMON_AccountCurrency = "DKK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                ' Spaces and dots are stripped as in the CyraTor reader, but the account is not
                ' checked here.
                sE_Account = Replace(Replace(vb_Utils.xDelim(sImportLineBuffer, ";", 9, "", "", ""), " ", ""), ".", "")
                ' A blank or all-space account makes this payment a cheque with pay code 160. When
                ' an account is present, sPayCode is left as it was.
                If Len(Microsoft.VisualBasic.Trim(sE_Account)) = 0 Then
                    sPayCode = "160" ' Sjekk Betalingsmottaker har valgt å ikke dekke kostnader (Write only)
                    eCheque = BabelFiles.ChequeType.SendToReceiver
                End If

                ' First and second fields are joined with a space and cut to 35 characters. For
                ' example, "Anna" and "Berg" give "Anna Berg".
                sE_Name = Microsoft.VisualBasic.Left(vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "") & " " & vb_Utils.xDelim(sImportLineBuffer, ";", 2, "", "", ""), 35)

                sE_Adr1 = vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", "")
                sE_Adr2 = vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", "")
                sE_Adr3 = vb_Utils.xDelim(sImportLineBuffer, ";", 5, "", "", "")
                ' 22.02.2017 La zip og city være sammen.
                sBANK_Name = vb_Utils.xDelim(sImportLineBuffer, ";", 10, "", "", "")

                bLinesAreScanned = True
                ' Always set on the first pass, so each call adds and imports exactly one invoice
                ' from the current record.
                bCreateNewBatch = True

                If lCancelValidation Then
                    Do While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    GoTo Exit_Function
                End If
            Else
                bCreateNewBatch = True
            End If

            If bLinesAreScanned Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bCreateNewBatch Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                ' The record returned by Import is what this call hands back as the start of the
                ' next payment.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bFoundD = True
            End If

            If oFile.AtEndOfStream Or sImportLineBuffer = "" Then
                If sImportLineBuffer = "" Then
                    GoTo Exit_Function
                End If
            End If

            ' Reached on every path that does not exit earlier, so the loop body runs only once.
            GoTo Exit_Function
        Loop

Exit_Function:

        ' Runs on every exit, after the single invoice is imported.
        AddInvoiceAmountOnPayment()

        ReadZenmeTroStockholmExcelFile = sImportLineBuffer

    End Function
#End Region

End Class
