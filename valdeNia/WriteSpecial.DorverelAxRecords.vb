Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia.Constants
Imports VB = Microsoft.VisualBasic
Imports valdeNia.DataLayer

Partial Module WriteSpecial

    ''' <summary>
    ''' Builds one bank-side line and returns an empty string when the net amount is zero. For
    ''' ALNETRO variants, passing no payment makes the first payment of the batch supply the
    ''' account, dates, paycode and currency.
    ''' </summary>
    Private Function WriteDorverel_AxBankRecord(ByVal sSpecial As String, ByVal oBatch As valdeNia.Batch, ByVal oClient As Client, ByVal sGLAccount As String, ByVal sAccountCurrency As String, ByVal sTransactionDate As String, ByVal oPayment As valdeNia.Payment, ByVal bPostAgainstObservationAccount As Boolean, ByVal sFreetext As String, ByVal sDim1 As String, ByVal sDim2 As String, ByVal sDim3 As String, ByVal sDim4 As String, ByVal sDim5 As String, ByVal sDim6 As String, Optional ByVal bUseFAsTransactionType As Boolean = False) As String
        Dim sLine As String
        Dim dateString As String
        Dim oPayment2 As Payment
        Dim iCounter As Integer
        Dim oInvoice As Invoice
        Dim nEntryAmount As Double
        Dim sI_Account As String
        Dim sDATE_Value As String
        Dim sDATE_Payment As String
        Dim sCurrency As String
        Dim sExchangeRate As String
        Dim sPayCode As String

        iCounter = 0
        nEntryAmount = 0
        sI_Account = ""
        sDATE_Value = ""
        sDATE_Payment = ""
        sCurrency = ""
        sExchangeRate = ""
        sPayCode = ""
        ' ALNETRO and ALNETRO_UK add six dimension columns at the end of the line; other layouts
        ' end after the settlement date.
        If sSpecial = "ALNETRO" Or sSpecial = "ALNETRO_UK" Then

            ' Only one amount
            If oPayment Is Nothing Then  ' Batch, not payment
                sI_Account = Trim$(oBatch.Payments.Item(1).I_Account)
                sDATE_Value = oBatch.Payments.Item(1).DATE_Value
                sDATE_Payment = oBatch.Payments.Item(1).DATE_Payment
                sPayCode = oBatch.Payments.Item(1).PayCode
                If oBatch.Payments.Item(1).PayCode = "901" Or oBatch.Payments.Item(1).PayCode = "902" Then
                    ' Paycode 703 - CREDIT. BUT: (adjustment from bank)
                    sCurrency = sAccountCurrency ' This should probably be adjusted to banks currency, ie in STROEA
                    sExchangeRate = CStr(100)
                    nEntryAmount = 0
                    ' Sum all payments
                    For Each oPayment In oBatch.Payments
                        If oPayment.PayCode = "901" Then
                            nEntryAmount = nEntryAmount - oPayment.MON_LocalAmount
                        Else
                            nEntryAmount = nEntryAmount + oPayment.MON_LocalAmount
                        End If
                    Next oPayment
                Else
                    sCurrency = oBatch.Payments.Item(1).MON_InvoiceCurrency ' If FB we use invoice values
                    sExchangeRate = Trim$(Str(oBatch.Payments.Item(1).MON_LocalExchRate))
                    nEntryAmount = oBatch.Payments.Item(1).MON_LocalAmount
                End If
            Else
                ' If payment is given we have on record for each payment
                sI_Account = Trim$(oPayment.I_Account)
                sDATE_Value = oPayment.DATE_Value
                sDATE_Payment = oPayment.DATE_Payment
                sPayCode = oPayment.PayCode
                sCurrency = oPayment.MON_InvoiceCurrency ' If FB we use invoice values
                sExchangeRate = Trim$(Str(oPayment.MON_LocalExchRate))
                ' A single payment is posted at its invoice amount, and paycode 901 is written as
                ' negative.
                nEntryAmount = oPayment.MON_InvoiceAmount
                If oPayment.PayCode = "901" Then
                    nEntryAmount = nEntryAmount * -1
                End If
            End If

        Else
            ' Account, dates, currency and rate come from the first payment only. The amount is
            ' the batch total, the same on every pass, so an empty batch leaves it at zero and
            ' writes no line.
            For Each oPayment2 In oBatch.Payments
                iCounter = iCounter + 1
                If iCounter = 1 Then

                    sI_Account = Trim$(oPayment2.I_Account)
                    sDATE_Value = oPayment2.DATE_Value
                    sDATE_Payment = oPayment2.DATE_Payment
                    sCurrency = oPayment2.MON_InvoiceCurrency
                    sExchangeRate = Trim$(Str(oPayment2.MON_LocalExchRate))
                    sPayCode = oPayment2.PayCode

                    If sPayCode = "901" Or sPayCode = "902" Then
                        ' Paycode 703 - CREDIT. BUT: (adjustment from bank)
                        sCurrency = sAccountCurrency ' This should probably be adjusted to banks currency, ie in STROEA
                        sExchangeRate = CStr(100)
                    End If
                End If
                nEntryAmount = oBatch.MON_InvoiceAmount
            Next oPayment2
        End If

        sLine = vbNullString
        ' A zero amount returns vbNullString, so the caller gets an empty line instead of a zero
        ' posting.
        If nEntryAmount = 0 Then
            'Invalid, do not export
        Else

            If bUseFAsTransactionType Then
                sLine = "F;;;"
            Else
                sLine = "B;;;"
            End If

            ' A dash after the first character means the account holds dimensions. Segment 1 is
            ' the account, and segments 2 to 7 fill the six dimension columns at the end of the
            ' line.
            If sGLAccount.IndexOf("-") > 0 Then
                sLine = sLine & xDelim(sGLAccount, "-", 1, "", "", "") & ";;"
            Else
                sLine = sLine & sGLAccount & ";;"
            End If
            If sSpecial = "ALNETRO_UK" Then
                dateString = Nothing
                ' 19900101 counts as no date. yyyyMMdd becomes dd.MM.yyyy, so 20150908 gives
                ' 08.09.2015. sTransactionDate is written as passed, without reformatting.
                If sDATE_Payment <> "19900101" Then
                    dateString = Right$(sDATE_Payment, 2) & "." & Mid$(sDATE_Payment, 5, 2) & "." & Left$(sDATE_Payment, 4)
                Else
                    If sDATE_Value <> "19900101" Then
                        dateString = Right$(sDATE_Value, 2) & "." & Mid$(sDATE_Value, 5, 2) & "." & Left$(sDATE_Value, 4)
                    Else
                        dateString = sTransactionDate
                    End If
                End If
                sLine = sLine & dateString & ";"
            Else
                ' First: Must find which transdate
                sLine = sLine & sTransactionDate & ";"
            End If
            ' The decimal separator is always ".", whatever the machine culture.
            sLine = sLine & ConvertFromAmountToString(nEntryAmount, "", ".") & ";"
            ' Semicolons inside a field would shift every later column, so they are turned into
            ' commas.
            sLine = sLine & Replace((sCurrency), ";", ",") & ";"
            ' A rate of 0 (not set) and a rate of 100 are both written as 100. Str gives a "."
            ' decimal, and Trim drops its leading space.
            If sExchangeRate = "0" Or sExchangeRate = "100" Then
                sLine = sLine & "100;;"
            Else
                sLine = sLine & sExchangeRate & ";;"
            End If

            ' Enhancement for Dorverel North AX export file
            ' 1. -if use R kontering after observation account = Debet
            ' 2. Kredit column need to be connected to the Observationaccount. This can be done by adding
            '    the Observation account in the match_ID on all the invoice record. Then you will have debet
            '    and credit connected.
            ' Typ enkel ändring. Måste spela in ny variant så man sätter match_ID på Kredit. Om man bocka i den
            ' så ska även Debet bockas i.
            If sPayCode = "901" Or sPayCode = "902" Then
                ' For payllines including "move postings" (Both regular and credit cardfees
                ' Do not add payment/invoice amount to match_ID.
                If bPostAgainstObservationAccount Then ' 20091111
                    sLine = sLine & Replace(sFreetext, ";", ",") & ";"
                Else
                    sLine = sLine & "Netting;"
                End If
            Else
                If bPostAgainstObservationAccount Then ' 20091111
                    sLine = sLine & Replace(sFreetext, ";", ",") & ";"
                Else
                    sLine = sLine & Replace(oBatch.REF_Bank, ";", ",") & ";"
                End If
            End If

            ' Temporary change:
            sLine = sLine & sPayCode & ";;;;;;;;;;;"

            ' Do we make the SettlemntAmount?
            sLine = sLine & ";"

            ' The settlement date falls back to today's date, not to sTransactionDate as the UK
            ' transaction date does.
            dateString = Nothing
            If sDATE_Payment <> "19900101" Then
                dateString = Right$(sDATE_Payment, 2) & "." & Mid$(sDATE_Payment, 5, 2) & "." & Left$(sDATE_Payment, 4)
            Else
                If sDATE_Value <> "19900101" Then
                    dateString = Right$(sDATE_Value, 2) & "." & Mid$(sDATE_Value, 5, 2) & "." & Left$(sDATE_Value, 4)
                Else
                    dateString = Format(Now(), "dd.MM.yyyy")
                End If
            End If
            sLine = sLine & dateString
            If sSpecial = "ALNETRO" Or sSpecial = "ALNETRO_UK" Then
                ' New 08.09.2015 - Hardcode dim 1 for AX
                '      PRMACCBANKACCTUSER
                ' Hardcode dim 2 for AX
                '      PRMACCSTZ_KAR
                ' Hardcode Dim5 for AX
                '      PRMACCEXT
                If sGLAccount.IndexOf("-") > 0 Then
                    sLine = sLine & ";" & xDelim(sGLAccount, "-", 2, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 3, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 4, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 5, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 6, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 7, "", "", "")
                Else
                    sLine = sLine & ";" & sDim1 & ";"
                    sLine = sLine & sDim2 & ";"
                    sLine = sLine & sDim3 & ";"
                    sLine = sLine & sDim4 & ";"
                    sLine = sLine & sDim5 & ";"
                    sLine = sLine & sDim6
                End If

            End If
        End If

        WriteDorverel_AxBankRecord = sLine

    End Function

    ''' <summary>
    ''' Builds one general-ledger line, always of type F. MATCH_ID is read as dash-separated
    ''' segments: account, then values reused in later columns.
    ''' </summary>
    Private Function WriteDorverel_AxGLRecord(ByVal sSpecial As String, ByVal oPayment As valdeNia.Payment, ByVal oInvoice As valdeNia.Invoice, ByVal oClient As Client, ByVal sTransactionDate As String, Optional ByVal bPostAgainstObservationAccount As Boolean = False, Optional ByVal sGLAccount As String = "") As String
        Dim sLine As String
        Dim dateString As String
        Dim oInvoice2 As Invoice
        Dim i As Integer
        Dim nPaymentNo As Double
        Dim sFreetext As String

        sLine = Nothing

        sLine = "F;;;"
        ' 17.10.2008 - Changed to from GLAccount to Observationaccount from profile

        If bPostAgainstObservationAccount Then
            sLine = sLine & sGLAccount & ";"
        Else
            ' Without an observation account, segment 1 of MATCH_ID is the ledger account and
            ' segment 2 fills the next column.
            sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "") & ";"
        End If

        If bPostAgainstObservationAccount Then
            sLine = sLine & ";"
        Else
            If Not EmptyString(xDelim(oInvoice.MATCH_ID, "-", 2, "", "", "")) Then
                sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 2, "", "", "") & ";"
            Else
                sLine = sLine & ";"
            End If
        End If

        If sSpecial = "ALNETRO_UK" Then
            dateString = Nothing
            If oPayment.DATE_Payment <> "19900101" Then
                dateString = Right$(oPayment.DATE_Payment, 2) & "." & Mid$(oPayment.DATE_Payment, 5, 2) & "." & Left$(oPayment.DATE_Payment, 4)
            Else
                If oPayment.DATE_Value <> "19900101" Then
                    dateString = Right$(oPayment.DATE_Value, 2) & "." & Mid$(oPayment.DATE_Value, 5, 2) & "." & Left$(oPayment.DATE_Value, 4)
                Else
                    dateString = sTransactionDate
                End If
            End If
            sLine = sLine & dateString & ";"
        Else
            sLine = sLine & sTransactionDate & ";"
        End If
        ' With an observation account, the netted payment amount is posted and 901 is negative.
        ' Otherwise the invoice amount takes the opposite sign to the bank line, so a payment of
        ' 1000 against an invoice of 1000 gives +1000 and -1000. For 901 both signs flip.
        If bPostAgainstObservationAccount Then
            If oPayment.PayCode = "901" Then ' A credit should always be negetiv
                ' new 07.09.2015
                ' Must show netted amount, not invoiceamount
                sLine = sLine & ConvertFromAmountToString(oPayment.MON_InvoiceAmount * -1, "", ".") & ";"
            Else
                sLine = sLine & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ".") & ";"
            End If
        Else
            If oPayment.PayCode = "901" Then
                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & ";"
            Else
                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ".") & ";"
            End If
        End If
        sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
        ' Under Option Strict Off the rate is compared as a number, so 0 and 100 both write 100.
        If oPayment.MON_LocalExchRate = "0" Or oPayment.MON_LocalExchRate = "100" Then
            sLine = sLine & "100;;"
        Else
            sLine = sLine & Trim$(Str(oPayment.MON_LocalExchRate)) & ";;"
        End If
        ' We build the freetext out of all freetexts on the invoice (min vers)
        sFreetext = ""
        ' Against the observation account, the text comes from all original invoices on the
        ' payment. Otherwise it comes from this invoice only.
        If bPostAgainstObservationAccount Then
            ' We want to send freetext from ORIGINAL invoices only
            For Each oInvoice2 In oPayment.Invoices
                If oInvoice2.MATCH_Original Then
                    For i = 1 To oInvoice2.Freetexts.Count
                        sFreetext = sFreetext & oInvoice2.Freetexts.Item(i).Text
                    Next i
                End If
            Next oInvoice2
        Else
            For i = 1 To oInvoice.Freetexts.Count
                sFreetext = sFreetext & oInvoice.Freetexts.Item(i).Text
            Next i
        End If
        ' The voucher number follows a space, so the text starts with a space when no invoice text
        ' exists.
        sFreetext = sFreetext & " " & Trim$(oPayment.VoucherNo)
        sFreetext = Replace((sFreetext), ";", ",")
        ' The free text is cut to 60 characters after the semicolons are replaced.
        sLine = sLine & Left$(Replace((sFreetext), ";", ","), 60) & ";"

        sLine = sLine & ";;;;;;;;;;;"
        ' Do we make the SettlemntAmount?
        If bPostAgainstObservationAccount Then
            sLine = sLine & ";"
        Else
            ' Segment 3 of MATCH_ID is written here and again as the second dimension below.
            If Not EmptyString(xDelim(oInvoice.MATCH_ID, "-", 3, "", "", "")) Then
                sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 3, "", "", "") & ";"
            Else
                sLine = sLine & ";"
            End If
        End If

        dateString = Nothing
        If oPayment.DATE_Payment <> "19900101" Then
            dateString = Right$(oPayment.DATE_Payment, 2) & "." & Mid$(oPayment.DATE_Payment, 5, 2) & "." & Left$(oPayment.DATE_Payment, 4)
        Else
            If oPayment.DATE_Value <> "19900101" Then
                dateString = Right$(oPayment.DATE_Value, 2) & "." & Mid$(oPayment.DATE_Value, 5, 2) & "." & Left$(oPayment.DATE_Value, 4)
            Else
                dateString = Format(Now(), "dd.MM.yyyy")
            End If
        End If
        sLine = sLine & dateString

        If sSpecial = "ALNETRO" Or sSpecial = "ALNETRO_UK" Then
            ' New 08.09.2015 - Hardcode dim 1 for AX
            '      PRMACCBANKACCTUSER
            ' Hardcode dim 2 for AX
            '      PRMACCSTZ_KAR
            ' Hardcode Dim5 for AX
            '      PRMACCEXT
            If bPostAgainstObservationAccount Then
                If sGLAccount.IndexOf("-") > 0 Then
                    sLine = sLine & ";" & xDelim(sGLAccount, "-", 2, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 3, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 4, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 5, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 6, "", "", "") & ";"
                    sLine = sLine & xDelim(sGLAccount, "-", 7, "", "", "")
                Else
                    ' Put an empty dimension on GL posts, these correspont to observationaccount-dim
                    sLine = sLine & ";;;;;;"
                End If
            Else
                If oInvoice.MATCH_ID.IndexOf("-") > 0 Then
                    sLine = sLine & ";" & xDelim(oInvoice.MATCH_ID, "-", 2, "", "", "") & ";"
                    sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 3, "", "", "") & ";"
                    sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 4, "", "", "") & ";"
                    sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 5, "", "", "") & ";"
                    sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 6, "", "", "") & ";"
                    sLine = sLine & xDelim(oInvoice.MATCH_ID, "-", 7, "", "", "")
                Else
                    sLine = sLine & ";" & oInvoice.Dim1.Trim() & ";"
                    sLine = sLine & oInvoice.Dim2.Trim() & ";"
                    sLine = sLine & oInvoice.Dim3.Trim() & ";"
                    sLine = sLine & oInvoice.Dim4.Trim() & ";"
                    sLine = sLine & oInvoice.Dim5.Trim() & ";"
                    sLine = sLine & oInvoice.Dim6.Trim()
                End If
            End If
        End If


        WriteDorverel_AxGLRecord = sLine

    End Function

End Module
