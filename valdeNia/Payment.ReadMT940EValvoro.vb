' Parses one MT940 transaction into the current Payment, working on the shared sImportLineBuffer
' and reading further lines from oFile with ReadRecords.ReadMT940Record. The caller must leave the
' first line to inspect in sImportLineBuffer. A :61: line gives dates, sign, amount, pay code and
' references. The following :86: line gives counterparty fields and free text, parsed in one of
' four ways: numbered subfields, /DC/ codes, the Valvoro layout, or a generic layout. Each path
' adds Invoice objects with Freetext entries cut into 40-character pieces, and the function
' returns sLine2, first filled from the line on which the loop stops.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports Scripting

Partial Public Class Payment
	''' <summary>
	''' Works through Payment fields instead of locals. Amounts, dates, references and names set on
	''' one pass stay in those fields for the invoice-writing branches and for the caller.
	''' </summary>
	Private Function ReadMT940E_Valvoro(ByRef bBothCreditAndDebit As Boolean) As String
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext
		Dim sLine1, sLine2 As String
		Dim bLine2Set, bLine1Set, bPaymentSetForCreditAccount As Boolean
		Dim bReadNextLine As Boolean
		Dim i As Short
		Dim iCounter As Short
		Dim sDCRaw As String
		Dim sTmp As String
		Dim bDebetCreditMark_Bank As Boolean
		Dim arrDC(,) As String
		Dim iDCNo As Integer
		' Keeps the line that was in the buffer before the last ReadMT940Record call. The :61:
		' text can still become free text after the buffer has moved on to the next line.
		Dim sEarlierBufferLine1 As String
		' Set to the offset reached in the :61: line after the amount, and used with 16 + i1 to
		' find the text after the transaction code. The :86: parsing later reuses it as a scan
		' position.
		Dim i1 As Short = 0
		Dim bDebetCreditRS As Boolean
		Dim sDCFirstChar As String
		Dim sLine86 As String
		' Set by the first :61: line. After that, a second :61: or a closing balance writes the
		' pending invoice instead of parsing another transaction.
		Dim bReadFileAgain As Boolean
		Dim sLine86_New As String
		Dim nPos1, nPos2, nPos3 As Short
		Dim bThirdEmpty As Boolean
		Dim bContinue As Boolean
		Dim iPos As Short

		bLine2Set = False
		sFormatType = "MT940_Valvoro"

		' Only the first-:61: branch asks for another line. Every other tag either ends the loop
		' or sets bLine2Set, so each call handles at most one :61: plus one :86:.
		Do While True
			bReadNextLine = False
			bLine1Set = False
			bPaymentSetForCreditAccount = False
			i = 0
			bDebetCreditMark_Bank = False
			sLine1 = Mid(sImportLineBuffer, 1, 4)

			If sLine1 = ":61:" Then
				' A second :61: means the earlier transaction had no :86: line. Its invoice is
				' written from the stored amount, and the new :61: is handed back in sLine2.
				If bReadFileAgain Then

					'Skriv linje
					oInvoice = oInvoices.Add()
					oInvoice.VB_Profile = oProfile
					oInvoice.MON_InvoiceAmount = Trim(nMON_InvoiceAmount)
                    ' With status "02", the invoice also carries transferred and account amounts;
                    ' otherwise only the invoice amount is set.
                    If sStatusCode = "02" Then
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.MON_AccountAmount = nMON_AccountAmount
                    End If
                    oInvoice.ImportFormat = iImportFormat

                    ' Free text is added only when the buffered earlier line was the :61: itself.
                    ' It is the bank reference cut to 40 characters, or without one the :61: text
                    ' from position 16 + i1, which is just past the four-character transaction
                    ' code.
                    If Left(sEarlierBufferLine1, 4) = ":61:" Then
                        oFreetext = oInvoice.Freetexts.Add
                        If Not EmptyString(sREF_Bank1) Then
                            oFreetext.Text = Left(sREF_Bank1, 40)
                        ElseIf i1 > 0 Then
                            oFreetext.Text = Mid(sEarlierBufferLine1, 16 + i1)
                        End If
                    End If
                    bReadNextLine = False
                    bLine1Set = False
                    bPaymentSetForCreditAccount = False
                    ' Ends the loop after the bottom checks, leaving the new :61: in sLine2 so the
                    ' caller can begin the next payment with it.
                    bLine2Set = True

                    sLine2 = sImportLineBuffer

                Else
                    i1 = 0
                    bReadFileAgain = True
                    ' The value date is YYMMDD at positions 5 to 10, with the century fixed as
                    ' "20".
                    dDATE_Value = DateSerial(CInt("20" & (Mid(sImportLineBuffer, 5, 2))), CInt(Mid(sImportLineBuffer, 7, 2)), CInt(Mid(sImportLineBuffer, 9, 2)))

                    ' An optional MMDD entry date follows the value date. When it is present, i =
                    ' 4 shifts every later offset, and the year is still taken from the value
                    ' date.
                    If IsNumeric(Mid(sImportLineBuffer, 11, 1)) Then
                        i = 4
                        dDate_Payment = DateSerial(CInt("20" & (Mid(sImportLineBuffer, 5, 2))), CInt(Mid(sImportLineBuffer, 11, 2)), CInt(Mid(sImportLineBuffer, 13, 2)))
                    Else
                        dDate_Payment = dDATE_Value
                    End If

                    ' The debit/credit mark at 11 + i may be preceded by "R". C alone gives a
                    ' positive amount and D alone a negative one, while RC is negative and RD
                    ' positive.
                    bDebetCreditRS = False
                    If Mid(sImportLineBuffer, 11 + i, 1) = "R" Then
                        i = i + 1
                        bDebetCreditRS = True
                    End If
                    If Mid(sImportLineBuffer, 11 + i, 1) = "C" Then
                        If bDebetCreditRS Then
                            bDebetCreditMark_Bank = True
                        Else
                            bDebetCreditMark_Bank = False
                        End If
                    Else
                        If bDebetCreditRS Then
                            bDebetCreditMark_Bank = False
                        Else
                            bDebetCreditMark_Bank = True
                        End If
                    End If

                    ' Skips one non-digit character before the amount; field 61 allows an optional
                    ' funds code there.
                    If Not IsNumeric(Mid(sImportLineBuffer, 12 + i, 1)) Then
                        i = i + 1
                    End If

                    ' The amount must contain a comma, and Err.Raise aborts the read if it does
                    ' not.
                    iPos = InStr(12 + i, sImportLineBuffer, ",")

                    If iPos = 0 Then
                        Err.Raise(1, "ReadMT940,", "No amount found")
                    Else

                        ' Takes the amount up to two characters past the comma, then moves i past
                        ' it. With the amount at 12 and i = 0: "1234,56NTRF" gives "1234,56" and i
                        ' = 7. "1234,5NTRF" gives "1234,5N", padded to "1234,50" with i = 6.
                        ' "1234,NTRF" gives "1234,NT", padded to "1234,00" with i = 5. In each
                        ' case 12 + i then points at "NTRF".
                        sTmp = Mid(sImportLineBuffer, 12 + i, iPos + 3 - 12 - i)
                        i = i + Len(sTmp)
                        If Not vbIsNumeric(Mid(sTmp, Len(sTmp) - 1, 1), "0123456789") Then
                            sTmp = Left(sTmp, Len(sTmp) - 2) & "00"
                            i = i - 2
                        Else
                            If Not vbIsNumeric(Right(sTmp, 1), "0123456789") Then
                                sTmp = Left(sTmp, Len(sTmp) - 1) & "0"
                                i = i - 1
                            End If
                        End If
                        nMON_TransferredAmount = ConvertToAmount(sTmp, "", ",")

                        ' Debits and reversed credits are stored negative. Account, invoice and
                        ' originally paid amounts all take this value, and every currency is
                        ' copied from the account currency.
                        If bDebetCreditMark_Bank Then
                            nMON_TransferredAmount = nMON_TransferredAmount * -1
                        End If
                        bAmountSetTransferred = True
                        nMON_AccountAmount = nMON_TransferredAmount
                        nMON_InvoiceAmount = nMON_TransferredAmount
                        nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                        sMON_TransferCurrency = sMON_AccountCurrency
                        sMON_InvoiceCurrency = sMON_AccountCurrency
                        sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency

                    End If

                    ' The four characters after the amount are the transaction type code, mapped
                    ' through bbSetPayCode.
                    sPayCode = bbSetPayCode(Mid(sImportLineBuffer, 12 + i, 4), "", "MT940", True, "", "", valdeNia.BabelFiles.CountryName.Unknown, "", valdeNia.BabelFiles.Bank.No_Bank_Specified)

                    sPayType = "D"

                    ' Text before "//" becomes the own reference and text after it the bank
                    ' reference. Without "//", both keep whatever they held before.
                    iPos = InStr(16 + i, sImportLineBuffer, "//")
                    If iPos > 0 Then
                        sREF_Own = Mid(sImportLineBuffer, 16 + i, iPos - 16 - i)
                        sREF_Bank1 = Mid(sImportLineBuffer, iPos + 2)
                    End If

                    ' For Miderel_FI, the payer name is read after the first "/" in the bank
                    ' reference. A result shorter than 5 characters is dropped.
                    If oCargo.Bank = valdeNia.BabelFiles.Bank.Miderel_FI Then
                        'Sjekk sREF_Bank1 for betalers navn:
                        If InStr(sREF_Bank1, "/") > 0 Then
                            sE_Name = Mid(sREF_Bank1, InStr(sREF_Bank1, "/") + 1)
                            If Len(sE_Name) < 5 Then
                                'Noe er feil
                                sE_Name = ""
                            End If
                        End If
                    End If

                    ' Saves the offset for the free-text fallback and asks the loop bottom to read
                    ' the next line. It also requests the account lookup before that read.
                    i1 = i
                    bReadNextLine = True
                    bLine1Set = False
                    bPaymentSetForCreditAccount = True

                End If

			ElseIf sLine1 = ":62F" Then
                ' A final closing balance ends the transaction. The pending invoice is written
                ' only if a :61: was parsed and Invoices.Count is still zero; sLine2 always gets
                ' this line.
                If bReadFileAgain And Invoices.Count = 0 Then
                    'Skriv linje
                    oInvoice = oInvoices.Add()
                    oInvoice.VB_Profile = oProfile
                    oInvoice.MON_InvoiceAmount = Trim(nMON_InvoiceAmount)
                    If sStatusCode = "02" Then
                        oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                        oInvoice.MON_AccountAmount = nMON_AccountAmount
                    End If
                    oInvoice.ImportFormat = iImportFormat

                    If Left(sEarlierBufferLine1, 4) = ":61:" Then
                        oFreetext = oInvoice.Freetexts.Add
                        If Not EmptyString(sREF_Bank1) Then
                            oFreetext.Text = Left(sREF_Bank1, 40)
                        ElseIf i1 > 0 Then
                            oFreetext.Text = Mid(sEarlierBufferLine1, 16 + i1)
                        End If
                    End If
                    bReadNextLine = False
                    bLine1Set = False
                    bPaymentSetForCreditAccount = False
                    sLine2 = sImportLineBuffer

                Else
                    bReadNextLine = False
                    bLine1Set = False
                    bPaymentSetForCreditAccount = False
                    sLine2 = sImportLineBuffer
                End If
                Exit Do

			ElseIf sLine1 = ":62M" Then
                ' An intermediate closing balance is handled like :62F: the pending invoice is
                ' written under the same condition, and the loop stops.
                If bReadFileAgain And Invoices.Count = 0 Then
                    'Skriv linje
                    oInvoice = oInvoices.Add()
                    oInvoice.VB_Profile = oProfile
                    oInvoice.MON_InvoiceAmount = Trim(nMON_InvoiceAmount)
                    If sStatusCode = "02" Then
                        oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                        oInvoice.MON_AccountAmount = nMON_AccountAmount
                    End If
                    oInvoice.ImportFormat = iImportFormat

                    If Left(sEarlierBufferLine1, 4) = ":61:" Then
                        oFreetext = oInvoice.Freetexts.Add
                        If Not EmptyString(sREF_Bank1) Then
                            oFreetext.Text = Left(sREF_Bank1, 40)
                        ElseIf i1 > 0 Then
                            oFreetext.Text = Mid(sEarlierBufferLine1, 16 + i1)
                        End If
                    End If
                    bReadNextLine = False
                    bLine1Set = False
                    bPaymentSetForCreditAccount = False
                    sLine2 = sImportLineBuffer
                Else
                    bReadNextLine = False
                    bLine1Set = False
                    bPaymentSetForCreditAccount = False
                    sLine2 = sImportLineBuffer
                End If
                Exit Do

            ElseIf sLine1 = ":86:" Then
                bThirdEmpty = False
                ' Two copies of the line are searched: one with "#" turned into spaces and one
                ' with "#" removed. A subfield code is then found whether a "#" stands in for its
                ' leading space or sits elsewhere.
                sLine86 = Replace(sImportLineBuffer, "#", " ")
                sLine86_New = Replace(sImportLineBuffer, "#", "")
                ' A leading /ORDP/ holds a 35-character name at positions 11 to 45. The name is
                ' cut out and the tag put back before the rest of the text.
                If UCase(Left(sImportLineBuffer, 10)) = ":86:/ORDP/" Then
                    sE_Name = Trim$(Mid$(sImportLineBuffer, 11, 35))
                    sImportLineBuffer = ":86:" & Mid(sImportLineBuffer, 46)
                End If
                ' Positions 8 to 10 reading " 00" mark numbered subfields. The checks below look
                ' for " 10", " 20", " 30", " 31" and " 32", each searched from the previous hit.
                If Mid(sLine86, 8, 3) = " 00" Or Mid(sLine86_New, 8, 3) = " 00" Then
                    'Check for subfield 10, 20, 30, 31, 32
                    nPos1 = InStr(sLine86, " 10")
                    nPos2 = InStr(sLine86_New, " 10")
                    If nPos1 + nPos2 > 0 Then
                        'Subfield 10 is in line - FIRST Line - don't use linebreaks
                        If nPos1 > 0 Then i1 = nPos1 Else i1 = nPos2
                        nPos1 = InStr(i1, sLine86, " 20")
                        nPos2 = InStr(i1, sLine86_New, " 20")
                        If nPos1 + nPos2 > 0 Then
                            'Subfield 20 is in line - SECOND Line - don't use linebreaks
                            If nPos1 > 0 Then i1 = nPos1 Else i1 = nPos2
                            nPos1 = InStr(i1, sLine86, " 30")
                            nPos2 = InStr(i1, sLine86_New, " 30")
                            If nPos1 + nPos2 > 0 Then
                                'Subfield 30 is in line - THRID Line - don't use linebreaks
                                If nPos1 > 0 Then i1 = nPos1 Else i1 = nPos2
                                nPos1 = InStr(i1, sLine86, " 31")
                                nPos2 = InStr(i1, sLine86_New, " 31")
                                If nPos1 + nPos2 > 0 Then
                                    'Subfield 31 is in line - FORTH Line - don't use linebreaks
                                    If nPos1 > 0 Then i1 = nPos1 Else i1 = nPos2
                                    nPos1 = InStr(i1, sLine86, " 32")
                                    nPos2 = InStr(i1, sLine86_New, " 32")
                                    If nPos1 + nPos2 > 0 Then
                                        'Subfield 32 is in line - don't use linebreaks
                                        If nPos1 > 0 Then i1 = nPos1 Else i1 = nPos2
                                        ' Becomes True only when all five subfield codes appear in
                                        ' that order; otherwise the generic or coded parsers below
                                        ' are used.
                                        bThirdEmpty = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' sLine2 keeps the :86: text as it stands now, before the parsers below rewrite
                ' sImportLineBuffer.
                sLine2 = sImportLineBuffer

                ' The invoice for this transaction is created before parsing, so every parser
                ' below can add Freetexts to it.
                oInvoice = oInvoices.Add()
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = Trim(nMON_InvoiceAmount)
                If sStatusCode = "02" Then
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = nMON_AccountAmount
                End If
                oInvoice.ImportFormat = iImportFormat

                nPos3 = 0
                If bThirdEmpty Then
                    bContinue = False
                    i1 = InStr(Replace(sImportLineBuffer, "#", " "), " 10")
                    ' Text between position 11 and subfield 10 becomes sText_I_Statement.
                    sText_I_Statement = Mid(sImportLineBuffer, 11, i1 - 11)
                    ' Mid from i1 returns k as the position of " 20", so i1 + k lands on the "2"
                    ' of the code. For example, with i1 = 30 and " 20" found at k = 12, i1 becomes
                    ' 42.
                    i1 = i1 + InStr(Mid(Replace(sImportLineBuffer, "#", " "), i1, 20), " 20")
                    sTmp = ""
                    Do While nPos3 > -1
                        ' The returned value is used as the length of the current subfield's
                        ' content. A value of zero or less ends the scan with bContinue False.
                        nPos3 = FindNextSubfieldMT940(Mid$(sImportLineBuffer, i1), i1)
                        If nPos3 > 0 Then
                            ' Removes a "#" at the code position or between its two digits, so
                            ' Mid(i1, 2) reads a clean two-digit code.
                            If Mid$(sImportLineBuffer, i1, 1) = "#" Then
                                sImportLineBuffer = Left(sImportLineBuffer, i1 - 1) & Mid(sImportLineBuffer, i1 + 1)
                            ElseIf Mid$(sImportLineBuffer, i1 + 1, 1) = "#" Then
                                sImportLineBuffer = Left(sImportLineBuffer, i1) & Mid(sImportLineBuffer, i1 + 2)
                            End If
                            ' Subfield 20 starts the remittance text and 21 to 29 append to it.
                            ' Subfields 30 to 33 fill branch number, account, name and address,
                            ' and 34 ends the scan successfully.
                            Select Case Mid$(sImportLineBuffer, i1, 2)
                                Case "20"
                                    sTmp = Replace(Mid$(sImportLineBuffer, i1 + 2, nPos3), "#", "")
                                Case "21", "22", "23", "24", "25", "26", "27", "28", "29"
                                    sTmp = sTmp & Replace(Mid$(sImportLineBuffer, i1 + 2, nPos3), "#", "")
                                Case "30"
                                    eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                    sBANK_BranchNo = Replace(Mid$(sImportLineBuffer, i1 + 2, nPos3), "#", "")
                                Case "31"
                                    sE_Account = Replace(Mid$(sImportLineBuffer, i1 + 2, nPos3), "#", "")
                                Case "32"
                                    sE_Name = Replace(Mid$(sImportLineBuffer, i1 + 2, nPos3), "#", "")
                                Case "33"
                                    sE_Adr1 = Replace(Mid$(sImportLineBuffer, i1 + 2, nPos3), "#", "")
                                Case "34"
                                    'Always last. Ignore it
                                    bContinue = True
                                    nPos3 = -1
                                Case Else
                                    ' Any other code aborts the import with the offending line in
                                    ' the message.
                                    Err.Raise(1, "ReadMT940", "Invalid subfield detected!" & vbCrLf & sImportLineBuffer)
                            End Select

                            ' Steps past the two-digit code, the content and one separator to
                            ' reach the next code.
                            i1 = i1 + nPos3 + 3
                        Else
                            bContinue = False
                            nPos3 = -1
                        End If
                    Loop
                    ' The subfield values are kept only when "34" was reached. An early stop
                    ' clears them and falls back to position-based parsing of the whole line.
                    If bContinue Then
                        Do While Len(sTmp) > 0
                            oFreetext = oInvoice.Freetexts.Add
                            If Len(sTmp) > 40 Then
                                oFreetext.Text = Left$(sTmp, 40)
                                sTmp = Mid$(sTmp, 41)
                            Else
                                oFreetext.Text = sTmp
                                sTmp = ""
                            End If
                        Loop
                    Else
                        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                        sBANK_BranchNo = ""
                        sE_Account = ""
                        sE_Name = ""
                        sE_Adr1 = ""

                        sImportLineBuffer = Mid$(sImportLineBuffer, 5)
                        sImportLineBuffer = Replace(sImportLineBuffer, "#", "")
                        If EmptyString(sE_Name) Then
                            ' A trailing " 34" followed by three characters is cut off. For "abc
                            ' 34123", Len is 9 and InStrRev gives 4, so 9 - 4 = 5 and "abc "
                            ' remains.
                            If Len(sImportLineBuffer) - InStrRev(sImportLineBuffer, " 34") = 5 Then
                                sLine86 = Left$(sImportLineBuffer, Len(sImportLineBuffer) - 5)
                            Else
                                sLine86 = sImportLineBuffer
                            End If
                            i1 = InStrRev(sLine86, " 33")
                            nPos2 = InStrRev(sLine86, " 32")
                            ' When " 33" comes after the last " 32", the text after it becomes the
                            ' address and is removed. Then " 32" is searched again.
                            If nPos2 < i1 And nPos2 > 0 Then
                                ' Remove last adress if more than two
                                sE_Adr1 = Mid$(sLine86, i1 + 3)
                                sLine86 = Left$(sLine86, i1 - 1)
                                nPos2 = InStrRev(sLine86, " 32")
                            End If
                            ' Len - nPos2 counts "32" plus the name, so a name of 4 to 33
                            ' characters after the last " 32" is accepted.
                            If Len(sLine86) - nPos2 <= 35 And Len(sLine86) - nPos2 > 5 And nPos2 > 0 Then
                                ' Name found after codes-32
                                sE_Name = RTrim(Mid$(sLine86, nPos2 + 3))
                                ' A name containing both "." and "," is rejected and left in the
                                ' text. Otherwise the name is removed from the text, which then
                                ' becomes free text.
                                If InStr(1, sE_Name, ".") > 0 Then
                                    If InStr(1, sE_Name, ",") > 0 Then
                                        sE_Name = ""
                                    Else
                                        sLine86 = Left$(sLine86, nPos2 - 1)
                                    End If
                                Else
                                    sLine86 = Left$(sLine86, nPos2 - 1)
                                End If
                            End If
                            sImportLineBuffer = sLine86
                        End If

                        ' Splits the remaining text into 40-character free texts; 95 characters
                        ' give pieces of 40, 40 and 15.
                        Do While Len(sImportLineBuffer) > 0
                            oFreetext = oInvoice.Freetexts.Add
                            If Len(sImportLineBuffer) > 40 Then
                                oFreetext.Text = Left$(sImportLineBuffer, 40)
                                sImportLineBuffer = Mid$(sImportLineBuffer, 41)
                            Else
                                oFreetext.Text = sImportLineBuffer
                                sImportLineBuffer = ""
                            End If
                        Loop
                    End If

                ElseIf Mid(sImportLineBuffer, 5, 4) = "/DC/" Then
                    ' The /DC/ format is used to split the text into coded parts.

                    'Remove spaces;
                    sLine2 = Replace(sImportLineBuffer, "#", "")
                    ' Scanning starts at 9, just past ":86:/DC/". The text up to the first
                    ' recognised code is stored as part "DC".
                    i1 = 9
                    iCounter = 9

                    iDCNo = 0 ' Number of DC-splits
                    sTmp = "DC"

                    ' Looks for "/XX/" where XX is DC, RO, DO, IO, OB, BB or MP. Any other slash
                    ' is skipped alone, so slashes inside a value do not split it.
                    Do While iCounter < Len(sLine2)
                        nPos1 = InStr(iCounter, sLine2, "/")
                        If nPos1 > 0 Then
                            'Her jobber vi videre
                            If Mid(sLine2, nPos1 + 3, 1) = "/" Then
                                sDCRaw = Mid(sLine2, nPos1 + 1, 2)
                                Select Case sDCRaw
                                    Case "DC"
                                        sDCFirstChar = "DC"
                                    Case "RO"
                                        sDCFirstChar = "RO"
                                    Case "DO"
                                        sDCFirstChar = "DO"
                                    Case "IO"
                                        sDCFirstChar = "IO"
                                    Case "OB"
                                        sDCFirstChar = "OB"
                                    Case "BB"
                                        sDCFirstChar = "BB"
                                    Case "MP"
                                        sDCFirstChar = "MP"
                                    Case Else
                                        sDCFirstChar = ""
                                End Select

                                If Len(sDCFirstChar) = 2 Then
                                    'Store DC-part
                                    ReDim Preserve arrDC(2, iDCNo)
                                    arrDC(0, iDCNo) = sTmp
                                    arrDC(1, iDCNo) = CStr(i1)
                                    arrDC(2, iDCNo) = CStr(nPos1 - i1)
                                    ' Store new DC-part
                                    sTmp = sDCFirstChar
                                    ' The next part starts after the four-character "/XX/". For
                                    ' ":86:/DC/Invoice 12/OB/John Smith/RO/12345", this stores
                                    ' ("DC",9,10), then ("OB",23,10), then ("RO",37,5) after the
                                    ' loop.
                                    i1 = nPos1 + 4
                                    iCounter = nPos1 + 4
                                    iDCNo = iDCNo + 1
                                Else
                                    'Might also be RO-number
                                    iCounter = nPos1 + 1
                                End If
                            Else
                                ' A slash not followed by a code and a closing slash is skipped
                                ' by itself.
                                iCounter = nPos1 + 1
                            End If
                        Else
                            'No more slash, the last part runs to the end
                            nPos1 = Len(sLine2) + 1
                            Exit Do
                        End If
                    Loop

                    ' The last open part runs to the end of the line and is stored only if at
                    ' least one code split the text.
                    If iDCNo > 0 Then
                        ReDim Preserve arrDC(2, iDCNo)
                        arrDC(0, iDCNo) = sTmp
                        arrDC(1, iDCNo) = CStr(i1)
                        arrDC(2, iDCNo) = CStr(Len(sLine2) + 1 - i1)
                    End If

                    ' When no code was found, arrDC is never dimensioned, and the else branch
                    ' splits the whole text into free texts.
                    If Not Array_IsEmpty(arrDC) Then
                        For iCounter = 0 To UBound(arrDC, 2)
                            Select Case arrDC(0, iCounter)
                                Case "DC"
                                    sTmp = Mid(sLine2, CInt(arrDC(1, iCounter)), CInt(arrDC(2, iCounter)))
                                    'Lag Freetexts
                                    Do While Len(sTmp) > 0
                                        oFreetext = oInvoice.Freetexts.Add
                                        If Len(sTmp) > 40 Then
                                            ' Only DC text is marked with qualifier "2"; MP free
                                            ' texts below keep the default.
                                            oFreetext.Qualifier = "2" 'Unstructured
                                            oFreetext.Text = Left$(sTmp, 40)
                                            sTmp = Mid$(sTmp, 41)
                                        Else
                                            oFreetext.Qualifier = "2" 'Unstructured
                                            oFreetext.Text = sTmp
                                            sTmp = ""
                                        End If
                                    Loop
                                Case "RO"
                                    sREF_Bank2 = Mid(sLine2, CInt(arrDC(1, iCounter)), CInt(arrDC(2, iCounter)))
                                Case "DO"
                                    'Leave it! (Recieving bank)
                                Case "IO"
                                    'Leave it! (Internal Data)
                                Case "OB"
                                    ' OB holds name and address together. The first 29 characters
                                    ' become the name and the rest the address.
                                    If arrDC(2, iCounter) > 29 Then
                                        sE_Name = Mid(sLine2, CInt(arrDC(1, iCounter)), 29)
                                        sE_Adr1 = Mid(sLine2, CInt(arrDC(1, iCounter)) + 29, CInt(arrDC(2, iCounter)) - 29)
                                    Else
                                        sE_Name = Mid(sLine2, CInt(arrDC(1, iCounter)), CInt(arrDC(2, iCounter)))
                                    End If
                                Case "BB"
                                    sI_Name = Mid(sLine2, CInt(arrDC(1, iCounter)), CInt(arrDC(2, iCounter)))
                                Case "MP"
                                    sTmp = Mid(sLine2, CInt(arrDC(1, iCounter)), CInt(arrDC(2, iCounter)))

                                    ' MP text is cut before any "/OCMT/" block.
                                    If InStr(1, sTmp, "/OCMT/") > 0 Then
                                        sTmp = Left(sTmp, InStr(1, sTmp, "/OCMT/") - 1)
                                    End If
                                    'Lag Freetexts
                                    Do While Len(sTmp) > 0
                                        oFreetext = oInvoice.Freetexts.Add
                                        If Len(sTmp) > 40 Then
                                            oFreetext.Text = Left$(sTmp, 40)
                                            sTmp = Mid$(sTmp, 41)
                                        Else
                                            oFreetext.Text = sTmp
                                            sTmp = ""
                                        End If
                                    Loop
                                Case Else
                            End Select
                        Next iCounter

                    Else

                        Do While Len(sLine2) > 0
                            oFreetext = oInvoice.Freetexts.Add
                            If Len(sLine2) > 40 Then
                                oFreetext.Text = Left$(sLine2, 40)
                                sLine2 = Mid$(sLine2, 41)
                            Else
                                oFreetext.Text = sLine2
                                sLine2 = ""
                            End If
                        Loop

                    End If

                ElseIf oCargo.Bank = valdeNia.BabelFiles.Bank.Valvoro Then
                    ' For Valvoro, /ORDP/ and /BENM/ are parsed only while no name is set yet. An
                    ' earlier name, for example from a leading /ORDP/, skips this step.
                    sLine86 = Replace(sImportLineBuffer, "#", "")
                    If EmptyString(sE_Name) Then
                        i1 = 0
                        nPos1 = 0
                        nPos2 = 0
                        i1 = InStr(1, sLine86, "/ORDP/", vbTextCompare)
                        If i1 > 0 Then
                            nPos1 = InStr(i1 + 6, sLine86, "/")

                            If nPos1 = 0 Then
                                sE_Name = Mid(sLine86, i1 + 6)
                                sLine86 = Left(sLine86, i1 - 1)
                            Else
                                sE_Name = Mid(sLine86, i1 + 6, nPos1 - i1 - 6)
                                ' The value is removed but the slash that ended it is kept, so the
                                ' next tag stays intact.
                                sLine86 = Left(sLine86, i1 - 1) & Mid(sLine86, nPos1)
                            End If
                            sE_Name = Left(sE_Name, 35)
                            ' A "?" inside the 35-character name separates the name from the city.
                            nPos2 = InStr(1, sE_Name, "?", vbTextCompare)
                            If nPos2 > 0 Then
                                ' Delimiter between name and city
                                sE_City = Mid$(sE_Name, nPos2 + 1)
                                sE_Name = Left$(sE_Name, nPos2 - 1)
                            End If
                        End If

                        i1 = 0
                        nPos1 = 0
                        i1 = InStr(1, sLine86, "/BENM/", vbTextCompare)
                        If i1 > 0 Then
                            nPos1 = InStr(i1 + 6, sLine86, "/")

                            If nPos1 = 0 Then
                                sI_Name = Mid(sLine86, i1 + 6)
                                sLine86 = Left(sLine86, i1 - 1)
                            Else
                                sI_Name = Mid(sLine86, i1 + 6, nPos1 - i1 - 6)
                                sLine86 = Left(sLine86, i1 - 1) & Mid(sLine86, nPos1)
                            End If

                            sI_Name = Left(sI_Name, 35)
                        End If
                        ' The /REMI/ and ":86:" markers are removed only in this branch, so with a
                        ' name already set they stay in the free text.
                        sLine86 = Replace(sLine86, "/REMI/", "")
                        sLine86 = Replace(sLine86, ":86:", "")

                    End If

                    Do While Len(sLine86) > 0
                        oFreetext = oInvoice.Freetexts.Add
                        If Len(sLine86) > 40 Then
                            oFreetext.Text = Left$(sLine86, 40)
                            sLine86 = Mid$(sLine86, 41)
                        Else
                            oFreetext.Text = sLine86
                            ' Setting the string to Nothing makes Len return 0, which ends the
                            ' loop.
                            sLine86 = Nothing
                        End If
                    Loop

                Else

                    ' For other banks, the tag is stripped and "#" removed, then the name is
                    ' sought by reference match or after " 32".
                    sImportLineBuffer = Mid$(sImportLineBuffer, 5)
                    ' Remove spaces
                    sImportLineBuffer = Replace(sImportLineBuffer, "#", "")
                    ' Lines longer than 57 characters have their text from position 37 compared
                    ' with the bank reference, with spaces removed and padding to 20.
                    If Len(sImportLineBuffer) > 57 Then
                        ' Extract possible other party from last part of :86:
                        sLine86 = Replace(Mid(sImportLineBuffer, 37), " ", "")
                        sLine86 = PadRight(sLine86, 20, " ")
                    Else
                        sLine86 = ""
                    End If
                    ' When the bank reference, spaces removed, appears in that tail, the first 36
                    ' characters are taken as the name. References longer than 20 characters are
                    ' matched on their first 20 only, and those of 10 characters or fewer are
                    ' never matched.
                    If Len(sREF_Bank1) > 20 Then
                        If InStr(Left(sLine86, 20), Replace(Left(sREF_Bank1, 20), " ", ""), vbTextCompare) <> 0 Then
                            sE_Name = Trim(Left(sImportLineBuffer, 36))
                        End If
                    ElseIf Len(sREF_Bank1) > 10 Then
                        If InStr(Left(sLine86, 20), Replace(sREF_Bank1, " ", ""), vbTextCompare) <> 0 Then
                            sE_Name = Trim(Left(sImportLineBuffer, 36))
                        End If
                    End If
                    ' Same trailer, address and name extraction as the fallback used for numbered
                    ' subfields.
                    If EmptyString(sE_Name) Then
                        If Len(sImportLineBuffer) - InStrRev(sImportLineBuffer, " 34") = 5 Then
                            sLine86 = Left$(sImportLineBuffer, Len(sImportLineBuffer) - 5)
                        Else
                            sLine86 = sImportLineBuffer
                        End If
                        i1 = InStrRev(sLine86, " 33")
                        nPos2 = InStrRev(sLine86, " 32")
                        If nPos2 < i1 And nPos2 > 0 Then
                            ' Remove last adress if more than two
                            sE_Adr1 = Mid$(sLine86, i1 + 3)
                            sLine86 = Left$(sLine86, i1 - 1)
                            nPos2 = InStrRev(sLine86, " 32")
                        End If
                        If Len(sLine86) - nPos2 <= 35 And Len(sLine86) - nPos2 > 5 And nPos2 > 0 Then
                            ' Name found after codes-32
                            sE_Name = RTrim(Mid$(sLine86, nPos2 + 3))
                            If InStr(1, sE_Name, ".") > 0 Then
                                If InStr(1, sE_Name, ",") > 0 Then
                                    sE_Name = ""
                                Else
                                    sLine86 = Left$(sLine86, nPos2 - 1)
                                End If
                            Else
                                sLine86 = Left$(sLine86, nPos2 - 1)
                            End If
                        End If
                        sImportLineBuffer = sLine86
                    End If

                    Do While Len(sImportLineBuffer) > 0
                        oFreetext = oInvoice.Freetexts.Add
                        If Len(sImportLineBuffer) > 40 Then
                            oFreetext.Text = Left$(sImportLineBuffer, 40)
                            sImportLineBuffer = Mid$(sImportLineBuffer, 41)
                        Else
                            oFreetext.Text = sImportLineBuffer
                            sImportLineBuffer = ""
                        End If
                    Loop
                End If

                ' Asks for the account lookup and ends the loop, without reading a new line.
                bPaymentSetForCreditAccount = True
                bLine2Set = True

			ElseIf sLine1 = ":90C" Then
				'Ignore
				bReadNextLine = False
				bLine1Set = False
				sLine2 = sImportLineBuffer
				Exit Do

			ElseIf sLine1 = ":90D" Then
				'Ignore
				bReadNextLine = False
				bLine1Set = False
				sLine2 = sImportLineBuffer
				Exit Do

			ElseIf sLine1 = "-}{5" Then
				' The block end stops the loop the same way.
				bReadNextLine = False
				bLine1Set = False
				sLine2 = sImportLineBuffer
				Exit Do
			End If
			' End of file ends the loop before the account lookup and read below, whatever flags
			' the branch set.
			If oFile.AtEndOfStream Then
				Exit Do
			End If

			If bPaymentSetForCreditAccount Then
                If bProfileInUse Then
                    ' The own reference and account go to resource.CheckAccountNo, which sets
                    ' iFilenameOut_ID while a profile is in use.
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
				End If
			End If
            If bReadNextLine Then
                ' The current line is saved before reading, so the :61: text is still available as
                ' free text on the next pass.
                sEarlierBufferLine1 = sImportLineBuffer
                sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)
            End If
			If bLine2Set Then
                Exit Do
			End If
		Loop

		' Ensures each call leaves at least one invoice, carrying the stored amount, for example
		' at end of file.
		If oInvoices.Count = 0 Then
			'Write last Invoice
			oInvoice = oInvoices.Add()
			oInvoice.VB_Profile = oProfile
			oInvoice.MON_InvoiceAmount = Trim(nMON_InvoiceAmount)
            If sStatusCode = "02" Then
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_AccountAmount
            End If
            oInvoice.ImportFormat = iImportFormat

        End If

        ' For RALNEBEX, a missing currency on an account starting "FI" defaults to EUR. The
        ' payment date is moved through GetBankday with "FI".
        If oCargo.Special = "RALNEBEX" Then
            If EmptyString(sMON_InvoiceCurrency) Then
                If Left(sI_Account, 2) = "FI" Then
                    sMON_InvoiceCurrency = "EUR"
                    sMON_TransferCurrency = "EUR"
                    sMON_OriginallyPaidCurrency = "EUR"
                End If
            End If
            dDate_Payment = GetBankday(dDate_Payment, "FI", 0)
        End If

		' Hands back sLine2 so the caller can continue from the line that stopped the loop.
		ReadMT940E_Valvoro = sLine2

    End Function

End Class
