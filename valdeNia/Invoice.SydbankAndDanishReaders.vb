Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Invoice

    ' ----used in special situations-----
    ' ----used in special situations-----


    ''' <summary>
    ''' Reads one Sydbank line, chosen by the record code in field 1, fills the invoice values and
    ''' returns the next line from the file.
    ''' </summary>
    Private Function ReadSydbank() As String
        Dim oFreetext As Freetext
        Dim sFreetext As String
        Dim i As Short
        Dim X As String

        'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        If xDelim(sImportLineBuffer, ",", 1, """") = "IB030201000002" Then

            'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ",", 4, """"), ",", ""), ".", ""))
            ' Both separators are stripped before Val, so "1.234,56" becomes 123456; the amount is
            ' kept in øre, not divided by 100.
            bAmountSetInvoice = True

            '    'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        ElseIf xDelim(sImportLineBuffer, ",", 1, """") = "IB030202000005" Or xDelim(sImportLineBuffer, ",", 1, """") = "IB030202000004" Then
            '    ' Textrecord (IB030202000005) or Textrecord for accounting freetext (IB030202000004)
            'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            X = Right(xDelim(sImportLineBuffer, ",", 2, """"), 1)
            ' The text number is the last character of field 2. Only number 1 sets the amount,
            ' from field 4.
            If X = "1" Then
                ' Felt 3: Heading
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ",", 4, """"), ",", ""), ".", ""))
                bAmountSetInvoice = True
                ' Fields 19 to 27 become freetexts; blank fields are skipped and each kept text is
                ' padded to 40 characters.
                For i = 19 To 27
                    'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    sFreetext = Trim(xDelim(sImportLineBuffer, ",", CShort(i), """"))
                    ' 03.02.2021 - check if sFreeText is not empty
                    '21.02.2022 - Need to check if sFreeText is empty before trying to add it
                    If Len(sFreetext) > 0 Then
                        oFreetext = oFreetexts.Add()
                        oFreetext.Text = PadRight(sFreetext, 40, " ")
                    End If

                Next i
            ElseIf X = "2" Then
                ' Felten 12: Eget reference på betalingssedlen.
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sREF_Own = xDelim(sImportLineBuffer, ",", 10, """")
            ElseIf X = "3" Or X = "4" Then
                'Felt 4- 24 - Freetext
                For i = 3 To 24
                    'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    sFreetext = Trim(xDelim(sImportLineBuffer, ",", CShort(i), """"))
                    ' 03.02.2021 - check if sFreeText is not empty
                    '21.02.2022 - Need to check if sFreeText is empty before trying to add it
                    If Len(sFreetext) > 0 Then
                        oFreetext = oFreetexts.Add()
                        oFreetext.Text = PadRight(sFreetext, 40, " ")
                    End If
                Next i
            End If
            'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        ElseIf xDelim(sImportLineBuffer, ",", 1, """") = "IB030204000003" Then
            '    ' Formular-posten, hvis formular indeholder yderligere data for betalingssedlen.kan forekomme flere
            '    ' gange for samme betalingsrecord.
            '
            ' Felt 2: 1= Tekstnummer 1, 2 = Tekstnummer 2 - ?????
            'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            X = Right(xDelim(sImportLineBuffer, ",", 2, """"), 1)
            ' Only text number 1 is read. It carries the amount, the central-bank code (field 18),
            ' the date (field 19) and the text (fields 21 to 23 joined with no separator); other
            ' text numbers are ignored.
            If X = "1" Then
                'Felt 3: Heading
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ",", 4, """"), ",", ""), ".", ""))
                bAmountSetInvoice = True

                'Felt 10- 13 - Freetext
                For i = 10 To 13
                    'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    sFreetext = Trim(xDelim(sImportLineBuffer, ",", CShort(i), """"))
                    ' 03.02.2021 - check if sFreeText is not empty
                    '21.02.2022 - Need to check if sFreeText is empty before trying to add it
                    If Len(sFreetext) > 0 Then
                        oFreetext = oFreetexts.Add()
                        oFreetext.Text = PadRight(sFreetext, 40, " ")
                    End If
                Next i
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sSTATEBANK_Code = Trim(xDelim(sImportLineBuffer, ",", 18, """"))

                'Felt 22, 23 og 24: id,datoIS,tekst.
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sSTATEBANK_Text = Trim(xDelim(sImportLineBuffer, ",", 21, """")) & Trim(xDelim(sImportLineBuffer, ",", 22, """")) & Trim(xDelim(sImportLineBuffer, ",", 23, """"))
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sSTATEBANK_DATE = Trim(xDelim(sImportLineBuffer, ",", 19, """"))



            End If
            'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        ElseIf xDelim(sImportLineBuffer, ",", 1, """") = "IB030207000002" Then
            '    ' Felt 2: 1= Tekstnummer 1, 2 = Tekstnummer 2 - ?????
            'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            X = Right(xDelim(sImportLineBuffer, ",", 2, """"), 1)
            ' Text number 1 carries the amount, a unique ID built from fields 7 and 8 joined, and
            ' freetext from fields 20 to 25.
            If X = "1" Then
                'Felt 3: Heading
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ",", 4, """"), ",", ""), ".", ""))
                bAmountSetInvoice = True
                'Felter 7-8: Freekortart, arkart
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sUnique_Id = Trim(xDelim(sImportLineBuffer, ",", 7, """")) & Trim(xDelim(sImportLineBuffer, ",", 8, """"))

                'Felt 20- 25 - Freetext
                For i = 20 To 25
                    'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    sFreetext = Trim(xDelim(sImportLineBuffer, ",", i, """"))
                    ' 03.02.2021 - check if sFreeText is not empty
                    '21.02.2022 - Need to check if sFreeText is empty before trying to add it
                    If Len(sFreetext) > 0 Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = PadRight(sFreetext, 40, " ")
                    End If

                Next i
            ElseIf X = "2" Or X = "3" Then
                'Felt 4- 24 - Freetext
                For i = 3 To 24
                    'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    sFreetext = Trim(xDelim(sImportLineBuffer, ",", CShort(i), """"))
                    ' 03.02.2021 - check if sFreeText is not empty
                    '21.02.2022 - Need to check if sFreeText is empty before trying to add it
                    If Len(sFreetext) > 0 Then
                        oFreetext = oFreetexts.Add()
                        oFreetext.Text = PadRight(sFreetext, 40, " ")
                    End If
                Next i
            End If
        End If

        ' The next line is read whatever the record type, so an unrecognised line is passed over
        ' without setting any value.
        sImportLineBuffer = ReadSydbankDanskeRecord(oFile)

        ReadSydbank = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Handles comma-separated "008" and "009" records and fixed-width "003" records; other lines
    ''' set nothing.
    ''' </summary>
    Private Function ReadCyberCity() As String
        Dim oFreetext As Freetext
        Dim sFreetext As String

        With Me

            'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If xDelim(sImportLineBuffer, ",", 1, """") = "008" Then

                'Payment amount in øre
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                .nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, ",", 6, """"), ".", "")) / 100
                ' Dots are stripped, then the value is divided by 100, so "123456" gives 1234.56.
                .bAmountSetInvoice = True


                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sFreetext = Trim(xDelim(sImportLineBuffer, ",", 12, """"))

                ' 12.12.2022 - Added test for empty sFreeText to avoid eternal loop with addition of free text with no length
                Do While Len(sFreetext) > 0

                    oFreetext = oFreetexts.Add()
                    oFreetext.Text = PadRight(sFreetext, 40, " ")

                    ' Each pass drops the first 40 characters, so a 95-character text adds three
                    ' freetexts and an empty field adds none; the loop test must stay before the
                    ' Add or blank entries appear.
                    sFreetext = Mid(sFreetext, 41)

                Loop

                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            ElseIf xDelim(sImportLineBuffer, ",", 1, """") = "009" Then


                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                .nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, ",", 6, """"), ".", "")) / 100
                .bAmountSetInvoice = True


                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                .sUnique_Id = Trim(xDelim(sImportLineBuffer, ",", 10, """")) & Trim(xDelim(sImportLineBuffer, ",", 11, """"))

                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                sFreetext = Trim(xDelim(sImportLineBuffer, ",", 12, """"))

                ' 12.12.2022 - Added test for empty sFreeText to avoid eternal loop with addition of free text with no length
                Do While Len(sFreetext) > 0

                    oFreetext = oFreetexts.Add()
                    oFreetext.Text = PadRight(sFreetext, 40, " ")

                    sFreetext = Mid(sFreetext, 41)

                Loop

            ElseIf Left(sImportLineBuffer, 3) = "003" Then

                ' Fixed-width record: 15 characters from position 22, divided by 100, so
                ' "000000000012345" gives 123.45.
                .nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 22, 15)) / 100
                .bAmountSetInvoice = True

                ' Own reference is the 9 characters from position 4, not trimmed.
                .sREF_Own = Mid(sImportLineBuffer, 4, 9)


            End If

        End With

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)

        ReadCyberCity = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Only "010" records are read; every other line is passed over.
    ''' </summary>
    Private Function ReadNSA() As String
        Dim oFreetext As Freetext
        Dim sFreetext As String

        With Me
            'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If xDelim(sImportLineBuffer, ",", 1, """") = "010" Then

                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                .nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, ",", 10, """"), ",", ""))
                ' Only commas are removed and nothing is divided, so "1,234" gives 1234.
                .bAmountSetInvoice = True

                ' One freetext is always added for a "010" record, even when field 13 is empty.
                oFreetext = oFreetexts.Add()
                'UPGRADE_WARNING: Couldn't resolve default property of object xDelim(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                oFreetext.Text = xDelim(sImportLineBuffer, ",", 13, """")

            End If

        End With

        sImportLineBuffer = ReadNSARecord(oFile)

        ReadNSA = sImportLineBuffer

    End Function

    'Added 2008.03.14
    'Leser outgoing Velriza fil
    Private Function ReadVelrizaOutgoing() As String
        Dim oFreeText As Freetext
        Dim sTxt As String

        ' Padding to 120 characters makes both length checks below always true, so a text not
        ' starting with "*" always yields three 40-character freetexts, the later ones possibly
        ' blank; characters past 120 are dropped.
        sTxt = PadRight(Trim(xDelim(sImportLineBuffer, ";", 9, """")), 120, " ")
        ' A leading "*" marks the text as the unique ID, stored without the star, and then no
        ' freetext is added.
        If Left(sTxt, 1) = "*" Then
            sUnique_Id = Trim(Mid(sTxt, 2))
        Else
            oFreeText = oFreetexts.Add
            oFreeText.Text = Left(sTxt, 40)
            If Len(sTxt) > 40 Then
                oFreeText = oFreetexts.Add
                oFreeText.Text = Mid(sTxt, 41, 40)
            End If
            If Len(sTxt) > 80 Then
                oFreeText = oFreetexts.Add
                oFreeText.Text = Mid(sTxt, 81, 40)
            End If

        End If

        nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 10, """"), ",", ""))
        bAmountSetInvoice = True
        ' Every Velriza line gets central-bank code "14" and text "Factoring", whatever its
        ' content.
        STATEBANK_Code = "14"
        sSTATEBANK_Text = "Factoring"


        ' At end of stream the buffer becomes empty and no further line is read.
        If oFile.AtEndOfStream Then
            sImportLineBuffer = ""
        Else
            sImportLineBuffer = ReadExcelRecord(oFile)

            ' The next line must start with "8101" and hold at least 12 semicolons (13 fields);
            ' the semicolon count is the length lost by removing them, e.g. 12 semicolons gives
            ' 12. Otherwise import error "10010" is raised for that line.
            If Left(sImportLineBuffer, 4) <> "8101" Or Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) < 12 Then
                BabelImportError(BabelFiles.FileType.VelrizaOutgoing, FilenameImported, sImportLineBuffer, "10010")
            End If
        End If
        ReadVelrizaOutgoing = sImportLineBuffer

    End Function

    'Leser incoming Miderel EDI for Denmark fil
    Private Function ReadMiderelDK_EDI() As String
        Dim oFreeText As Freetext
        Dim sText As String
        Dim iNoOfFreeTexts As Short
        Dim i As Short
        Dim iNoOfAdrLines As Short
        Dim sTxtType As String

        '11.08.2020

        sTxtType = Left(sImportLineBuffer, 6)

        ' The record type is the first 6 characters; each type has its own fixed positions, and
        ' amounts are read with Val and never divided.
        Select Case sTxtType
            'Norwegian Kroner payments
            Case "UBT033"
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 46, 15))
                bAmountSetInvoice = True
                ' Two-digit count at 321; each text is 35 characters from 323, so text 3 starts at
                ' 393, padded to 40.
                iNoOfFreeTexts = Val(Mid(sImportLineBuffer, 321, 2))

                For i = 1 To iNoOfFreeTexts
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = PadRight(Mid(sImportLineBuffer, 323 + ((i - 1) * 35), 35), 40, " ")
                Next i

                'Sending bank
                'Sender name
            Case "UBT043"
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 45, 15))
                bAmountSetInvoice = True
                iNoOfAdrLines = Val(Mid(sImportLineBuffer, 125, 2))
                ' i is reused here as a line count read just after the address lines. With 2
                ' address lines and i = 1, the count sits at 208 and the single 35-character text
                ' is read from 247.
                i = Val(Mid(sImportLineBuffer, 138 + (iNoOfAdrLines * 35), 2))
                oFreeText = oFreetexts.Add
                oFreeText.Text = Mid(sImportLineBuffer, 142 + (iNoOfAdrLines * 35) + (i * 35), 35)

                'Sending bank
                'Sender name
            Case "UBT045"
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 46, 15))
                bAmountSetInvoice = True
                sInvoiceNo = Mid(sImportLineBuffer, 187, 35).Trim()
                iNoOfAdrLines = Val(Mid(sImportLineBuffer, 225, 2))
                ' Freetexts follow the 35-character address lines; with 3 address lines the count
                ' is at 332 and the first text at 334.
                iNoOfFreeTexts = Val(Mid(sImportLineBuffer, 227 + (iNoOfAdrLines * 35), 2))
                For i = 1 To iNoOfFreeTexts
                    oFreeText = oFreetexts.Add
                    'Text: Sender Viser besked
                    oFreeText.Text = Mid(sImportLineBuffer, 229 + (iNoOfAdrLines * 35) + ((i - 1) * 35), 35).Trim()
                Next i

                'Danske Bank
                ' Contains full invoice, with article, quantity, price. freetext, VAT, addresses etc.

                'Sending bank
                'Sender name
            Case "UBT046"
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 46, 15))
                bAmountSetInvoice = True
                sUnique_Id = Mid(sImportLineBuffer, 103, 21).Trim() 'IDREF
                iNoOfAdrLines = Val(Mid(sImportLineBuffer, 127, 2))
                ' With 2 address lines the freetext count is read from position 199.
                iNoOfFreeTexts = Val(Mid(sImportLineBuffer, 129 + (iNoOfAdrLines * 35), 2))
                For i = 1 To iNoOfFreeTexts
                    oFreeText = oFreetexts.Add
                    'Text: Sender Viser besked
                    oFreeText.Text = Mid(sImportLineBuffer, 131 + (iNoOfAdrLines * 35) + ((i - 1) * 35), 35).Trim()
                Next i
                ' 5.3.2022 : Removes the two first bytes, if there are 22 characters
                ' Shall contain ID + KID, but the receiving system reads the KID again and adds the two first digits on position 0 and 1, so we have to remove the two first here
                ' Tried with some max 22-23 char it seems.
                Select Case Left(sUnique_Id, 2)
                    Case "71" ' this is FIK71 
                        If Len(sUnique_Id) > 17 Then
                            sUnique_Id = Left(sUnique_Id, 2) & Right(sUnique_Id, 15)
                        End If
                    Case "04", "75"
                        If Len(sUnique_Id) > 18 Then
                            sUnique_Id = Left(sUnique_Id, 2) & Right(sUnique_Id, 16)
                        End If

                End Select
            Case "UBT049"
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 46, 15))
                bAmountSetInvoice = True
                iNoOfAdrLines = Val(Mid(sImportLineBuffer, 475, 2))
                ' With 1 address line the count is at 512 and the first text at 514; each
                ' 35-character text is padded to 40.
                iNoOfFreeTexts = Val(Mid(sImportLineBuffer, 477 + (iNoOfAdrLines * 35), 2))
                For i = 1 To iNoOfFreeTexts
                    oFreeText = oFreetexts.Add
                    'Text: Sender Viser besked
                    '16.06.2022 - Add extra intend
                    oFreeText.Text = PadRight(Mid(sImportLineBuffer, 479 + (iNoOfAdrLines * 35) + ((i - 1) * 35), 35), 40, " ")
                Next i

            Case Else

                ' Danske Bank / Miderel EBanking
                iNoOfAdrLines = Val(Mid(sImportLineBuffer, 475, 2))

        End Select

        ' Runs for every record type, including unknown ones, so the file always moves on one
        ' line.
        sImportLineBuffer = ReadMiderelDK_EDIRecord(oFile)
        ReadMiderelDK_EDI = sImportLineBuffer

    End Function

End Class
