' Fills one payment from the current row of a database reader and then builds its single invoice
' from the same row. Each column is read only when its name appears in the SQL text the caller
' passes, so one routine serves queries that select different column sets. Fields not read keep
' the defaults set first or whatever they already held. Dates are parsed from several string
' layouts and, for most Special values, moved forward to today. The payment then adds one Invoice,
' which reads its own columns from the same reader and row, and the invoice total is recomputed.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment
    '
    Friend Function ReadDatabase(ByRef oMyDal As DAL, ByRef sMySQL As String) As Boolean
        Dim oInvoice As Invoice
        ' A payment object is read from the database. It should contain
        ' All information that is valid for ALL payments (like who should be charged )
        ' Invoice-information decides type on payment(KIAP/KID/Avtalegiro?)
        Dim bReturnValue As Boolean
        ' Holds the invoice's ReadDatabase result, which is what this function returns;
        ' bReturnValue is set but not returned.
        Dim bTmpReturnValue As Boolean
        Dim sTmp As String
        Dim sDateFormat As String
        Dim i As Integer

        ' Default is to return no errors in this function
        bReturnValue = True
        ' Starts empty so that StringToDateConversion is used only when a BBRET_DateFormat column
        ' is selected and holds a value.
        sDateFormat = ""

        ' Set defaults
        sFormatType = "Database"
        sPayType = "D"
        sPayCode = "150"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100

        Dim sNotification As String

        ' Every failure inside, including bad date or number text, is rethrown as a
        ' PaymentException, so this function never reports a read error through its return value.
        Try


            ' The column test is a plain substring search in the SQL text. With CompareMethod.Text
            ' it ignores case, so "bbret_i_account" in the query also counts.
            If InStr(1, sMySQL, "BBRET_I_Account", CompareMethod.Text) > 0 Then
                sI_Account = oMyDal.Reader_GetString("BBRET_I_Account", True)
            End If
            If InStr(1, sMySQL, "BBRET_E_Account", CompareMethod.Text) > 0 Then
                sE_Account = oMyDal.Reader_GetString("BBRET_E_Account", True)
            End If
            ' This test runs even when BBRET_E_Account is not selected, so it then checks whatever
            ' sE_Account already held.
            If EmptyString(sE_Account) Then
                eCheque = BabelFiles.ChequeType.SendToReceiver
            End If
            If InStr(1, sMySQL, "BBRET_PaymentDate", CompareMethod.Text) > 0 Then
                sTmp = oMyDal.Reader_GetString("BBRET_PaymentDate", True)

                If sTmp <> "" Then
                    ' For this Special value the text must have the year in positions 1-4, the
                    ' month in 6-7 and the day in 9-10, whatever the separators are. The value
                    ' date is copied too, though the BBRET_ValueDate block below may overwrite it.
                    If oCargo.Special = "ELRORIA" Then
                        dDate_Payment = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))
                        dDATE_Value = dDate_Payment

                    Else
                        If sTmp <> "0" Then
                            ' The text "0" and this literal are both treated as no date, and today
                            ' is used instead.
                            If sTmp.Trim <> "19700101" Then
                                If InStr(1, sMySQL, "BBRET_DateFormat", CompareMethod.Text) > 0 Then
                                    sDateFormat = oMyDal.Reader_GetString("BBRET_DateFormat", True)
                                End If
                                ' A stored format in the same row takes priority over the fixed
                                ' layouts below.
                                If Not EmptyString(sDateFormat) Then
                                    dDate_Payment = StringToDateConversion(sTmp, sDateFormat)
                                Else
                                    ' Dots in positions 3 and 6 mean DD.MM.CCYY. After the dots
                                    ' are removed this becomes DDMMCCYY, so the year is taken from
                                    ' position 5, the month from 3 and the day from 1.
                                    If Mid(sTmp, 3, 1) = "." And Mid(sTmp, 6, 1) = "." Then 'From BBDB DDMMCCYY
                                        sTmp = Replace(Replace(sTmp, "/", ""), ".", "")
                                        dDate_Payment = DateSerial(CInt(Mid(sTmp, 5, 4)), CInt(Mid(sTmp, 3, 2)), CInt(Left(sTmp, 2)))
                                    Else
                                        ' Any other layout is taken as CCYYMMDD once slashes and
                                        ' dots are removed. For example, text with slashes as
                                        ' CCYY/MM/DD becomes eight digits, split 4+2+2 from the
                                        ' left, with the day taken from the right.
                                        sTmp = Replace(Replace(sTmp, "/", ""), ".", "")
                                        dDate_Payment = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 5, 2)), CInt(Right(sTmp, 2)))
                                    End If
                                End If
                            Else
                                'date notation to be found in database
                                'Assume current date
                                dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now))
                            End If
                        Else
                            'Assume current date
                            dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now))
                        End If
                    End If
                End If

            End If

            ' The 20-character prefix test also matches the longer EXCEL variant of the same
            ' Special value that the Select Case below handles.
            If Left(UCase(oCargo.Special), 20) <> "MIDEREL LIV HENTDATA" And UCase(oCargo.Special) <> "SG_REVISJON_OPENITEMS" Then
                ' If (sPayment = payment date) is before current date, then set to current day
                '20091228 - Could result in a Bankdays-error if the db decides the next release day
                ' 3 + months away. We must avoid changing the payment date in this case. In the
                ' agreement that was just signed it was decided that NL should not
                ' change the PaymentDate when currentdate > PaymentDate
                If dDate_Payment < Now Then
                    ' Because DateSerial gives midnight, a payment dated today is also below Now
                    ' and is simply set to today again. A Date field never assigned holds the
                    ' type's minimum value, so it also ends up as today.
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now))
                End If
            End If
            ' ValueDate may be filled with the date "0" from the database
            If InStr(1, sMySQL, "BBRET_ValueDate", CompareMethod.Text) > 0 Then
                ' Uses the same two fixed layouts as the payment date, but without the
                ' stored-format option or the ignored literal.
                sTmp = oMyDal.Reader_GetString("BBRET_ValueDate", True)

                If sTmp <> "" Then
                    ' A "0" value makes the value date follow the payment date as already adjusted
                    ' above, so it is never earlier than that date.
                    If sTmp <> "0" Then
                        If Mid(sTmp, 3, 1) = "." And Mid(sTmp, 6, 1) = "." Then 'From BBDB DDMMCCYY
                            sTmp = Replace(Replace(sTmp, "/", ""), ".", "")
                            dDATE_Value = DateSerial(CInt(Mid(sTmp, 5, 4)), CInt(Mid(sTmp, 3, 2)), CInt(Left(sTmp, 2)))
                        Else
                            sTmp = Replace(Replace(sTmp, "/", ""), ".", "")
                            dDATE_Value = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 5, 2)), CInt(Right(sTmp, 2)))
                        End If
                    Else
                        'date notation to be found in database
                        'Assume paymentdate
                        dDATE_Value = dDate_Payment
                    End If
                End If

            End If

            ' This clamp runs after the value date is read, so it applies to values taken from the
            ' column as well as copied ones.
            If Left(UCase(oCargo.Special), 20) <> "MIDEREL LIV HENTDATA" And UCase(oCargo.Special) <> "SG_REVISJON_OPENITEMS" Then
                ' If (sDate_Value= valuedate) is before current date, then set to current day
                '20091228 - Could result in a Bankdays-error if the db decides the next release day
                ' 3 + months away. We must avoid changing the payment date in this case. In the
                ' agreement that was just signed it was decided that NL should not
                ' change the PaymentDate when currentdate > PaymentDate
                If dDATE_Value < Now Then
                    dDATE_Value = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now))
                End If
            Else
                'BugFix 20160523
                If Left(UCase(oCargo.Special), 20) = "MIDEREL LIV HENTDATA" Then
                    ' For this prefix the value date is tied to the unclamped payment date,
                    ' whatever BBRET_ValueDate held.
                    dDATE_Value = dDate_Payment
                End If

            End If

            If InStr(1, sMySQL, "BBRET_ERADate", CompareMethod.Text) > 0 Then
                sTmp = oMyDal.Reader_GetString("BBRET_ERADate", True)

                If sTmp <> "" Then
                    If sTmp <> "0" Then
                        ' Only the CCYYMMDD layout is accepted here. Text in DD.MM.CCYY form would
                        ' be split in the wrong places.
                        sTmp = Replace(Replace(sTmp, "/", ""), ".", "")
                        dERA_Date = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 5, 2)), CInt(Right(sTmp, 2)))
                    End If
                End If

            End If

            If InStr(1, sMySQL, "BBRET_I_Name", CompareMethod.Text) > 0 Then
                sI_Name = oMyDal.Reader_GetString("BBRET_I_Name", True)
            End If
            If InStr(1, sMySQL, "BBRET_VoucherNo", CompareMethod.Text) > 0 Then
                sVoucherNo = oMyDal.Reader_GetString("BBRET_VoucherNo", True)
            End If
            If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                sE_Name = oMyDal.Reader_GetString("BBRET_Name", True)
            End If
            If InStr(1, sMySQL, "BBRET_Address1", CompareMethod.Text) > 0 Then
                sE_Adr1 = oMyDal.Reader_GetString("BBRET_Address1", True)
            End If
            If InStr(1, sMySQL, "BBRET_Address2", CompareMethod.Text) > 0 Then
                sE_Adr2 = oMyDal.Reader_GetString("BBRET_Address2", True)
            End If
            If InStr(1, sMySQL, "BBRET_Address3", CompareMethod.Text) > 0 Then
                sE_Adr3 = oMyDal.Reader_GetString("BBRET_Address3", True)
            End If
            If InStr(1, sMySQL, "BBRET_Zip", CompareMethod.Text) > 0 Then
                sE_Zip = oMyDal.Reader_GetString("BBRET_Zip", True)
            End If
            If InStr(1, sMySQL, "BBRET_City", CompareMethod.Text) > 0 Then
                sE_City = oMyDal.Reader_GetString("BBRET_City", True)
            End If
            If InStr(1, sMySQL, "BBRET_Currency", CompareMethod.Text) > 0 Then
                sMON_InvoiceCurrency = oMyDal.Reader_GetString("BBRET_Currency", True)
            End If
            If InStr(1, sMySQL, "BBRET_TransferCurrency", CompareMethod.Text) > 0 Then
                sMON_TransferCurrency = oMyDal.Reader_GetString("BBRET_TransferCurrency", True)
            End If
            ' The transfer currency falls back to the invoice currency when it is not supplied.
            If EmptyString((sMON_TransferCurrency)) Then
                sMON_TransferCurrency = sMON_InvoiceCurrency
            End If

            If InStr(1, sMySQL, "BBRET_REFOwn", CompareMethod.Text) > 0 Then
                sREF_Own = oMyDal.Reader_GetString("BBRET_REFOwn", True)
            End If
            If InStr(1, sMySQL, "BBRET_REFBank1", CompareMethod.Text) > 0 Then
                sREF_Bank1 = oMyDal.Reader_GetString("BBRET_RefBank1", True)
            End If
            If InStr(1, sMySQL, "BBRET_REFBank2", CompareMethod.Text) > 0 Then
                sREF_Bank2 = oMyDal.Reader_GetString("BBRET_RefBank2", True)
            End If

            If InStr(1, sMySQL, "BBRET_Exported", CompareMethod.Text) > 0 Then
                ' With Option Strict Off the string is converted to Boolean implicitly. Text that
                ' cannot be converted throws and ends up in the Catch.
                bExported = oMyDal.Reader_GetString("BBRET_Exported", True)
            End If

            If InStr(1, sMySQL, "BBRET_ClientNumber", CompareMethod.Text) > 0 Then
                sVB_ClientNo = oMyDal.Reader_GetString("BBRET_ClientNumber", True)
            End If
            If InStr(1, sMySQL, "BBRET_VoucherType", CompareMethod.Text) > 0 Then
                sVoucherType = oMyDal.Reader_GetString("BBRET_VoucherType", True)
            End If
            If InStr(1, sMySQL, "BBRET_ExtraI1", CompareMethod.Text) > 0 Then
                sExtraI1 = oMyDal.Reader_GetString("BBRET_ExtraI1", True)
            End If
            If InStr(1, sMySQL, "BBRET_ExtraI2", CompareMethod.Text) > 0 Then
                sExtraI2 = oMyDal.Reader_GetString("BBRET_ExtraI2", True)
            End If
            If InStr(1, sMySQL, "BBRET_ExtraI3", CompareMethod.Text) > 0 Then
                sExtraI3 = oMyDal.Reader_GetString("BBRET_ExtraI3", True)
            End If
            ' 18.02.2021 changed all ExtraD fields to string
            If InStr(1, sMySQL, "BBRET_ExtraD1", CompareMethod.Text) > 0 Then
                sExtraD1 = oMyDal.Reader_GetString("BBRET_ExtraD1", True)
            End If
            If InStr(1, sMySQL, "BBRET_ExtraD2", CompareMethod.Text) > 0 Then
                sExtraD2 = oMyDal.Reader_GetString("BBRET_ExtraD2", True)
            End If
            If InStr(1, sMySQL, "BBRET_ExtraD3", CompareMethod.Text) > 0 Then
                sExtraD3 = oMyDal.Reader_GetString("BBRET_ExtraD3", True)
            End If
            If InStr(1, sMySQL, "BBRET_ExtraD4", CompareMethod.Text) > 0 Then
                sExtraD4 = oMyDal.Reader_GetString("BBRET_ExtraD4", True)
            End If
            If InStr(1, sMySQL, "BBRET_ExtraD5", CompareMethod.Text) > 0 Then
                sExtraD5 = oMyDal.Reader_GetString("BBRET_ExtraD5", True)
            End If

            If InStr(1, sMySQL, "BBRET_TransferredAmount", CompareMethod.Text) > 0 Then
                ' CDbl follows the current culture's number format. Empty or non-numeric text
                ' throws, and the whole payment read fails.
                nMON_TransferredAmount = CDbl(oMyDal.Reader_GetString("BBRET_TransferredAmount", True))
            End If
            If InStr(1, sMySQL, "BBRET_AccountAmount", CompareMethod.Text) > 0 Then
                nMON_AccountAmount = CDbl(oMyDal.Reader_GetString("BBRET_AccountAmount", True))
            End If
            If InStr(1, sMySQL, "BBRET_ChargesAmount", CompareMethod.Text) > 0 Then
                nMON_ChargesAmount = CDbl(oMyDal.Reader_GetString("BBRET_ChargesAmount", True))
            End If
            If InStr(1, sMySQL, "BBRET_EuroAmount", CompareMethod.Text) > 0 Then
                nMON_EuroAmount = CDbl(oMyDal.Reader_GetString("BBRET_EuroAmount", True))
            End If
            If InStr(1, sMySQL, "BBRET_OriginalAmount", CompareMethod.Text) > 0 Then
                nMON_OriginallyPaidAmount = CDbl(oMyDal.Reader_GetString("BBRET_OriginalAmount", True))
            End If
            If InStr(1, sMySQL, "BBRET_MON_AccountExchRate", CompareMethod.Text) > 0 Then
                ' Only the account exchange rate can be overridden from the database. The local
                ' rate always keeps its default of 100.
                nMON_AccountExchRate = CDbl(oMyDal.Reader_GetString("BBRET_MON_AccountExchRate", True))
            End If
            If InStr(1, sMySQL, "BBRET_OrgNo", CompareMethod.Text) > 0 Then
                sE_OrgNo = oMyDal.Reader_GetString("BBRET_OrgNo", True)
            End If
            If InStr(1, sMySQL, "BBRET_BANK_SWIFTCode", CompareMethod.Text) > 0 Then
                sBANK_SWIFTCode = oMyDal.Reader_GetString("BBRET_BANK_SWIFTCode", True)
            End If

            ' This is read after BBRET_BANK_SWIFTCode, so when a query selects both, this column's
            ' value wins.
            If InStr(1, sMySQL, "BBRET_SWIFT", CompareMethod.Text) > 0 Then ' 12.09.2012
                sBANK_SWIFTCode = oMyDal.Reader_GetString("BBRET_SWIFT", True)
            End If

            If InStr(1, sMySQL, "BBRET_BRANCH", CompareMethod.Text) > 0 Then
                sBANK_BranchNo = oMyDal.Reader_GetString("BBRET_BRANCH", True)
                ' Codes of three characters or fewer are kept as they are, even if they start with
                ' SC or FW.
                If Len(sBANK_BranchNo) > 3 Then
                    'You could end up with a BranchNo like SC123456,Then remove SC from the branchno
                    'FW123456 for Fedwire

                    'Altered 09.12.2013
                    'Examples: SC123456, FW123456
                    'If SC as left part: Interpret SORTCODE, sett rest of string (6 digits) to BranchNo
                    '    If FW as left part: Interpret FEDWIRE, sett rest of string (6 digits) to BranchNo
                    '    Else: Interpret IBAN, use whole string as BranchNo
                    Select Case Left(sBANK_BranchNo, 2)
                        ' For example, "SC123456" gives branch type SortCode and branch number
                        ' "123456". Codes with other prefixes keep the full string and leave the
                        ' branch type unchanged.
                        Case "SC"
                            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                            sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                        Case "FW"
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                            sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                    End Select
                End If
            End If
            If InStr(1, sMySQL, "BBRET_BANKNAME", CompareMethod.Text) > 0 Then
                sBANK_Name = oMyDal.Reader_GetString("BBRET_BANKNAME", True)
            End If
            If InStr(1, sMySQL, "BBRET_BANKADR1", CompareMethod.Text) > 0 Then
                sBANK_Adr1 = oMyDal.Reader_GetString("BBRET_BANKADR1", True)
            End If
            If InStr(1, sMySQL, "BBRET_BANKADR2", CompareMethod.Text) > 0 Then
                sBANK_Adr2 = oMyDal.Reader_GetString("BBRET_BANKADR2", True)
            End If
            If InStr(1, sMySQL, "BBRET_BANKADR3", CompareMethod.Text) > 0 Then
                sBANK_Adr3 = oMyDal.Reader_GetString("BBRET_BANKADR3", True)
            End If
            If InStr(1, sMySQL, "BBRET_BANKCOUNTRYCODE", CompareMethod.Text) > 0 Then
                sBANK_CountryCode = oMyDal.Reader_GetString("BBRET_BANKCOUNTRYCODE", True)
            End If
            ' The literal text "NULL" is treated the same as empty.
            If sBANK_CountryCode = "" Or sBANK_CountryCode = "NULL" Then
                ' Take a chance
                If Not IsNumeric(Left(sE_Account, 2)) And Not EmptyString(sE_Account) Then
                    ' An account that starts with two non-digits, as an IBAN does, supplies its
                    ' first two letters as the country.
                    sBANK_CountryCode = Left(sE_Account, 2)
                ElseIf Not EmptyString(sBANK_SWIFTCode) Then
                    ' Otherwise the country is taken from characters 5-6 of the SWIFT/BIC, where
                    ' that standard places the country code.
                    sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                Else
                    ' Nothing we can do.. hopefully sent in another field in collection.
                End If
            End If

            ' Defaults are domestic charges to the payer and none abroad. They are set here so
            ' that they do not depend on earlier state.
            bMON_ChargeMeDomestic = True
            bMON_ChargeMeAbroad = False
            If InStr(1, sMySQL, "BBRET_ChargesMeDomestic", CompareMethod.Text) > 0 Then
                bMON_ChargeMeDomestic = oMyDal.Reader_GetString("BBRET_ChargesMeDomestic", True)
            End If
            If InStr(1, sMySQL, "BBRET_ChargesMeAbroad", CompareMethod.Text) > 0 Then
                bMON_ChargeMeAbroad = oMyDal.Reader_GetString("BBRET_ChargesMeAbroad", True)
            End If

            ' Under Option Compare Text these cases match regardless of case.
            Select Case oCargo.Special
                Case "LANVITIX_NV"
                    If sPayType = "I" Then
                    Else
                        ' Melles noen ganger Fi-0787Oslo som adressedata.
                        ' Vanskelig å lage ferdig zip bak kulissene i SQL, 
                        ' da vi vet jo (sjeldent) at det er Finland
                        sE_City = UCase(sE_City)
                        ' For example, "FI-00100 X" gives zip "00100" and city "X". Mid(…, 10)
                        ' skips the one separator after the five digits. The check is skipped
                        ' unless those five characters are digits.
                        If Left(sE_City, 3) = "FI-" Then
                            ' Take stand on zip-code, should consist of 5 numbers
                            If vb_Utils.vbIsNumeric(Mid(sE_City, 4, 5), "01234567890") Then
                                sE_Zip = Mid(sE_City, 4, 5)
                                sE_City = Mid(sE_City, 10)
                            End If
                        ElseIf Left(sE_City, 2) = "FI" Then
                            'Take stand on zip-code, should consist of 5 numbers
                            If vb_Utils.vbIsNumeric(Mid(sE_City, 3, 5), "01234567890") Then
                                ' This is the same split without the dash: digits in positions
                                ' 3-7, and the city from position 9.
                                sE_Zip = Mid(sE_City, 3, 5)
                                sE_City = Mid(sE_City, 9)
                            End If
                        End If
                    End If
                Case "MIDEREL LIV HENTDATA", "MIDEREL LIV HENTDATA EXCEL"
                    ' The import format read here is later passed to the invoice through
                    ' ImportFormat.
                    If InStr(1, sMySQL, "BBRET_ImportFormat", CompareMethod.Text) > 0 Then
                        iImportFormat = oMyDal.Reader_GetString("BBRET_ImportFormat", True)
                    End If
                ' This case and the two after it replace the default pay code and set a status
                ' code. That status code is copied to the invoice below.
                Case "SG_REVISJON_SALDO"
                    ' Set defaults
                    sPayCode = "720"
                    sStatusCode = "02"
                Case "SG_SALDO_6401"
                    If InStr(1, sMySQL, "BBRET_NOTIFICATION", CompareMethod.Text) > 0 Then
                        sNotification = oMyDal.Reader_GetString("BBRET_NOTIFICATION", True)
                        ' The notification column is read only when it is selected and non-empty.
                        ' Only then is the notification type set to e-mail with party 4.
                        If Not EmptyString(sNotification) Then
                            sNOTI_NotificationAttention = oMyDal.Reader_GetString("BBRET_NOTIFICATION", True)
                            sNOTI_NotificationType = "EMAIL"
                            iNOTI_NotificationParty = 4
                        End If
                    End If
                    sPayCode = "720"
                    sStatusCode = "02"
                Case "SG_REVISJON_OPENITEMS"
                    sPayCode = "705"
                    sStatusCode = "02"
            End Select

            ' With a profile active, the own account and own reference choose the output file ID
            ' through CheckAccountNo.
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
            End If

            ' Exactly one invoice is added per payment row. The file, profile, cargo, import
            ' format and status code are copied to it before it reads its own columns from the
            ' same reader row.
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.Cargo = oCargo
            oInvoice.ImportFormat = iImportFormat
            oInvoice.StatusCode = sStatusCode
            bReturnValue = False


            'Changed from classic VB
            bTmpReturnValue = oInvoice.ReadDatabase(oMyDal, sMySQL)
            bReturnValue = True


            'If one invoice is added, change the Account amount
            If oInvoice.MON_TransferredAmount = 0 Then
                ' When the invoice's columns give no transferred amount, it takes the payment's
                ' value.
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
            End If

            ' The invoice amount is zeroed here so that its final value comes only from
            ' AddInvoiceAmountOnPayment, which runs after the invoice has its amounts.
            nMON_InvoiceAmount = 0
            AddInvoiceAmountOnPayment()

        Catch ex As System.Exception
            ' The wrapper carries this payment, the import line buffer and the imported file name
            ' along with the original exception.
            Throw New PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))

        End Try


        ' The result is taken from the invoice's own read. If an exception is thrown, this line is
        ' never reached.
        ReadDatabase = bTmpReturnValue

    End Function


End Class
