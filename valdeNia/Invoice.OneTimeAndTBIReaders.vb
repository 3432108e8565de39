' Parses the body of one invoice from several import formats into the fields of this partial
' Invoice: the invoice amount (nMON_InvoiceAmount), identifiers, references, bank codes and a list
' of free-text lines. Each reader starts from the record already held in sImportLineBuffer and
' fills the shared fields and the free-text collection. Some readers advance oFile through a
' format-specific record reader; others leave the buffer as it is. Each reader returns the line
' the caller must handle next. Option Compare Text makes the string comparisons below, such as
' record codes, "OLD_STANDARD" and "Salary", case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Invoice

    ' local variable(s) to hold property value(s)

    Private Function ReadMiderel_Innbet_Ktoinf_utl() As String
        ' Collects the text of "26" records into free texts and stops at a "25" or "27" record, at
        ' end of file, or at any other record, which is reported as import error 10010-001.
        ' Positions 5–69 of each "26" line are cut into 40-character pieces, so a full
        ' 65-character field gives one text of 40 characters and one of 25.
        Dim oFreeText As Freetext
        Dim bx As Boolean
        Dim sPart1BuyText As String
        Dim sFreetext As String
        Dim sRestOfLine As String

        ' bx stays False until a "26" record has been handled, so a buffer that starts with "25"
        ' or "27" is returned without reading a further line.
        Do While True

            'Check if next line is "Rest of part one"
            Select Case Left(sImportLineBuffer, 2)
                Case "25"
                    'Rest of part one
                    Exit Do
                Case "26"
                    sRestOfLine = Mid(sImportLineBuffer, 5, 65)
                    sPart1BuyText = sPart1BuyText & sRestOfLine
                    Do While Len(sPart1BuyText) > 40
                        sFreetext = Left(sPart1BuyText, 40)
                        oFreeText = Me.Freetexts.Add
                        oFreeText.Text = sFreetext
                        sPart1BuyText = Mid(sPart1BuyText, 41)
                    Loop
                    ' The remainder is stored and cleared here, so text never carries over into
                    ' the next record's 40-character pieces.
                    If Len(sPart1BuyText) > 0 Then
                        oFreeText = Me.Freetexts.Add
                        oFreeText.Text = sPart1BuyText
                        sPart1BuyText = ""
                    End If
                    bx = True
                Case "27"
                    Exit Do
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                    Exit Do

            End Select
            If bx Then
                sImportLineBuffer = oFile.ReadLine
            End If
            'If the last line is part1 with no part2, exit
            If oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop

        ' Every "26" branch clears sPart1BuyText, so this block adds a text only if the buffer
        ' still holds text when the loop ends, and then at most 40 characters.
        If Not EmptyString(sPart1BuyText) Then
            oFreeText = Me.Freetexts.Add
            oFreeText.Text = Left(sPart1BuyText, 40)  'take rest of line 2 and put it in
        End If

        ReadMiderel_Innbet_Ktoinf_utl = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one comma-separated record with quoted fields, sets the amount, the unique ID or free
    ''' texts, and the bank code, and then moves to the next record through
    ''' ReadValvoro_DK_DomesticRecord.
    ''' </summary>
    Private Function ReadValvoro_DK_Domestic() As String
        Dim i As Short
        Dim oFreeText As Freetext
        Dim sFreetext As String
        Dim nAmount As Double

        ' A field 9 without "." or "," is taken as whole units and multiplied by 100, so "125"
        ' gives 12500. Otherwise both separators are stripped, so "1.250,50" gives 125050.
        If InStr(xDelim(sImportLineBuffer, ",", 9, """"), ".") = 0 And InStr(xDelim(sImportLineBuffer, ",", 9, """"), ",") = 0 Then
            'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
            nMON_InvoiceAmount = Val(xDelim(sImportLineBuffer, ",", 9, """")) * 100
        Else
            'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
            nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ",", 9, """"), ",", ""), ".", ""))
        End If


        'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
        nAmount = Val(Replace(xDelim(sImportLineBuffer, ",", 14, """"), ",", ""))
        ' Val of an empty field is 0, so field 14 replaces the field 9 amount only when it holds a
        ' non-zero value.
        If nAmount <> 0 Then
            nMON_InvoiceAmount = nAmount
        End If
        bAmountSetInvoice = True
        'Check if we have to set the unique ID:
        If xDelim(sImportLineBuffer, ",", 1, """") = "ERH351" Then
            sUnique_Id = xDelim(sImportLineBuffer, ",", 11, """")
        ElseIf xDelim(sImportLineBuffer, ",", 1, """") = "ERH352" Then
            sUnique_Id = xDelim(sImportLineBuffer, ",", 11, """")
        ElseIf xDelim(sImportLineBuffer, ",", 1, """") = "ERH354" Then
            sUnique_Id = xDelim(sImportLineBuffer, ",", 11, """")
        ElseIf xDelim(sImportLineBuffer, ",", 1, """") = "ERH357" Then
            sUnique_Id = xDelim(sImportLineBuffer, ",", 11, """")
        ElseIf xDelim(sImportLineBuffer, ",", 1, """") = "ERH358" Then
            sUnique_Id = xDelim(sImportLineBuffer, ",", 11, """")
        Else

            'Is the first ERH400 or ERH500?
            If xDelim(sImportLineBuffer, ",", 1, """") = "ERH400" Or xDelim(sImportLineBuffer, ",", 1, """") = "ERH500" Then
                ' For ERH400 and ERH500 only fields 33–36 become free texts. Other record codes
                ' use fields 33–73. Empty fields are skipped and the rest are padded to 40
                ' characters.
                For i = 33 To 36
                    sFreetext = xDelim(sImportLineBuffer, ",", i, """")
                    If Len(sFreetext) > 0 Then
                        oFreeText = oFreetexts.Add
                        oFreeText.Text = PadRight(sFreetext, 40, " ")
                    End If
                Next i
            Else
                For i = 33 To 73
                    sFreetext = xDelim(sImportLineBuffer, ",", i, """")
                    If Len(sFreetext) > 0 Then
                        oFreeText = oFreetexts.Add
                        oFreeText.Text = PadRight(sFreetext, 40, " ")
                    End If
                Next i
            End If
        End If


        ' This check is separate from the one above, because record codes in the ERH35x group
        ' never reach it through the Else branch.
        If xDelim(sImportLineBuffer, ",", 1, """") = "ERH400" Or xDelim(sImportLineBuffer, ",", 1, """") = "ERH500" Then
            sSTATEBANK_Code = xDelim(sImportLineBuffer, ",", 15, """")
        End If

        sImportLineBuffer = ReadValvoro_DK_DomesticRecord(oFile)

        ReadValvoro_DK_Domestic = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads a fixed-width record. The amount at positions 59–70 is used without scaling. For pay
    ''' code "301" the unique ID is positions 30–31 followed by positions 15–29, and the single free
    ''' text comes from positions 104–123. Otherwise up to 15 following records each give three
    ''' 35-character texts.
    ''' </summary>
    Private Function ReadErhvervsGiro() As String
        Dim sFreetext As String
        Dim oFreeText As Freetext
        Dim x As Short

        'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
        nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 59, 12))
        If oCargo.PayCode = "301" Then
            sUnique_Id = Mid(sImportLineBuffer, 30, 2) & Mid(sImportLineBuffer, 15, 15)
            sFreetext = Mid(sImportLineBuffer, 104, 20)
            If Not EmptyString(sFreetext) Then
                oFreeText = oFreetexts.Add
                oFreeText.Text = PadRight(sFreetext, 40, " ")
            End If
            sImportLineBuffer = ReadErhvervsgiroRecord(oFile, oCargo.Special, 125)
        Else
            'First freetext, either Arkivreferansen or invoice number
            oFreeText = oFreetexts.Add
            ' The free text entry is added before this check, so a blank field at positions
            ' 104–123 still leaves one entry with no text set.
            If Len(Trim(Mid(sImportLineBuffer, 104, 20))) > 0 Then
                oFreeText.Text = PadRight(Mid(sImportLineBuffer, 104, 20), 40, " ")
            End If
            'Then insert all freetexts. Look for maximum 15 records.
            For x = 1 To 15
                ' A record whose positions 8–9 hold "20", "30" or "99" ends the text block and is
                ' returned to the caller unprocessed.
                sImportLineBuffer = ReadErhvervsgiroRecord(oFile, oCargo.Special, 125)
                If Mid(sImportLineBuffer, 8, 2) = "20" Or Mid(sImportLineBuffer, 8, 2) = "30" Or Mid(sImportLineBuffer, 8, 2) = "99" Then
                    Exit For
                End If
                sFreetext = Mid(sImportLineBuffer, 11, 35)
                ' Mid returns an empty string only when the record is shorter than the start
                ' position, so blank but present fields still add padded entries.
                If Len(sFreetext) > 0 Then
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = PadRight(sFreetext, 40, " ")
                End If
                sFreetext = Mid(sImportLineBuffer, 49, 35)
                If Len(sFreetext) > 0 Then
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = PadRight(sFreetext, 40, " ")
                End If
                sFreetext = Mid(sImportLineBuffer, 87, 35)
                If Len(sFreetext) > 0 Then
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = PadRight(sFreetext, 40, " ")
                End If
            Next x
        End If

        ReadErhvervsGiro = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads a semicolon record. Field 5 is trimmed, its comma becomes a decimal point, and the
    ''' value is scaled by 100, so "1234,50" gives 123450. Field 6 is cut into 40-character texts.
    ''' No further line is read, so the caller receives the same buffer.
    ''' </summary>
    Private Function norlelinReadOneTimeFormat() As String
        Dim oFreeText As Freetext
        Dim sFreetext As String

        'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
        nMON_InvoiceAmount = Val(Replace(Trim(xDelim(sImportLineBuffer, ";", 5)), ",", ".")) * 100
        bAmountSetInvoice = True
        'Fritekst:
        sFreetext = xDelim(sImportLineBuffer, ";", 6)
        Do While True
            If Len(sFreetext) > 0 Then
                oFreeText = oFreetexts.Add
                oFreeText.Text = Left(sFreetext, 40)
                sFreetext = Mid(sFreetext, 41)
            Else
                Exit Do
            End If
        Loop

        norlelinReadOneTimeFormat = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Field 9 gives the amount, scaled as in the semicolon reader above. Four fixed free texts are
    ''' added, the first being a literal prefix joined to field 1. The next line then comes from
    ''' ReadGenericRecord.
    ''' </summary>
    Private Function ReadOneTimeFormat() As String
        Dim oFreeText As Freetext
        Dim sFreetext As String

        'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
        nMON_InvoiceAmount = Val(Replace(Trim(xDelim(sImportLineBuffer, ";", 9)), ",", ".")) * 100
        bAmountSetInvoice = True

        sFreetext = "Forikringstaker " & xDelim(sImportLineBuffer, ";", 1)
        oFreeText = oFreetexts.Add
        oFreeText.Text = sFreetext
        oFreeText = oFreetexts.Add
        oFreeText.Text = "Utbetaling av eierverdier ifm omdanning "
        oFreeText = oFreetexts.Add
        oFreeText.Text = "av Fjellvik Forsikring til "
        oFreeText = oFreetexts.Add
        oFreeText.Text = "aksjeselskap. Skatten er fratrukket."
        sImportLineBuffer = ReadGenericRecord(oFile)

        ReadOneTimeFormat = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Reads a semicolon record with quoted fields. Field 22 loses its spaces and has its comma
    ''' turned into a decimal point, so "1 500,25" gives 150025. Fields 11 and 12 give the bank code
    ''' and text.
    ''' </summary>
    Private Function ReadZenmeTro_TBIW_Standard() As String
        Dim oFreeText As Freetext
        Dim sFirstText As String
        Dim sTransType As String

        sSTATEBANK_Code = xDelim(sImportLineBuffer, ";", 11, """")
        sSTATEBANK_Text = xDelim(sImportLineBuffer, ";", 12, """")
        'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
        nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ";", 22, """"), ",", "."), " ", "")) * 100
        bAmountSetInvoice = True

        sTransType = xDelim(sImportLineBuffer, ";", 1, """")
        ' "ACH" and "Salary" rows take their text from field 44 and their own reference from field
        ' 43. Every other type takes its text from field 40.
        If sTransType = "ACH" Or sTransType = "Salary" Then
            sFirstText = xDelim(sImportLineBuffer, ";", 44, """")
            sREF_Own = xDelim(sImportLineBuffer, ";", 43, """")
        Else
            sFirstText = xDelim(sImportLineBuffer, ";", 40, """")
        End If
        'First freetext line
        Do While True
            ' The entry is added before the length test, so an empty text still yields one free
            ' text. A 90-character text gives pieces of 40, 40 and 10.
            oFreeText = oFreetexts.Add
            oFreeText.Text = Left(sFirstText, 40)
            sFirstText = Mid(sFirstText, 41)
            If Len(sFirstText) = 0 Then
                Exit Do
            End If
        Loop

        If sTransType = "FI" Then 'TBIW EUR
            ' For "FI" rows the unique ID is whatever SplitFI returns for field 33 with argument
            ' 2.
            sUnique_Id = SplitFI(xDelim(sImportLineBuffer, ";", 33, """"), 2) ' Customer number
        End If

        ' At end of stream the current line is returned unchanged.
        If (Not oFile.AtEndOfStream) Then
            sImportLineBuffer = ReadExcelRecord(oFile)
        End If

        ReadZenmeTro_TBIW_Standard = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Reads a comma-separated record with quoted fields. Field 5 is cleaned of spaces and scaled
    ''' by 100. Field 6 is cut into 40-character free texts, with at least one entry even when
    ''' empty. Field 8 gives the own reference.
    ''' </summary>
    Private Function ReadDnBNOR_UK_TBI_Standard() As String

        Dim oFreeText As Freetext
        Dim sFreetext As String
        Dim iTypeOffset As Integer
        'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
        nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ",", 5, """"), ",", "."), " ", "")) * 100
        bAmountSetInvoice = True

        'Customer info, not to be used.
        sFreetext = xDelim(sImportLineBuffer, ",", 6, """")
        Do While True
            oFreeText = oFreetexts.Add
            oFreeText.Text = Left(sFreetext, 40)
            sFreetext = Mid(sFreetext, 41)
            If Len(sFreetext) = 0 Then
                Exit Do
            End If
        Loop
        sREF_Own = xDelim(sImportLineBuffer, ",", 8, """")
        ' The "OLD_STANDARD" setting shifts the bank code and text one field right, from fields 34
        ' and 35 to fields 35 and 36.
        If oCargo.Special = "OLD_STANDARD" Then
            iTypeOffset = 1
        Else
            iTypeOffset = 0
        End If

        sSTATEBANK_Code = xDelim(sImportLineBuffer, ",", 34 + iTypeOffset, """")
        sSTATEBANK_Text = xDelim(sImportLineBuffer, ",", 35 + iTypeOffset, """")

        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadExcelRecord(oFile)
        Else
            ' Unlike the semicolon reader above, end of stream returns an empty line rather than
            ' the one already processed.
            sImportLineBuffer = ""
        End If

        ReadDnBNOR_UK_TBI_Standard = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Reads one fixed-width record with extension parts appended. Positions 186–187 give the
    ''' number of parts, and a blank value gives 0, so the loop is skipped. Position 183 set to "1"
    ''' takes the amount from positions 80–90, otherwise from 51–61. The customer number comes from
    ''' positions 32–44. No further line is read.
    ''' </summary>
    Private Function ReadDTAUS() As String
        Dim iStartPos As Short
        Dim iNoOfTransactions As Short
        Dim i, j As Short
        Dim oFreeText As Freetext

        iNoOfTransactions = CShort(Val(Mid(sImportLineBuffer, 186, 2)))
        If Mid(sImportLineBuffer, 183, 1) = "1" Then
            'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 80, 11))
            bAmountSetInvoice = True
        Else
            'UPGRADE_WARNING: The Val() return type is now Double. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="2EED02CB-5C0E-4DC1-AE94-4FAA3A30F51A"'
            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 51, 11))
            bAmountSetInvoice = True
        End If
        sCustomerNo = Mid(sImportLineBuffer, 32, 13)
        i = 0
        j = 0

        If Len(Trim(Mid(sImportLineBuffer, 156, 27))) > 0 Then
            oFreeText = oFreetexts.Add
            oFreeText.Text = Mid(sImportLineBuffer, 156, 27)
        End If
        For iStartPos = 1 To iNoOfTransactions
            ' Each part begins with a two-character type. Parts typed "02" add their 27 characters
            ' plus 13 spaces as a 40-character text. A fourteenth such part raises error 10028-020
            ' and is not added.
            If Mid(sImportLineBuffer, 188 + ((iStartPos - 1) * 29) + j, 2) = "02" Then
                i = i + 1
                If i > 13 Then
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10028-020", "", "", "", 0)
                Else
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = Mid(sImportLineBuffer, 188 + ((iStartPos - 1) * 29) + 2 + j, 27) & Space(13)
                End If
            End If
            'The rest of the transactions on the line have a length which
            ' deviates from 29. Have to find the correct distance between them,
            'so iStartPo will start on 2 (the above Mid-assignment')
            Select Case iStartPos
                ' The extra offset j moves later parts past the gaps on the line. Part 1 starts at
                ' 188, part 2 at 217 and part 3 at 188+58+11=257. After part 6 j becomes 23, so
                ' part 7 starts at 188+174+23=385.
                Case 2
                    j = j + 11
                Case 6
                    j = j + 12
                Case 10
                    j = j + 12
                Case 14
                    j = j + 12
            End Select

        Next iStartPos

        'Find startpos for this transactions, add the 2 bytes of tranasaction lenght

        ReadDTAUS = sImportLineBuffer
    End Function



End Class
