' Builds one record-type 1 text line for a single invoice of a payment, as a run of fixed-width
' fields, each normally followed by one space. The line opens with the shared prefix from
' WriteRalnoFenStartOfRecord. Next comes a transaction type chosen from the country in the
' receiving bank's SWIFT code and from the pay code. Dates, amounts, receiver, reference and
' structured-info fields follow. Invoices with one particular CustomerNo take several fields from
' the semicolon-separated Extra1 text instead. Option Compare Text makes every string comparison
' here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Partial Module WriteSpecial

    ''' <summary>
    ''' The function assigns none of its ByRef arguments itself. sAmountToUse is copied in as text,
    ''' only zero-padded to 15, so the caller must pass it already formatted.
    ''' </summary>
    Private Function WriteRalnoFenRecordtype1(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef sAmountToUse As String, ByRef sDateTimeStamp As String, ByRef dInvoiceCounter As Double) As String
        Dim sLine As String = ""
        Dim sDate1 As String
        Dim sDate2 As String
        Dim bSpecialTreatment As Boolean = False

        ' Record type "1" is passed to the shared prefix builder together with the time stamp and
        ' invoice counter, and every field below is appended after that prefix.
        sLine = WriteRalnoFenStartOfRecord(oPayment, sDateTimeStamp, dInvoiceCounter, "1")
        bSpecialTreatment = True

        Dim sTransactionType As String
        ' Characters 5 and 6 of a BIC are its country code. An empty or short code gives an empty
        ' Mid result and falls through to the final default.
        If Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "NO" Then
            If oPayment.PayType = "I" Then
                'International payments
                sTransactionType = "60"
            Else
                Select Case oPayment.PayCode
                    'Salary/PnC
                    Case "510"
                        ' In the 510, 601, 629 and default branches, a non-Nets account type
                        ' overrides the pay code and gives 50. Only Nets accounts get the
                        ' pay-code-specific type.
                        If oPayment.I_AccountType <> BabelFiles.AccountType.NO_Nets Then
                            sTransactionType = "50"
                        Else
                            sTransactionType = "30"
                            ' iType30 and iType40 are counters held outside this function. They
                            ' are bumped each time type 30 or 40 is chosen here.
                            iType30 = iType30 + 1
                        End If
                    Case "511"
                        'Supplier/Customer
                        sTransactionType = "40"
                        iType40 = iType40 + 1
                    Case "518"
                        sTransactionType = "31"
                    Case "611"
                        sTransactionType = "32"
                    Case "601" 'Group payments
                        If oPayment.I_AccountType <> BabelFiles.AccountType.NO_Nets Then
                            sTransactionType = "50"
                        Else
                            sTransactionType = "33"
                        End If
                    Case "602" 'Group payments
                        sTransactionType = "34"
                    Case "629" ' Group payments salary
                        If oPayment.I_AccountType <> BabelFiles.AccountType.NO_Nets Then
                            sTransactionType = "50"
                        Else
                            ' Both branches give 40 and count it, so for pay code 629 on a Nets
                            ' account the structured-info type does not change the result.
                            If oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice Or oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoiceRetrievedFromKID Or oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoiceRetrievedFromMessage Then
                                sTransactionType = "40"
                                iType40 = iType40 + 1
                            Else
                                sTransactionType = "40"
                                iType40 = iType40 + 1
                            End If
                        End If
                    Case Else
                        If oPayment.I_AccountType <> BabelFiles.AccountType.NO_Nets Then
                            sTransactionType = "50"
                        Else
                            sTransactionType = "33"
                        End If
                End Select
            End If
        ElseIf Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "SE" Then
            'Swedish clearing
            If EmptyString(oInvoice.Unique_Id) Then
                ' Swedish receivers get 70 whether or not the invoice has a Unique_Id.
                sTransactionType = "70"
            Else
                sTransactionType = "70"
            End If
        ElseIf Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "DK" Then
            sTransactionType = "60"
        ElseIf Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "FI" Then
            sTransactionType = "60"
        ElseIf Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "DE" Then
            sTransactionType = "60"
        ElseIf Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "GB" Then
            sTransactionType = "60"
        Else
            ' Every other country, including an unmatched or missing code, gets 60, the same as
            ' international payments.
            sTransactionType = "60"
        End If

        ' The type is right-aligned in three characters, so 40 becomes " 40" before the separator.
        sLine = sLine & PadLeft(sTransactionType, 3, " ") & " "

        ' Dates are expected as eight-character YYYYMMDD text and are sliced into YYYY-MM-DD. The
        ' slicing does not check the length.
        sDate1 = Left(oPayment.DATE_Value, 4) & "-" & Mid(oPayment.DATE_Value, 5, 2) & "-" & Right(oPayment.DATE_Value, 2)
        sDate2 = Left(oPayment.DATE_Payment, 4) & "-" & Mid(oPayment.DATE_Payment, 5, 2) & "-" & Right(oPayment.DATE_Payment, 2)
        sLine = sLine & sDate1 & " "
        sLine = sLine & sDate2 & " "
        ' The value date fills both the first and third date columns, with the payment date
        ' between them.
        sLine = sLine & sDate1 & " "
        sLine = sLine & PadLeft(sAmountToUse, 15, "0") & " "
        sLine = sLine & PadLeft(Trim(TranslateToSignedAmount(oPayment.MON_OriginallyPaidAmount, "RALNOFEN")), 15, "0") & " "
        sLine = sLine & PadLeft(oPayment.MON_OriginallyPaidCurrency, 3, " ") & " "
        sLine = sLine & PadLeft(oPayment.MON_AccountExchRate, 11, "0") & " "
        sLine = sLine & PadLeft(Trim(TranslateToSignedAmount(oPayment.MON_ChargesAmount, "RALNOFEN")), 13, "0") & " "
        sLine = sLine & PadRight(oPayment.E_Account, 35, " ") & " "

        ' For this customer number, the 8-character column comes from the fourth
        ' semicolon-separated field of Extra1. Other invoices use MATCH_ClientNo. An empty source
        ' leaves eight blanks.
        If oInvoice.CustomerNo = "LINDORFF" Then
            If Not EmptyString(xDelim(oInvoice.Extra1, ";", 4, "", "", "")) Then
                sLine = sLine & PadRight(xDelim(oInvoice.Extra1, ";", 4, "", "", ""), 8, " ") & " "
            Else
                sLine = sLine & Space(8) & " "
            End If
        Else
            If Not EmptyString(oInvoice.MATCH_ClientNo) Then
                sLine = sLine & PadRight(oInvoice.MATCH_ClientNo, 8, " ") & " "
            Else
                sLine = sLine & Space(8) & " "
            End If
        End If

        sLine = sLine & PadRight(ChangeCharactersRalnoFen(oPayment.E_Name), 35, " ") & " "
        sLine = sLine & PadRight(ChangeCharactersRalnoFen(oPayment.E_Adr1), 35, " ") & " "
        sLine = sLine & PadRight(ChangeCharactersRalnoFen(oPayment.E_Adr2), 35, " ") & " "
        sLine = sLine & PadRight(ChangeCharactersRalnoFen(oPayment.E_Adr3), 35, " ") & " "
        sLine = sLine & PadRight(oPayment.E_Zip, 9, " ") & " "
        sLine = sLine & PadRight(ChangeCharactersRalnoFen(oPayment.E_City), 35, " ") & " "
        sLine = sLine & PadRight(ChangeCharactersRalnoFen(oPayment.E_CountryCode), 3, " ") & " "
        ' Leading zeros are removed from the organisation number before it is left-aligned in 17
        ' characters.
        sLine = sLine & PadRight(RemoveLeadingCharacters(oPayment.e_OrgNo, "0"), 17, " ") & " "
        sLine = sLine & PadRight(oPayment.REF_Bank1, 25, " ") & " "
        ' This 25-character column is always blank.
        sLine = sLine & Space(25) & " "

        ' This test uses I_CountryCode rather than the SWIFT code used for the transaction type.
        ' For SE, Unique_Id is written only when the structured type is KID. Elsewhere any
        ' non-empty Unique_Id is written.
        If oPayment.I_CountryCode = "SE" Then
            'Swedish clearing
            If EmptyString(oInvoice.Unique_Id) Then
                sLine = sLine & Space(25) & " "
            Else
                If oInvoice.TypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID Then
                    sLine = sLine & PadRight(oInvoice.Unique_Id, 25, " ") & " "
                Else
                    sLine = sLine & Space(25) & " "
                End If
            End If
        Else
            If EmptyString(oInvoice.Unique_Id) Then
                sLine = sLine & Space(25) & " "
            Else
                sLine = sLine & PadRight(oInvoice.Unique_Id, 25, " ") & " "
            End If
        End If

        ' The payer name is the second Extra1 field for the special customer number and I_Name
        ' otherwise. Both pass through ChangeCharactersRalnoFen and fill 35 characters.
        If oInvoice.CustomerNo = "LINDORFF" Then
            'Navn på betaler
            If Not EmptyString(xDelim(oInvoice.Extra1, ";", 2, "", "", "")) Then
                sLine = sLine & PadRight(ChangeCharactersRalnoFen(xDelim(oInvoice.Extra1, ";", 2, "", "", "")), 35, " ") & " "
            Else
                sLine = sLine & Space(35) & " "
            End If
        Else
            sLine = sLine & PadRight(ChangeCharactersRalnoFen(oPayment.I_Name), 35, " ") & " "
        End If
        'Char(58) is ":"

        sLine = sLine & PadLeft(Right(Replace(oPayment.REF_Bank2, Chr(42), Chr(58)), 10), 10, "0") & " "
        ' The batch bank reference is right-aligned in 15 characters with leading zeros.
        sLine = sLine & PadLeft(oBatch.REF_Bank, 15, "0") & " "
        If oInvoice.CustomerNo = "LINDORFF" Then
            ' Extra1 fields 5 to 9 are amounts. Commas are removed, so "1,250" becomes "1250",
            ' then CDbl converts the text and TranslateToSignedAmount signs it before zero-padding
            ' to 13. Non-numeric text makes CDbl throw, and then no line is returned. An empty
            ' field writes thirteen zeros.
            If Not EmptyString(xDelim(oInvoice.Extra1, ";", 5, "", "", "")) Then
                sLine = sLine & PadLeft(Trim(TranslateToSignedAmount(CDbl(Replace(xDelim(oInvoice.Extra1, ";", 5, "", "", ""), ",", "")), "RALNOFEN")), 13, "0") & " "
            Else
                sLine = sLine & "0000000000000 "
            End If
            If Not EmptyString(xDelim(oInvoice.Extra1, ";", 6, "", "", "")) Then
                sLine = sLine & PadLeft(Trim(TranslateToSignedAmount(CDbl(Replace(xDelim(oInvoice.Extra1, ";", 6, "", "", ""), ",", "")), "RALNOFEN")), 13, "0") & " "
            Else
                sLine = sLine & "0000000000000 "
            End If
            If Not EmptyString(xDelim(oInvoice.Extra1, ";", 7, "", "", "")) Then
                sLine = sLine & PadLeft(Trim(TranslateToSignedAmount(CDbl(Replace(xDelim(oInvoice.Extra1, ";", 7, "", "", ""), ",", "")), "RALNOFEN")), 13, "0") & " "
            Else
                sLine = sLine & "0000000000000 "
            End If
            If Not EmptyString(xDelim(oInvoice.Extra1, ";", 8, "", "", "")) Then
                sLine = sLine & PadLeft(Trim(TranslateToSignedAmount(CDbl(Replace(xDelim(oInvoice.Extra1, ";", 8, "", "", ""), ",", "")), "RALNOFEN")), 13, "0") & " "
            Else
                sLine = sLine & "0000000000000 "
            End If
            If Not EmptyString(xDelim(oInvoice.Extra1, ";", 9, "", "", "")) Then
                sLine = sLine & PadLeft(Trim(TranslateToSignedAmount(CDbl(Replace(xDelim(oInvoice.Extra1, ";", 9, "", "", ""), ",", "")), "RALNOFEN")), 13, "0") & " "
            Else
                sLine = sLine & "0000000000000 "
            End If
            ' Field 1 is stripped of commas and left-aligned in 9 characters, without numeric
            ' conversion.
            If Not EmptyString(xDelim(oInvoice.Extra1, ";", 1, "", "", "")) Then
                sLine = sLine & PadRight(Replace(xDelim(oInvoice.Extra1, ";", 1, "", "", ""), ",", ""), 9, " ") & " "
            Else
                sLine = sLine & New String(" ", 9) & " "
            End If
        Else
            ' Other customers get five zero amount columns and a blank 9-character column, keeping
            ' the same layout as the branch above.
            sLine = sLine & "0000000000000 " 'Brukerens/ klientens ID
            sLine = sLine & "0000000000000 " 'Fakturanr
            sLine = sLine & "0000000000000 " 'Fakturabeløp
            sLine = sLine & "0000000000000 " 'Tilleggs ID
            sLine = sLine & "0000000000000 " 'Skattekontonr.
            sLine = sLine & Space(9) & " "
        End If

        ' The payment's invoice amount goes through the same signed-amount translation and is
        ' zero-padded to 15.
        sLine = sLine & PadLeft(Trim(TranslateToSignedAmount(oPayment.MON_InvoiceAmount, "RALNOFEN")), 15, "0") & " "

        ' These two optional columns are always blank and carry no separator, so five blanks come
        ' directly before the J/N flag.
        sLine = sLine & Space(3) 'Avdelingsnr. (frivillig)
        sLine = sLine & Space(2) 'Tilgjengelig til bankinternt bruk kode (frivillig)
        ' J means the payment holds more than one invoice. One or zero invoices gives N.
        If oPayment.Invoices.Count > 1 Then
            sLine = sLine & "J "
        Else
            sLine = sLine & "N "
        End If

        ' The last field is a structured-info type number, right-aligned in two characters with no
        ' trailing separator. Str adds a leading space before non-negative numbers, and Trim
        ' removes it before padding. The special customer number always writes the
        ' StructureTypeInvoice value.
        If oInvoice.CustomerNo = "LINDORFF" Then
            sLine = sLine & PadLeft(Trim(Str(BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice)), 2, " ")
        Else
            ' A type at or below StructureTypeUnknown is written as Unknown only when InvoiceNo is
            ' also empty. When an invoice number is present, the invoice's own type value is
            ' written.
            If oInvoice.TypeOfStructuredInfo <= BabelFiles.TypeOfStructuredInfo.StructureTypeUnknown And EmptyString(oInvoice.InvoiceNo) Then
                sLine = sLine & PadLeft(Trim(Str(BabelFiles.TypeOfStructuredInfo.StructureTypeUnknown)), 2, " ")
            Else
                sLine = sLine & PadLeft(Trim(Str(oInvoice.TypeOfStructuredInfo)), 2, " ")
            End If
        End If

        ' The assembled line is returned to the caller. Nothing is written out here.
        WriteRalnoFenRecordtype1 = sLine

    End Function

End Module
