' Reads one delimited import line into this invoice according to the profile in oCargo.Special,
' then moves the shared line buffer to the next record and returns it. Each branch takes fields
' from sImportLineBuffer by position with xDelim. Depending on the profile it sets the amount and
' raises bAmountSetInvoice, and fills freetext lines, own reference, invoice number, unique id,
' customer number or state bank fields. Option Compare Text makes the profile and other string
' comparisons case-insensitive. The JDE_VALROBEX_USERS_NYDRM branch reads ahead by itself, so the
' closing read is skipped for it. Any profile not listed only advances the buffer.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports valdeNia.BabelFiles
Imports valdeNia.DataLayer

Partial Public Class Invoice

    ''' <summary>
    ''' The caller must continue with the returned line, because sImportLineBuffer already holds the
    ''' next unread record when this returns.
    ''' </summary>
    Private Function ReadExcelFile() As String
        Dim Freetext As Freetext = Nothing
        Dim sTemp As String

        If UCase$(oCargo.Special) = "SGFINANS" Then
            ' Field 10 is assigned without the multiply-by-100 used in the LITRA/JOKER and
            ' ØSTLENDINGEN branches; Option Strict Off lets the text convert implicitly.
            Me.nMON_InvoiceAmount = Trim(xDelim(sImportLineBuffer, ";", 10))
            bAmountSetInvoice = True

            Dim sTest As String
            sTest = xDelim(sImportLineBuffer, ";", 9)
            ' Field 9 becomes a single freetext line padded to 40 characters.
            sTest = PadRight(sTest, 40, " ")
            Freetext = oFreetexts.Add()
            Freetext.Text = sTest

        ElseIf UCase$(oCargo.Special) = "LITRA" Or UCase$(oCargo.Special) = "JOKER" Then
            ' The amount is scaled by 100, so a field value of 12 stores 1200.
            Me.nMON_InvoiceAmount = Trim(xDelim(sImportLineBuffer, ";", 5)) * 100
            bAmountSetInvoice = True
            Dim sTmpTxt1 As String
            sTmpTxt1 = "Utbytte for " & xDelim(sImportLineBuffer, ";", 3) & " aksjer á kr. " & xDelim(sImportLineBuffer, ";", 4)
            ' Each run of five consecutive spaces is removed; shorter runs are kept.
            sTmpTxt1 = Replace(sTmpTxt1, "     ", "")
            ' Texts over 35 characters are cut into 35-character pieces, each padded to 40. For
            ' example, 80 characters give pieces of 35, 35 and 10, so three freetexts. The loop
            ' ends because Mid from 36 shortens the text on every pass.
            If Len(sTmpTxt1) > 35 Then
                Do
                    Freetext = oFreetexts.Add()
                    Freetext.Text = PadRight(Left(sTmpTxt1, 35), 40, " ")
                    sTmpTxt1 = Mid(sTmpTxt1, 36)
                Loop Until Len(sTmpTxt1) = 0
            Else
                Freetext = oFreetexts.Add()
                ' Text of 35 characters or fewer is stored without padding.
                Freetext.Text = sTmpTxt1
            End If

        ElseIf UCase$(oCargo.Special) = "PLANBO" Then
            Me.nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 7), , ".,", True)
            bAmountSetInvoice = True
            ' This freetext is created first. When field 10 has text it fills this line and a new
            ' one is added, so the lease line from fields 2 and 9 is always the last freetext.
            Freetext = oFreetexts.Add
            'XNET - 25.07.2012 - New row
            If Len(Trim(xDelim(sImportLineBuffer, ";", 10))) > 0 Then
                If xDelim(sImportLineBuffer, ";", 10) <> "" Then
                    Freetext.Text = Trim(xDelim(sImportLineBuffer, ";", 10))
                    Freetext = oFreetexts.Add()
                End If
            End If
            Freetext.Text = "Leil.nr: " & xDelim(sImportLineBuffer, ";", 2) & " Utleieperiode " & xDelim(sImportLineBuffer, ";", 9)

        ElseIf UCase$(oCargo.Special) = "SANDVIK TAMROCK" Then
            ' The line is comma-separated here. The fourth xDelim argument gives the quote
            ' character, as in the branches marked 'remove quotes'.
            Me.nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 2, "'"), , ".,", True)
            bAmountSetInvoice = True
            ' A leading "*" in field 12 marks a unique id, which is stored without the star;
            ' "*12345" gives "12345". Otherwise the invoice number comes from field 8.
            If Left(xDelim(sImportLineBuffer, ",", 12, "'"), 1) = "*" Then
                Me.sUnique_Id = Mid(xDelim(sImportLineBuffer, ",", 12, "'"), 2)
            Else
                Me.sInvoiceNo = xDelim(sImportLineBuffer, ",", 8, "'")
            End If

        ElseIf UCase$(oCargo.Special) = "ØSTLENDINGEN" Then
            Me.nMON_InvoiceAmount = Trim(xDelim(sImportLineBuffer, ";", 2)) * 100
            bAmountSetInvoice = True
            Freetext = oFreetexts.Add()
            Freetext.Text = xDelim(sImportLineBuffer, ";", 8)

        ElseIf UCase$(oCargo.Special) = "IST" Then
            Me.nMON_InvoiceAmount = Trim(xDelim(sImportLineBuffer, ";", 11))
            bAmountSetInvoice = True
            sTemp = Trim$(xDelim(sImportLineBuffer, ";", 9))
            ' If field 9 is empty, the invoice number comes from field 8, with "0" used when that
            ' is empty too. If field 9 has text, it becomes the unique id.
            If EmptyString(sTemp) Then
                Me.sInvoiceNo = Trim$(xDelim(sImportLineBuffer, ";", 8))
                If EmptyString(Me.sInvoiceNo) Then Me.sInvoiceNo = "0"
            Else
                Me.sUnique_Id = Trim$(xDelim(sImportLineBuffer, ";", 9))
            End If

        ElseIf UCase$(oCargo.Special) = "TANDBERG_ACH" Then
            Me.nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 3), , ".,", True)
            bAmountSetInvoice = True
            sTemp = xDelim(sImportLineBuffer, ";", 13)
            ' Freetext and own reference are only taken when field 13 is empty. When field 10 is
            ' empty, "-" is stored so the added freetext is never blank.
            If EmptyString(sTemp) Then 'Then we have found the paymentline
                Freetext = oFreetexts.Add()
                Freetext.Text = xDelim(sImportLineBuffer, ";", 10)
                Me.sREF_Own = xDelim(sImportLineBuffer, ";", 11)
                sTemp = Freetext.Text
                If EmptyString(sTemp) Then Freetext.Text = "-"
            End If

        ElseIf UCase$(oCargo.Special) = "NESPRESSO" Then
            sTemp = xDelim(sImportLineBuffer, ";", 4)
            ' The last four characters of field 4 are dropped before conversion, so the field must
            ' hold at least four characters or Left$ gets a negative length.
            sTemp = Left$(sTemp, Len(sTemp) - 4)
            Me.nMON_InvoiceAmount = ConvertToAmount(sTemp, ".", ",", True)
            bAmountSetInvoice = True
            Me.sUnique_Id = Trim(xDelim(sImportLineBuffer, ";", 9))
            ' Field 10 becomes the invoice number only when PayType is not "I" (case-insensitive
            ' under Option Compare Text) and the trimmed value is under 21 characters. Otherwise
            ' it goes to freetext.
            If (oCargo.PayType <> "I" And Len(Trim$(CStr(xDelim(sImportLineBuffer, ";", 10)))) < 21) Then
                Me.sInvoiceNo = Trim(xDelim(sImportLineBuffer, ";", 10))
            Else
                Freetext = oFreetexts.Add()
                Freetext.Text = Trim(xDelim(sImportLineBuffer, ";", 10))
            End If

        ElseIf UCase$(oCargo.Special) = "FYSIO" Then
            Me.nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 12), , ".,", True)
            bAmountSetInvoice = True

        ElseIf UCase$(oCargo.Special) = "ODIN_UTBETALING" Then
            Me.nMON_InvoiceAmount = ConvertToAmount(Trim(xDelim(sImportLineBuffer, ";", 3)), , ",", True)
            bAmountSetInvoice = True
            ' remove quotes
            sTemp = xDelim(sImportLineBuffer, ";", 6, Chr(34))
            sTemp = PadRight(sTemp, 40, " ")
            Freetext = oFreetexts.Add()
            Freetext.Text = sTemp
            ' Str puts a leading space before positive numbers, which Trim removes. Field 8 "ABC"
            ' with nIndex 3 gives "ABC-3".
            Me.sREF_Own = xDelim(sImportLineBuffer, ";", 8, Chr(34)) & "-" & Trim(Str(nIndex))

        ElseIf UCase$(oCargo.Special) = "ODIN_UTBETALING_UTLAND" Then
            Me.nMON_InvoiceAmount = ConvertToAmount(Trim(xDelim(sImportLineBuffer, ";", 3)), , ",", True)
            bAmountSetInvoice = True
            ' remove quotes
            sTemp = xDelim(sImportLineBuffer, ";", 12, Chr(34))
            sTemp = PadRight(sTemp, 40, " ")
            Freetext = oFreetexts.Add()
            Freetext.Text = sTemp
            Me.sSTATEBANK_Code = xDelim(sImportLineBuffer, ";", 13, Chr(34))
            Me.sSTATEBANK_Text = xDelim(sImportLineBuffer, ";", 14, Chr(34))
            ' Same pattern as the ODIN_UTBETALING branch, but the reference comes from field 32
            ' and the text from field 12.
            Me.sREF_Own = xDelim(sImportLineBuffer, ";", 32, Chr(34)) & "-" & Trim(Str(nIndex))

        ElseIf UCase(oCargo.Special) = "ENERGIKONTO_UTBET" Then
            Me.nMON_InvoiceAmount = ConvertToAmount(Trim$(xDelim(sImportLineBuffer, ";", 1)), , ".", True)
            bAmountSetInvoice = True

            ' A filled field 16 is used only as the unique id. When it is empty, readable freetext
            ' is built from fields 9 and 15 (joined), the amount, field 12 and field 13.
            sTemp = xDelim(sImportLineBuffer, ";", 16).Trim

            If EmptyString(sTemp) Then
                sTemp = xDelim(sImportLineBuffer, ";", 9) & xDelim(sImportLineBuffer, ";", 15)
                If Not EmptyString(sTemp) Then
                    Freetext = oFreetexts.Add
                    Freetext.Text = "Gjelder fakturanummer " & sTemp & ", "
                    Freetext = oFreetexts.Add
                    Freetext.Text = xDelim(sImportLineBuffer, ";", 1).Trim & " kroner."

                End If
                sTemp = xDelim(sImportLineBuffer, ";", 12)
                If Not EmptyString(sTemp) Then
                    Freetext = oFreetexts.Add
                    ' Left$ caps the labelled text at 40 characters, so long references are cut
                    ' off rather than split.
                    Freetext.Text = Left$("Referanse: " & sTemp, 40)

                End If
                sTemp = xDelim(sImportLineBuffer, ";", 13)
                If Not EmptyString(sTemp) Then
                    Freetext = oFreetexts.Add
                    Freetext.Text = Left$("Beskrivelse: " & sTemp, 40)
                End If
            Else
                sUnique_Id = sTemp
            End If

        ElseIf UCase$(oCargo.Special) = "PROFUNDO" Then
            ' Credit line
            Me.nMON_InvoiceAmount = ConvertToAmount(Trim$(xDelim(sImportLineBuffer, ",", 3)), , ",", True)
            bAmountSetInvoice = True
            '*****************************************************************************
            ' Need to have careful splitting of the long freetext
            '*****************************************************************************
            ' Again we ignore VAT
            ' remove quotes
            sTemp = xDelim(sImportLineBuffer, ",", 4, Chr(34))
            ' The freetext is kept to two lines, the first 40 characters and the remainder. The
            ' second line can be empty, or longer than 40 when the field is long.
            sTemp = PadRight(sTemp, 100, " ").Trim

            Freetext = oFreetexts.Add()
            Freetext.Text = Left$(sTemp, 40)

            Freetext = oFreetexts.Add()
            Freetext.Text = Mid$(sTemp, 41)

            Me.sREF_Own = xDelim(sImportLineBuffer, ",", 1)

        ElseIf UCase$(oCargo.Special) = "FREUDENBERG" Then
            Me.sREF_Own = xDelim(sImportLineBuffer, ";", 2, Chr(34))
            Me.sSTATEBANK_Code = xDelim(sImportLineBuffer, ";", 19, Chr(34))
            Me.sSTATEBANK_Text = xDelim(sImportLineBuffer, ";", 20, Chr(34))
            Me.nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 22), , ",", True)
            bAmountSetInvoice = True
            Me.sInvoiceNo = xDelim(sImportLineBuffer, ";", 26, Chr(34))
            Me.sCustomerNo = xDelim(sImportLineBuffer, ";", 27, Chr(34))

            ' Field 28 is split into 40-character freetexts; 95 characters give 40, 40 and 15. An
            ' empty field adds no freetext.
            sTemp = xDelim(sImportLineBuffer, ";", 28, Chr(34))
            If Not EmptyString(sTemp) Then
                Do
                    If sTemp.Length > 40 Then
                        Freetext = oFreetexts.Add
                        Freetext.Text = sTemp.Substring(0, 40)
                        sTemp = sTemp.Substring(40)
                    Else
                        Freetext = oFreetexts.Add
                        Freetext.Text = sTemp
                        sTemp = vbNullString
                    End If
                    If EmptyString(sTemp) Then
                        Exit Do
                    End If
                Loop
            End If

            Me.sUnique_Id = xDelim(sImportLineBuffer, ";", 29, Chr(34))

        ElseIf UCase$(oCargo.Special) = "JDE_VALROBEX_USERS" Then
            ' Fritekst som skal stå på slutten av BETFOR00-postene i klartekst (JDE)
            Dim sFreetexts As String = ""
            Dim iIndex As Integer = 0
            ' Field 12 holds a comma-separated list, and each item becomes one freetext. The loop
            ' stops at the first empty item, so any items after an empty one are not read.
            sTemp = xDelim(sImportLineBuffer, ";", 12, Chr(34))

            Do
                iIndex = iIndex + 1
                sFreetexts = xDelim(sTemp, ",", iIndex)
                If sFreetexts <> "" Then
                    Freetext = oFreetexts.Add()
                    Freetext.Text = sFreetexts
                    sFreetexts = ""
                Else
                    Exit Do
                End If
            Loop

        ElseIf UCase$(oCargo.Special) = "JDE_VALROBEX_USERS_NYDRM" Then
            ' Fritekst som skal stå på slutten av BETFOR00-postene i klartekst (JDE)
            ' Read until new transaction
            Do
                'Get data from the paymentline
                sTemp = xDelim(sImportLineBuffer, ",", 12, Chr(34))
                ' The text is converted from UTF-8 to the Norwegian ANSI character set before it
                ' is stored.
                sTemp = bb_utils.ConvertCharactersFromUTF8ToANSI_NO(sTemp)

                ' Column 1 is the transaction key. It is kept in oCargo.Temp so it can be compared
                ' with the next line read.
                oCargo.Temp = xDelim(sImportLineBuffer, ",", 1, Chr(34))

                If Not EmptyString(sTemp) Then
                    Freetext = oFreetexts.Add()
                    Freetext.Text = sTemp
                End If

                ' This reads ahead into the shared buffer. When the key in column 1 changes, the
                ' loop exits with the buffer holding the first line of the next transaction, and
                ' that line is returned.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)

                If UCase$(oCargo.Special) = "JDE_VALROBEX_USERS_NYDRM" Then
                    If oCargo.Temp <> xDelim(sImportLineBuffer, ",", 1, Chr(34)) Then
                        Exit Do
                    End If
                End If
            Loop


        End If

        ' bad coding, but I know no better way here:
        If UCase$(oCargo.Special) <> "JDE_VALROBEX_USERS_NYDRM" Then
            ' Skipped for the NYDRM profile, because its loop has already read the next line;
            ' reading again would drop a record.
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
        End If

        Return sImportLineBuffer

    End Function
End Class
