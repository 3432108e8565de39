' Parses one payment from an MT940 bank statement into this Payment, using the class's shared
' import buffer, file and amount, reference and name fields. ReadMT940 normally starts on a :61:
' statement line. From it, the method takes dates, sign, amount, transaction code and references,
' then reads on. The :86: information line that follows is turned into an Invoice, and its
' Freetext entries and counterparty fields come from whichever :86: layout is recognised. A second
' :61: line, or a :62F/:62M balance line, ends a payment that had no :86: line; that line stays in
' the buffer. Values parsed from the :61: line persist in fields until the Invoice is built later
' in the same call.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text.Encoding
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports Scripting
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary

Partial Public Class Payment

    ''' <summary>
    ''' Returns the text of the line that completed the payment: the :86: line after its "?"
    ''' handling, the "#"-free /DC/ line, or the :61:/:62 line that closed a payment without :86:.
    ''' It stays unassigned if the stream ends first. Parsing begins with whatever line is already
    ''' in sImportLineBuffer.
    ''' </summary>
    Private Function ReadMT940() As String

        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bContinue As Boolean
        Dim bInvoice As Boolean
        Dim bCreditAdvice As Boolean
        Dim bDebitAdvice As Boolean
        ' Shift added to the base positions 11, 12 and 16 of the :61: line; it is reset to 0 at
        ' the top of each pass and grows with the optional parts and the amount length.
        Dim nPos As Short
        Dim bDebit As Boolean
        Dim nx As Short
        Dim ny As Short
        Dim nz As Short
        Dim sAmount As String
        Dim bFound As Boolean
        Dim sText As String
        Dim bFinished As Boolean
        ' Scratch string: first the :86: line with # turned into spaces, then a working copy for
        ' the name search, then the code of the /DC/ section being collected.
        Dim sLine86 As String
        Dim sLine86Original As String
        ' The :86: line with every # removed, later reused for the code just found while scanning
        ' /DC/ sections.
        Dim sCleanLine As String
        ' One column per /DC/ section: row 0 holds the two-letter code, row 1 the 1-based start of
        ' its text in sLine86Original, and row 2 its length. Only the last dimension is grown, as
        ' ReDim Preserve requires.
        Dim aMT940_details(,) As String
        Dim i As Integer
        ' Set once a :61: line has been parsed in this call; a second :61: or a balance line while
        ' it is set means the earlier transaction had no :86: line.
        Dim bCRAdvice As Boolean
        ' Trimmed copy of the last parsed :61: line, saved just before the next record is read;
        ' its text from 16 + nRefPos is reused as freetext.
        Dim sLine61 As String
        ' Copy of nPos after the :61: parse, so 16 + nRefPos is where the own reference starts in
        ' sLine61; 0 means no :61: was parsed in this call.
        Dim nRefPos As Short
        Dim bDC As Boolean
        ' Scratch string reused for reference text, the /OCMT/ amount, the exchange rate and the
        ' :61: freetext.
        Dim sSEK_Amount As String
        Dim sLineType As String

        ' bInvoice is never reset inside the loop; once set, the loop ends at the bottom of that
        ' pass.
        bInvoice = False

        sFormatType = "MT940"
        ' Each pass handles the line in sImportLineBuffer; only a first :61: line sets bContinue,
        ' so only then is the next record read at the bottom of the pass.
        Do 'Lese enkeltpayments

            'Setter default verdier
            bContinue = False
            bCreditAdvice = False
            bDebitAdvice = False
            nPos = 0
            bDebit = False

            ' Under Option Compare Text, this tag check and the other string comparisons in the
            ' method ignore letter case.
            sLineType = Mid(sImportLineBuffer, 1, 4)

            If sLineType = ":61:" Then
                ' A second :61: while the previous one is still open: the invoice for the previous
                ' transaction is built from the amounts and references still in the fields, and
                ' the new :61: line is left in the buffer for the next payment.
                If bCRAdvice Then
                    'First add the invoice of the previous :61: line
                    oInvoice = oInvoices.Add("")
                    oInvoice.VB_Profile = oProfile 'Used for Avstemming
                    oInvoice.MON_InvoiceAmount = CDbl(Trim(nMON_InvoiceAmount))
                    'Check amount
                    If sStatusCode = "02" Then
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.MON_AccountAmount = nMON_AccountAmount
                    End If
                    oInvoice.ImportFormat = iImportFormat

                    'If the :61: line is stored, add its references as freetext
                    If Left(sLine61, 4) = ":61:" Then
                        sSEK_Amount = sREF_Bank1.Replace("  ", "")
                        If Not EmptyString(sSEK_Amount) Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(Left(sSEK_Amount, 40))
                            If Len(sSEK_Amount) > 40 Then
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = Trim(Mid(sSEK_Amount, 41, 40))
                            End If
                        ElseIf nRefPos > 0 Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(Mid(sLine61, 16 + nRefPos))
                        End If

                    End If

                    ' bContinue stays False, so the new :61: line is not consumed; bInvoice ends
                    ' the loop, and the :61: line is returned through sLine86Original.
                    bContinue = False
                    bCreditAdvice = False
                    bDebitAdvice = False
                    bInvoice = True
                    sLine86Original = sImportLineBuffer

                Else

                    ' First :61: of this payment: the reference offset is reset and an open
                    ' transaction is marked.
                    nRefPos = 0
                    bCRAdvice = True

                    'Setting BalanceDate and Payment Date
                    dDATE_Value = DateSerial(CInt("20" & Mid(sImportLineBuffer, 5, 2)), CInt(Mid(sImportLineBuffer, 7, 2)), CInt(Mid(sImportLineBuffer, 9, 2)))
                    ' dDATE_Value comes from positions 5-10 read as YYMMDD with the century fixed
                    ' at 20. A digit at position 11 marks the optional MMDD entry date, which
                    ' takes the year of the value date and shifts every later field by nPos = 4.
                    If IsNumeric(Mid(sImportLineBuffer, 11, 1)) Then
                        'Date Payment_Date First
                        nPos = 4
                        dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 5, 2)), CInt(Mid(sImportLineBuffer, 11, 2)), CInt(Mid(sImportLineBuffer, 13, 2)))
                    Else
                        'Setting Date Payment as Date Value
                        dDate_Payment = dDATE_Value
                    End If

                    ' An R before the C/D mark is a reversal and inverts the sign: RC counts as a
                    ' debit and RD as a credit. Any character other than C after the optional R is
                    ' treated as D.
                    bDC = False
                    If Mid(sImportLineBuffer, 11 + nPos, 1) = "R" Then
                        nPos = nPos + 1
                        bDC = True
                    End If
                    If Mid(sImportLineBuffer, 11 + nPos, 1) = "C" Then
                        If bDC Then
                            bDebit = True
                        Else
                            bDebit = False
                        End If
                    Else 'D
                        If bDC Then
                            bDebit = False
                        Else
                            bDebit = True
                        End If
                    End If
                    ' A non-digit right after the mark is skipped as the third letter of a
                    ' currency code.
                    If Not IsNumeric(Mid(sImportLineBuffer, 12 + nPos, 1)) Then
                        nPos = nPos + 1
                    Else
                    End If
                    'Handling of transfer amount
                    nx = CShort(InStr(12 + nPos, sImportLineBuffer, ",", CompareMethod.Text))
                    If nx = 0 Then
                        Err.Raise(1, "ReadMT940,", "No amount found")
                    Else
                        sAmount = Mid(sImportLineBuffer, 12 + nPos, nx + 3 - 12 - nPos)
                        ' nPos is moved past the amount so that 12 + nPos points at the
                        ' transaction type code; the corrections below step back over characters
                        ' that were not decimals.
                        nPos = nPos + Len(sAmount)

                        ' Example: "100,NT" (no decimals, transaction code follows) becomes
                        ' "100,00" and nPos goes back 2; "100,5N" becomes "100,50" and nPos goes
                        ' back 1.
                        If Not vb_Utils.vbIsNumeric(Mid(sAmount, Len(sAmount) - 1, 1), "0123456789") Then
                            sAmount = Left(sAmount, Len(sAmount) - 2) & "00"
                            nPos = nPos - 2
                        Else
                            If Not vb_Utils.vbIsNumeric(Right(sAmount, 1), "0123456789") Then
                                sAmount = Left(sAmount, Len(sAmount) - 1) & "0"
                                nPos = nPos - 1
                            End If
                        End If
                        nMON_TransferredAmount = CDbl(ConvertToAmount(sAmount, "", ",", False, False))

                        ' Debits are stored as negative amounts, except in the IDEA import format,
                        ' which keeps them positive.
                        If bDebit Then
                            If iImportFormat <> valdeNia.BabelFiles.FileType.IDEA Then
                                nMON_TransferredAmount = nMON_TransferredAmount * -1
                            End If
                        End If
                        ' Until /OCMT/ says otherwise, every amount equals the transferred amount
                        ' and every currency is the account currency.
                        bAmountSetTransferred = True
                        nMON_AccountAmount = nMON_TransferredAmount
                        nMON_InvoiceAmount = nMON_TransferredAmount
                        nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                        sMON_TransferCurrency = sMON_AccountCurrency
                        sMON_InvoiceCurrency = sMON_AccountCurrency
                        sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency
                    End If
                    ' The four characters after the amount, such as NTRF, go to bbSetPayCode to
                    ' set sPayCode.
                    sPayCode = bb_utils.bbSetPayCode(Mid(sImportLineBuffer, 12 + nPos, 4), "", "MT940", True, String.Empty, String.Empty, BabelFiles.CountryName.Unknown, String.Empty, BabelFiles.Bank.No_Bank_Specified)

                    sPayType = "D"

                    ' The own reference runs from 16 + nPos up to "//". The bank reference follows
                    ' and is cut at its first "/" unless that "/" is its first character;
                    ' REF//BANKREF gives REF and BANKREF. Without "//", both keep their earlier
                    ' values.
                    nx = CShort(InStr(16 + nPos, sImportLineBuffer, "//", CompareMethod.Text))
                    If nx > 0 Then
                        sREF_Own = Mid(sImportLineBuffer, 16 + nPos, nx - 16 - nPos)
                        sREF_Bank1 = Mid(sImportLineBuffer, nx + 2)
                        If sREF_Bank1.IndexOf("/") > 0 Then
                            sREF_Bank1 = sREF_Bank1.Substring(0, sREF_Bank1.IndexOf("/"))
                        End If
                    End If
                    ' Saved so the reference part of the :61: line can be found again in sLine61
                    ' when the invoice is built.
                    nRefPos = nPos

                    ' The 0-based IndexOf plus 7 gives Mid the 1-based position just after
                    ' "/OCMT/"; the value runs to the next "/". A three-character non-numeric
                    ' prefix is the original currency, so EUR1234,56 gives currency EUR and amount
                    ' text 1234,56.
                    If sImportLineBuffer.IndexOf("/OCMT/") > 0 Then
                        'Insert Foreign Amount
                        sSEK_Amount = Mid(sImportLineBuffer, sImportLineBuffer.IndexOf("/OCMT/") + 7)
                        sSEK_Amount = Left(sSEK_Amount, sSEK_Amount.IndexOf("/"))
                        'Does we have a currency into the foreign amount
                        If Not IsNumeric(sSEK_Amount.Substring(0, 3)) Then
                            sMON_OriginallyPaidCurrency = sSEK_Amount.Substring(0, 3)
                            sSEK_Amount = sSEK_Amount.Substring(3)
                        End If
                        nMON_OriginallyPaidAmount = CDbl(ConvertToAmount(sSEK_Amount, "", ",.", True, False))
                        'For some banks where original amount in foreign amount is different and meaning less maybe,
                        ' put the NOK amountin the foreign amount fields as well
                        If oCargo.Special = "RENLETIA_RETURN" Then
                            nMON_InvoiceAmount = nMON_OriginallyPaidAmount
                            sMON_InvoiceCurrency = sMON_OriginallyPaidCurrency
                            nMON_TransferredAmount = nMON_OriginallyPaidAmount
                            sMON_TransferCurrency = sMON_OriginallyPaidCurrency
                        End If

                        'Having the foreign amount, maybe also the exchrate
                        If sImportLineBuffer.IndexOf("/EXCH/") > 0 Then
                            sSEK_Amount = Mid(sImportLineBuffer, sImportLineBuffer.IndexOf("/EXCH/") + 7)
                            sSEK_Amount = Left(sSEK_Amount, sSEK_Amount.IndexOf("/"))
                            sSEK_Amount = sSEK_Amount.Replace(".", ",")
                            nMON_AccountExchRate = CDbl(sSEK_Amount)
                        End If

                    End If

                    ' bContinue makes the bottom of the pass save this line in sLine61 and read
                    ' the next record; bDebitAdvice triggers the account lookup.
                    bContinue = True
                    bCreditAdvice = False
                    bDebitAdvice = True
                End If

            ElseIf sLineType = ":62F" Then
                ' A closing balance ends the payment. If a :61: was parsed and the Invoices
                ' collection is still empty, that transaction had no :86: line, so its invoice is
                ' built here as for a second :61:.
                If bCRAdvice And Invoices.Count = 0 Then
                    oInvoice = oInvoices.Add("")
                    oInvoice.VB_Profile = oProfile 'Used for Avstemming
                    oInvoice.MON_InvoiceAmount = CDbl(Trim(nMON_InvoiceAmount))
                    'Check amount
                    If sStatusCode = "02" Then
                        oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                        oInvoice.MON_AccountAmount = nMON_AccountAmount
                    End If
                    oInvoice.ImportFormat = iImportFormat

                    'If the :61: line is stored, add its references as freetext
                    If Left(sLine61, 4) = ":61:" Then
                        sSEK_Amount = sREF_Bank1.Replace("  ", "")
                        If Not EmptyString(sSEK_Amount) Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(Left(sSEK_Amount, 40))
                            If Len(sSEK_Amount) > 40 Then
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = Trim(Mid(sSEK_Amount, 41, 40))
                            End If
                        ElseIf nRefPos > 0 Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(Mid(sLine61, 16 + nRefPos))
                        End If

                    End If

                    bContinue = False
                    bCreditAdvice = False
                    bDebitAdvice = False
                    sLine86Original = sImportLineBuffer

                Else
                    bContinue = False
                    bCreditAdvice = False
                    bDebitAdvice = False
                    sLine86Original = sImportLineBuffer

                End If

                ' Exit Do skips the read, so the balance line stays in the buffer and is also
                ' returned.
                Exit Do

            ElseIf sLineType = ":62M" Then 'Endringssaldo MT940
                ' Same handling for the :62M intermediate balance line, which also ends the
                ' payment.
                If bCRAdvice And Invoices.Count = 0 Then
                    oInvoice = oInvoices.Add("")
                    oInvoice.VB_Profile = oProfile 'Used for Avstemming
                    oInvoice.MON_InvoiceAmount = CDbl(Trim(nMON_InvoiceAmount))
                    'Check amount
                    If sStatusCode = "02" Then
                        oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                        oInvoice.MON_AccountAmount = nMON_AccountAmount
                    End If
                    oInvoice.ImportFormat = iImportFormat

                    'If the :61: line is stored, add its references as freetext
                    If Left(sLine61, 4) = ":61:" Then
                        sSEK_Amount = sREF_Bank1.Replace("  ", "")
                        If Not EmptyString(sSEK_Amount) Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(Left(sSEK_Amount, 40))
                            If Len(sSEK_Amount) > 40 Then
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = Trim(Mid(sSEK_Amount, 41, 40))
                            End If
                        ElseIf nRefPos > 0 Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(Mid(sLine61, 16 + nRefPos))
                        End If

                    End If

                    bContinue = False
                    bCreditAdvice = False
                    bDebitAdvice = False
                    sLine86Original = sImportLineBuffer

                Else
                    bContinue = False
                    bCreditAdvice = False
                    bDebitAdvice = False
                    sLine86Original = sImportLineBuffer

                End If

                Exit Do

            ElseIf sLineType = ":86:" Then
                ' bFound marks a structured line whose subfields 00, 10, 20, 30, 31 and 32 appear
                ' in this order. Each code is searched with a leading space in two copies, one
                ' with # turned into spaces and one with # removed; the first copy's position wins
                ' when both match.
                bFound = False
                'Some banks uses # before the subfieldcode
                sLine86 = Replace(sImportLineBuffer, "#", " ", , , CompareMethod.Text)
                sCleanLine = Replace(sImportLineBuffer, "#", "", , , CompareMethod.Text)

                ' Position 8 is the separator before subfield 00, after ":86:" and three further
                ' characters.
                If Mid$(sLine86, 8, 3) = " 00" Or Mid$(sCleanLine, 8, 3) = " 00" Then
                    ny = CShort(InStr(sLine86, " 10"))
                    nz = CShort(InStr(sCleanLine, " 10"))
                    If (ny + nz) > 0 Then
                        If ny > 0 Then
                            nx = ny
                        Else
                            nx = nz
                        End If
                        ' Each search starts at the previous match, so a subfield out of order
                        ' leaves bFound False.
                        ny = CShort(InStr(nx, sLine86, " 20"))
                        nz = CShort(InStr(nx, sCleanLine, " 20"))
                        If (ny + nz) > 0 Then
                            If ny > 0 Then
                                nx = ny
                            Else
                                nx = nz
                            End If
                            ny = CShort(InStr(nx, sLine86, " 30"))
                            nz = CShort(InStr(nx, sCleanLine, " 30"))
                            If (ny + nz) > 0 Then
                                If ny > 0 Then
                                    nx = ny
                                Else
                                    nx = nz
                                End If
                                ny = CShort(InStr(nx, sLine86, " 31"))
                                nz = CShort(InStr(nx, sCleanLine, " 31"))
                                If (ny + nz) > 0 Then
                                    If ny > 0 Then
                                        nx = ny
                                    Else
                                        nx = nz
                                    End If
                                    ny = CShort(InStr(nx, sLine86, " 32"))
                                    nz = CShort(InStr(nx, sCleanLine, " 32"))
                                    If (ny + nz) > 0 Then
                                        If ny > 0 Then
                                            nx = ny
                                            bFound = True
                                        Else
                                            nx = nz
                                            bFound = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' This is a patch to cope with a special return file, which has a special formatting.
                ' It is supposed to be matched on the "last 6 digits of KID" and then RATT/KORT/KVIT in the messages.
                ' However, the "RATT"-text in the bank-msg, is spread over 2 lines of KID, so when we remove # the rest
                ' of the msg wont match.
                If Not oCargo.Special = "RENLETIA_RETURN" Then
                    ' Valvoro keeps "?" because the /ORDP/ handling below splits name and
                    ' city at it.
                    If Not oCargo.Bank = BabelFiles.Bank.Valvoro Then
                        sImportLineBuffer = Replace(sImportLineBuffer, "?", "", , , CompareMethod.Text)
                    End If
                End If

                ' Returned to the caller; the branches below may still alter or consume
                ' sImportLineBuffer and, in the /DC/ layout, replace this value.
                sLine86Original = sImportLineBuffer

                ' Every :86: line yields one invoice carrying the amounts parsed from the
                ' preceding :61: line.
                oInvoice = oInvoices.Add("")
                oInvoice.VB_Profile = oProfile 'Used for Avstemming
                oInvoice.MON_InvoiceAmount = CDbl(Trim(nMON_InvoiceAmount))
                'Check amount
                If sStatusCode = "02" Then
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = nMON_AccountAmount
                End If
                oInvoice.ImportFormat = iImportFormat

                ' ny must not be -1 when the subfield loop starts, because -1 ends that loop.
                ny = 0
                ' Unless the bank is Valvoro, the bank reference (at most 80 characters) and then
                ' the :61: reference part become freetexts; unlike the :61: and balance branches,
                ' both are added.
                If Left(sLine61, 4) = ":61:" Then
                    If Not oCargo.Bank = BabelFiles.Bank.Valvoro Then
                        sSEK_Amount = sREF_Bank1.Replace("  ", "")
                        If Not EmptyString(sSEK_Amount) Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(Left(sSEK_Amount, 40))
                            If Len(sSEK_Amount) > 40 Then
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = Trim(Mid(sSEK_Amount, 41, 40))
                            End If
                        End If
                        If nRefPos > 0 Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            ' The nested Replace calls shorten runs of spaces in the reference
                            ' part; the result also feeds the name guess below.
                            oFreeText.Text = Replace(Replace(Replace(Trim(Mid(sLine61, 16 + nRefPos)), "  ", " ", , , CompareMethod.Text), " ", " ", , , CompareMethod.Text), "  ", " ", , , CompareMethod.Text)
                            sSEK_Amount = oFreeText.Text
                            ' Payer name guess from the :61: reference text: the text after "1/",
                            ' or after the first space following LBX or CHR, or else after the
                            ' first space. With no space, InStr gives 0 and the whole text is
                            ' taken.
                            If InStr(sSEK_Amount, "1/", CompareMethod.Text) > 0 Then
                                sE_Name = Mid(sSEK_Amount, InStr(sSEK_Amount, "1/", CompareMethod.Text) + 2)
                            ElseIf InStr(sSEK_Amount, "LBX", CompareMethod.Text) > 0 Then
                                sSEK_Amount = Trim(Mid(sSEK_Amount, InStr(sSEK_Amount, "LBX", CompareMethod.Text)))
                                sE_Name = Mid(sSEK_Amount, InStr(sSEK_Amount, " ", CompareMethod.Text) + 1)
                            ElseIf InStr(sSEK_Amount, "CHR", CompareMethod.Text) > 0 Then
                                sSEK_Amount = Trim(Mid(sSEK_Amount, InStr(sSEK_Amount, "CHR", CompareMethod.Text)))
                                sE_Name = Mid(sSEK_Amount, InStr(sSEK_Amount, " ", CompareMethod.Text) + 1)
                            Else
                                If Not oCargo.Bank = BabelFiles.Bank.Valvoro Then
                                    sE_Name = Mid(sSEK_Amount, InStr(sSEK_Amount, " ", CompareMethod.Text) + 1)
                                End If
                            End If

                        End If
                    End If

                End If

                ' Structured line: sText_I_Statement takes subfield 00 from position 11 up to "
                ' 10". nx then moves onto the digits of subfield 20, which is searched only within
                ' the 20 characters after " 10".
                If bFound Then
                    bFinished = False
                    nx = CShort(InStr(Replace(sImportLineBuffer, "#", " "), " 10"))
                    sText_I_Statement = Mid(sImportLineBuffer, 11, nx - 11)
                    nx = nx + InStr(Mid$(Replace(sImportLineBuffer, "#", " "), nx, 20), " 20")
                    sText = ""
                    ' ny is used as the length of the content after each two-digit code; a result
                    ' of 0 or less ends the loop without subfield 34. A # at nx or just after it
                    ' is first cut out of sImportLineBuffer, so nx lands on the code digits.
                    Do While (ny > -1)
                        ny = bb_utils.FindNextSubfieldMT940(Mid$(sImportLineBuffer, nx), nx)
                        If ny > 0 Then
                            If Mid$(sImportLineBuffer, nx, 1) = "#" Then
                                sImportLineBuffer = Left(sImportLineBuffer, nx - 1) & Mid$(sImportLineBuffer, nx + 1)
                            ElseIf Mid$(sImportLineBuffer, nx + 1, 1) = "#" Then
                                sImportLineBuffer = Left(sImportLineBuffer, nx) & Mid$(sImportLineBuffer, nx + 2)
                            End If
                            ' Subfield 20 starts the remittance text and 21 to 29 append to it; 30
                            ' to 33 fill branch number, account, name and address; 34 ends the
                            ' walk. Any other code raises an error carrying the line.
                            Select Case Mid$(sImportLineBuffer, nx, 2)
                                Case "20"
                                    sText = Replace(Mid$(sImportLineBuffer, nx + 2, ny), "#", "")
                                Case "21", "22", "23", "24", "25", "26", "27", "28", "29"
                                    sText = sText & Replace(Mid$(sImportLineBuffer, nx + 2, ny), "#", "")
                                Case "30"
                                    eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                    sBANK_BranchNo = Replace(Mid$(sImportLineBuffer, nx + 2, ny), "#", "")
                                Case "31"
                                    sE_Account = Replace(Mid$(sImportLineBuffer, nx + 2, ny), "#", "")
                                Case "32"
                                    sE_Name = Replace(Mid$(sImportLineBuffer, nx + 2, ny), "#", "")
                                Case "33"
                                    sE_Adr1 = Replace(Mid$(sImportLineBuffer, nx + 2, ny), "#", "")
                                Case "34"
                                    bFinished = True
                                    ny = -1
                                Case Else
                                    Err.Raise(1, "ReadMT940", "Invalid subfield detected!" & vbCrLf & sImportLineBuffer)
                            End Select
                            ' The next code starts after the content, one separator and the two
                            ' code digits: nx + ny + 3.
                            nx = nx + ny + 3
                        Else
                            bFinished = False
                            ny = -1
                        End If
                    Loop
                    ' The collected text is used only when subfield 34 was reached. Otherwise the
                    ' counterparty fields are cleared and the whole line is parsed by position
                    ' instead.
                    If bFinished Then
                        Do While (Len(sText) > 0)
                            oFreeText = oInvoice.Freetexts.Add("")
                            If (Len(sText) > 40) Then
                                oFreeText.Text = Trim(Left(sText, 40))
                                sText = Mid(sText, 41)
                            Else
                                oFreeText.Text = Trim(sText)
                                sText = ""
                            End If
                        Loop
                    Else
                        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                        sBANK_BranchNo = ""
                        sE_Account = ""
                        sE_Name = ""
                        sE_Adr1 = ""
                        ' The ":86:" tag and every # are dropped; sE_Name was just cleared, so the
                        ' name search below always runs.
                        sImportLineBuffer = Mid$(sImportLineBuffer, 5)
                        sImportLineBuffer = Replace(sImportLineBuffer, "#", "")
                        If (EmptyString(sE_Name)) Then
                            ' A trailing " 34" with three more characters is cut off, so "...ABC
                            ' 34123" becomes "...ABC ".
                            If ((Len(sImportLineBuffer) - InStrRev(sImportLineBuffer, " 34")) = 5) Then
                                sLine86 = Left$(sImportLineBuffer, Len(sImportLineBuffer) - 5)
                            Else
                                sLine86 = sImportLineBuffer
                            End If
                            ' If the last " 33" comes after the last " 32", the text after " 33"
                            ' becomes the address and the line is cut before it; the " 32"
                            ' position is then found again.
                            nx = CShort(InStrRev(sLine86, " 33"))
                            ny = CShort(InStrRev(sLine86, " 32"))
                            If ((ny < nx) And (ny > 0)) Then
                                sE_Adr1 = Mid$(sLine86, nx + 3)
                                sLine86 = Left$(sLine86, nx - 1)
                                ny = CShort(InStrRev(sLine86, " 32"))
                            End If
                            ' The text after " 32" counts as the name only when Len - ny is above
                            ' 5 and at most 35; a 50-character line with " 32" at 30 passes with
                            ' 20. A name holding both "." and "," is dropped and the line kept
                            ' whole; otherwise the line is cut before " 32".
                            If (((Len(sLine86) - ny) <= 35 And (Len(sLine86) - ny) > 5) And (ny > 0)) Then
                                sE_Name = RTrim(Mid$(sLine86, ny + 3))
                                If (InStr(1, sE_Name, ".") > 0) Then
                                    If (InStr(1, sE_Name, ",") > 0) Then
                                        sE_Name = ""
                                    Else
                                        sLine86 = Left(sLine86, ny - 1)
                                    End If
                                Else
                                    sLine86 = Left(sLine86, ny - 1)
                                End If
                            End If
                            sImportLineBuffer = sLine86
                            ' A /NAME/ tag overrides the guess with the text up to the next "/".
                            If InStr(sImportLineBuffer, "/NAME/", CompareMethod.Text) > 0 Then
                                sLine86 = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "/NAME/", CompareMethod.Text) + 6)
                                sLine86 = Left(sLine86, InStr(sLine86, "/") - 1)
                                sE_Name = sLine86
                            End If
                        End If
                        ' The rest of the line becomes trimmed 40-character freetexts, leaving
                        ' sImportLineBuffer empty.
                        Do While (Len(sImportLineBuffer) > 0)
                            oFreeText = oInvoice.Freetexts.Add("")
                            If (Len(sImportLineBuffer) > 40) Then
                                oFreeText.Text = Trim(Left(sImportLineBuffer, 40))
                                sImportLineBuffer = Mid(sImportLineBuffer, 41)
                            Else
                                oFreeText.Text = Trim(sImportLineBuffer)
                                sImportLineBuffer = ""
                            End If
                        Loop
                    End If

                ElseIf Mid(sImportLineBuffer, 5, 4) = "/DC/" Then
                    'Format with subfields like /DC/.../RO/.../DO/.../RC/.../BB/.../MP/.../OC/

                    sLine86Original = Replace(sImportLineBuffer, "#", "")

                    ' sLine86Original now holds the line without #, and this is what the method
                    ' returns. The scan starts at 9, just after ":86:/DC/": nx is where the
                    ' current section's text starts, nz is where the next search for "/" resumes,
                    ' and the first section is DC.
                    nx = 9
                    nz = 9
                    i = 0
                    sLine86 = "DC"

                    Do While nz < Len(sLine86Original)
                        ' With no "/" left, ny points one past the end; the check at ny + 3 then
                        ' finds nothing, nz moves past the end and the loop stops.
                        ny = CShort(InStr(nz, sLine86Original, "/"))
                        If ny = 0 Then
                            'No more subfields, the last section runs to the end of the line
                            ny = CShort(Len(sLine86Original) + 1)
                        End If
                        If ny > 0 Then
                            ' A known two-letter code between slashes closes the current section.
                            ' OC is not in this list, so "/OC/" text stays inside the section
                            ' before it; any other slash is a false start.
                            If Mid(sLine86Original, ny + 3, 1) = "/" Then
                                Select Case Mid(sLine86Original, ny + 1, 2)
                                    Case "DC"
                                        sCleanLine = "DC"
                                    Case "RO"
                                        sCleanLine = "RO"
                                    Case "DO"
                                        sCleanLine = "DO"
                                    Case "IO"
                                        sCleanLine = "IO"
                                    Case "OB"
                                        sCleanLine = "OB"
                                    Case "BB"
                                        sCleanLine = "BB"
                                    Case "MP"
                                        sCleanLine = "MP"
                                    Case "RC"
                                        sCleanLine = "RC"
                                    Case "IC"
                                        sCleanLine = "IC"
                                    Case Else
                                        sCleanLine = ""
                                End Select

                                ' The closed section is stored as code, start and length;
                                ' :86:/DC/ABC/RO/123 stores DC from 9 with length 3 and goes on
                                ' with RO from 16.
                                If Len(sCleanLine) = 2 Then
                                    'End of section found - STORE PREVIOUS IN ARRAY
                                    ReDim Preserve aMT940_details(2, i)
                                    aMT940_details(0, i) = sLine86
                                    aMT940_details(1, i) = nx
                                    aMT940_details(2, i) = ny - nx
                                    'New section found - UPDATE VARIABLES
                                    sLine86 = sCleanLine
                                    nx = ny + 4
                                    nz = ny + 4
                                    i = i + 1
                                Else
                                    'False Start - Do nothing
                                    nz = ny + 1
                                End If
                            Else
                                'False Start - Do nothing
                                nz = ny + 1
                            End If
                        End If
                    Loop
                    ' The last section runs to the end of the line. When no code was found, the
                    ' array is never dimensioned and the whole line becomes freetext.
                    If i > 0 Then
                        'We have found at least one code
                        ReDim Preserve aMT940_details(2, i) 'Store the last element
                        aMT940_details(0, i) = sLine86
                        aMT940_details(1, i) = nx
                        ' In the example above, RO gets 18 + 1 - 16 = 3 characters, which is
                        ' "123".
                        aMT940_details(2, i) = Len(sLine86Original) + 1 - nx
                    End If
                    If Not Array_IsEmpty(aMT940_details) Then
                        For i = 0 To UBound(aMT940_details, 2)
                            ' Sections are applied in the order they appear in the line.
                            Select Case aMT940_details(0, i)
                                ' DC text becomes trimmed 40-character freetexts, each with
                                ' Qualifier "2".
                                Case "DC"
                                    sText = Mid$(sLine86Original, aMT940_details(1, i), aMT940_details(2, i))
                                    Do While Len(sText) > 0
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        If Len(sText) > 40 Then
                                            oFreeText.Qualifier = "2"
                                            oFreeText.Text = Trim(Left(sText, 40))
                                            sText = Mid(sText, 41)
                                        Else
                                            oFreeText.Qualifier = "2"
                                            oFreeText.Text = Trim(sText)
                                            sText = ""
                                        End If
                                    Loop
                                Case "RC"
                                    ' RC fills the bank reference only when the :61: line gave
                                    ' none.
                                    If EmptyString(sREF_Bank1) Then
                                        sREF_Bank1 = Mid$(sLine86Original, aMT940_details(1, i), aMT940_details(2, i))
                                    End If
                                Case "RO"
                                    sREF_Bank2 = Mid$(sLine86Original, aMT940_details(1, i), aMT940_details(2, i))
                                Case "DO" 'DO=OrderRef not used
                                    'Do nothing
                                Case "IO" 'IO=Transaction reference at InstructedBank not used
                                    'Do nothing
                                Case "OB"
                                    ' An OB section longer than 29 characters is split: the first
                                    ' 29 go to the name and the rest to the address.
                                    If aMT940_details(2, i) > 29 Then
                                        sE_Name = Mid$(sLine86Original, aMT940_details(1, i), 29)
                                        sE_Adr1 = Mid$(sLine86Original, aMT940_details(1, i) + 29, aMT940_details(2, i) - 29)
                                    Else
                                        sE_Name = Mid$(sLine86Original, aMT940_details(1, i), aMT940_details(2, i))
                                    End If
                                Case "BB"
                                    sI_Name = Mid$(sLine86Original, aMT940_details(1, i), aMT940_details(2, i))
                                ' MP text up to any /OCMT/ becomes freetexts without a Qualifier
                                ' being set.
                                Case "MP"
                                    sText = Mid$(sLine86Original, aMT940_details(1, i), aMT940_details(2, i))
                                    If InStr(1, sText, "/OCMT/", CompareMethod.Text) > 0 Then
                                        sText = Left(sText, InStr(1, sText, "/OCMT/", CompareMethod.Text) - 1)
                                    End If
                                    Do While Len(sText) > 0
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        If Len(sText) > 40 Then
                                            oFreeText.Text = Trim(Left(sText, 40))
                                            sText = Mid(sText, 41)
                                        Else
                                            oFreeText.Text = Trim(sText)
                                            sText = ""
                                        End If
                                    Loop
                                Case "OC"
                                    'Do nothing
                            End Select
                        Next i
                    Else
                        'No subfields !!!!
                        Do While Len(sLine86Original) > 0
                            ' The whole line becomes freetexts; this empties sLine86Original, so
                            ' the method then returns an empty string.
                            oFreeText = oInvoice.Freetexts.Add("")
                            If Len(sLine86Original) > 40 Then
                                oFreeText.Text = Trim(Left(sLine86Original, 40))
                                sLine86Original = Mid(sLine86Original, 41)
                            Else
                                oFreeText.Text = Trim(sLine86Original)
                                sLine86Original = ""
                            End If
                        Loop
                    End If

                ElseIf oCargo.Bank = BabelFiles.Bank.Valvoro Then
                    'Need special handling due to the fact that it uses "/BENM/" and "/ORDP/" and other
                    ' symbols in the freetext-area
                    sText = Replace(sImportLineBuffer, "#", "")
                    ' /ORDP/ and /BENM/ are pulled out only when no name is set yet; otherwise the
                    ' text, tags included, goes to the freetexts as it is.
                    If EmptyString(sE_Name) Then
                        nx = 0
                        ny = 0
                        nz = 0

                        ' The ordering party runs from after /ORDP/ to the next "/" or to the end.
                        ' It is removed from sText, while the closing "/" is kept. It is cut to 35
                        ' characters and split at "?", so "NAME?CITY" gives name NAME and city
                        ' CITY.
                        nx = CShort(InStr(1, sText, "/ORDP/", CompareMethod.Text))
                        If nx > 0 Then
                            ny = CShort(InStr(nx + Len("/ORDP/"), sText, "/", CompareMethod.Text))
                            If ny = 0 Then
                                sE_Name = Mid$(sText, nx + Len("/ORDP/"))
                                sText = Left(sText, nx - 1)
                            Else
                                sE_Name = Mid$(sText, nx + Len("/ORDP/"), ny - nx - Len("/ORDP/"))
                                sText = Left(sText, nx - 1) & Mid$(sText, ny)
                            End If
                            sE_Name = Left(sE_Name, 35)
                            nz = CShort(InStr(1, sE_Name, "?", CompareMethod.Text))
                            If nz > 0 Then
                                sE_City = Mid$(sE_Name, nz + 1)
                                sE_Name = Left(sE_Name, nz - 1)
                            End If
                        End If

                        nx = 0
                        ny = 0
                        ' /BENM/ gives sI_Name the same way, cut to 35 characters and without the
                        ' city split.
                        nx = CShort(InStr(1, sText, "/BENM/", CompareMethod.Text))
                        If nx > 0 Then
                            ny = CShort(InStr(nx + Len("/BENM/"), sText, "/", CompareMethod.Text))
                            If ny = 0 Then
                                sI_Name = Mid$(sText, nx + Len("/BENM/"))
                                sText = Left(sText, nx - 1)
                            Else
                                sI_Name = Mid$(sText, nx + Len("/BENM/"), ny - nx - Len("/BENM/"))
                                sText = Left(sText, nx - 1) & Mid$(sText, ny)
                            End If
                            sI_Name = Left(sI_Name, 35)
                        End If
                        ' The /REMI/ tag and the ":86:" prefix are dropped from the remaining
                        ' text.
                        sText = Replace(sText, "/REMI/", "")
                        sText = Replace(sText, ":86:", "")
                    End If

                    Do While Len(sText) > 0
                        oFreeText = oInvoice.Freetexts.Add("")
                        If Len(sText) > 40 Then
                            oFreeText.Text = Trim(Left(sText, 40))
                            sText = Mid(sText, 41)
                        Else
                            oFreeText.Text = Trim(sText)
                            sText = vbNullString
                        End If
                    Loop
                Else
                    ' Any other layout: ":86:" and every # are dropped, and the first 36
                    ' characters are treated as a possible name column.
                    sImportLineBuffer = Mid(sImportLineBuffer, 5)

                    sImportLineBuffer = Replace(sImportLineBuffer, "#", "")

                    ' For lines over 57 characters, the text from position 37, with spaces removed
                    ' and padded to 20, is searched for the bank reference. A reference over 20
                    ' characters is checked by its first 20, one of 11 to 20 by its whole length,
                    ' and a shorter one not at all; a hit makes the first 36 characters the name.
                    If Len(sImportLineBuffer) > 57 Then
                        sLine86 = PadRight(Replace(Mid$(sImportLineBuffer, 37), " ", ""), 20, " ")
                    Else
                        sLine86 = ""
                    End If

                    'If long Ref, searhing for match found in the beginning of the string
                    If Len(sREF_Bank1) > 20 Then
                        If InStr(Left(sLine86, 20), Replace(Left(sREF_Bank1, 20), " ", ""), CompareMethod.Text) <> 0 Then
                            sE_Name = Trim(Left(sImportLineBuffer, 36))
                        End If
                    ElseIf Len(sREF_Bank1) > 10 Then
                        If InStr(Left(sLine86, 20), Replace(sREF_Bank1, " ", ""), CompareMethod.Text) <> 0 Then
                            sE_Name = Trim(Left(sImportLineBuffer, 36))
                        End If
                    End If

                    'Putting in a check for SE_Name
                    If EmptyString(sE_Name) Then
                        'Easer to read on beginning SE_Adr1
                        If (Len(sImportLineBuffer) - InStrRev(sImportLineBuffer, " 34")) = 5 Then
                            ' Without a name, the same " 34", " 33" and " 32" position rules as
                            ' the structured fallback apply, here without the /NAME/ check.
                            sLine86 = Left$(sImportLineBuffer, Len(sImportLineBuffer) - 5)
                        Else
                            sLine86 = sImportLineBuffer
                        End If

                        nx = CShort(InStrRev(sLine86, " 33"))
                        ny = CShort(InStrRev(sLine86, " 32"))
                        If (ny < nx) And (ny > 0) Then
                            sE_Adr1 = Mid$(sLine86, nx + 3)
                            sLine86 = Left$(sLine86, nx - 1)
                            'Finn ny på nytt
                            ny = CShort(InStrRev(sLine86, " 32"))
                        End If

                        ' Same window of above 5 and at most 35 for Len - ny, and the same "." and
                        ' "," rule, as in the structured fallback.
                        If (Len(sLine86) - ny <= 35) And (Len(sLine86) - ny > 5) And (ny > 0) Then
                            sE_Name = RTrim(Mid$(sLine86, ny + 3))
                            'Might be a misplaced housenumber in the end
                            If InStr(1, sE_Name, ".") > 0 Then
                                If InStr(1, sE_Name, ",") > 0 Then
                                    sE_Name = ""
                                Else
                                    sLine86 = Left(sLine86, ny - 1)
                                End If
                            Else
                                sLine86 = Left(sLine86, ny - 1)
                            End If
                        End If
                        sImportLineBuffer = sLine86
                    End If

                    ' When sE_Name was already set, the buffer keeps its whole text, name
                    ' included. Each full 40-character piece is stored untrimmed here, and only
                    ' the last piece is trimmed.
                    Do While Len(sImportLineBuffer) > 0
                        oFreeText = oInvoice.Freetexts.Add("")
                        If Len(sImportLineBuffer) > 40 Then
                            oFreeText.Text = Left(sImportLineBuffer, 40)
                            sImportLineBuffer = Mid(sImportLineBuffer, 41)
                        Else
                            oFreeText.Text = Trim(sImportLineBuffer)
                            sImportLineBuffer = vbNullString
                        End If
                    Loop
                End If

                ' Every :86: layout ends the payment: bInvoice stops the loop after the account
                ' lookup, and no new record is read over the :86: line.
                bDebitAdvice = True
                bInvoice = True

            End If

            ' At end of stream the loop stops before the account lookup and any read, so a :61:
            ' that is the last line read gets parsed but gets no invoice in this call.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' With a profile in use, resource.CheckAccountNo checks I_Account and the own
            ' reference from :61: to set iFilenameOut_ID; this runs after a first :61: and after a
            ' :86: line.
            If bDebitAdvice Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False) 'Needs to be alfanumeric
                End If
            End If
            If bContinue Then
                ' The :61: line is saved before ReadRecords.ReadMT940Record overwrites the buffer
                ' with the next record.
                sLine61 = Trim(sImportLineBuffer)
                sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)
            End If
            If bInvoice Then Exit Do

        Loop

        Return sLine86Original

    End Function

End Class
