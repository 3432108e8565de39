' Reads invoice data for two import formats into this Invoice's fields and its free-text
' collection. The semicolon reader takes an "I" record's amounts, flags, references and state-bank
' fields. It then reads the "F" records that follow as free text. It returns the first line that
' is not consumed, so the caller can process it next. The CitiDirect reader takes up to four
' free-text fields from the current "#"-delimited line and returns that line unchanged. Both
' expect sImportLineBuffer to hold the current line already.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Invoice
    ' Used for matching
    ' True if new record is created, or first record imported/matching
    ' True if object contains the original data of a matched object
    ' True if record was changed during matching

    ' XNET 06.12.2011
    Private Function ReadGarnoto_Migrering() As String
        Dim sDelim As String
        Dim sTexts As String
        Dim sTmp As String
        Dim sTmpId As String
        Dim lCounter As Integer
        Dim oFreetext As Freetext
        sDelim = ";"
        sTexts = ""
        Do While True
            ' 01. Identifikasjon
            sTmpId = xDelim(sImportLineBuffer, sDelim, 1, sTexts, "", "").Trim()
            ' Under Option Compare Text this equality test ignores case, so "i" also counts as an
            ' invoice record.
            If sTmpId = "I" Then
                nMON_InvoiceAmount = xDelim(sImportLineBuffer, sDelim, 4, sTexts, "", "")
                nMON_TransferredAmount = xDelim(sImportLineBuffer, sDelim, 5, sTexts, "", "")
                nMON_AccountAmount = xDelim(sImportLineBuffer, sDelim, 6, sTexts, "", "")
                nMON_LocalAmount = xDelim(sImportLineBuffer, sDelim, 7, sTexts, "", "")
                ' Only the text TRUE sets the flag. Any other value, including an empty field,
                ' sets it to False.
                If xDelim(sImportLineBuffer, sDelim, 8, sTexts, "", "").Trim().ToUpper() = "TRUE" Then
                    bAmountSetTransferred = True
                Else
                    bAmountSetTransferred = False
                End If
                If xDelim(sImportLineBuffer, sDelim, 9, sTexts, "", "").Trim().ToUpper() = "TRUE" Then
                    bAmountSetInvoice = True
                Else
                    bAmountSetInvoice = False
                End If
                sREF_Own = xDelim(sImportLineBuffer, sDelim, 10, sTexts, "", "")
                sREF_Bank = xDelim(sImportLineBuffer, sDelim, 11, sTexts, "", "")
                ' The unique id comes from field 24, outside the run of fields 10 to 18 used
                ' around it.
                sUnique_Id = xDelim(sImportLineBuffer, sDelim, 24, sTexts, "", "")
                sSTATEBANK_Code = xDelim(sImportLineBuffer, sDelim, 15, sTexts, "", "")
                sSTATEBANK_Text = xDelim(sImportLineBuffer, sDelim, 16, sTexts, "", "")
                sSTATEBANK_DATE = xDelim(sImportLineBuffer, sDelim, 17, sTexts, "", "")
                sExtra1 = xDelim(sImportLineBuffer, sDelim, 18, sTexts, "", "")
                ' Used for matching
                ' True if new record is created, or first record imported
                bMATCH_Original = True
                ' True if object is matched and final
                bMATCH_Final = True
                ' True if object is matched, but not final
                bMATCH_Matched = False

                ' Field 26 becomes a free-text entry with qualifier 4 only when it is non-empty.
                sTmp = xDelim(sImportLineBuffer, sDelim, 26, sTexts, "", "")
                If Not EmptyString(sTmp) Then
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = xDelim(sImportLineBuffer, sDelim, 26, sTexts, "", "")
                    oFreetext.Qualifier = 4  ' Occursence
                End If
            ElseIf sTmpId = "F" Then
                ' Fields 2 to 11 are read in order, and reading stops at the first empty one. A
                ' value placed after a gap is ignored: if field 3 is empty, fields 4 to 11 are
                ' never read.
                For lCounter = 1 To 10
                    sTmp = xDelim(sImportLineBuffer, sDelim, 1 + lCounter, sTexts, "", "")
                    If Not EmptyString(sTmp) Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = xDelim(sImportLineBuffer, sDelim, 1 + lCounter, sTexts, "", "")
                        oFreetext.Qualifier = 1
                    Else
                        Exit For
                    End If
                Next lCounter
            End If
            ' Need to look ahead for determine last record (end of factura)
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            ' Test if we are at end of file
            If EmptyString(sImportLineBuffer) Then Exit Do
            ' If not, test if new factura
            If Not xDelim(sImportLineBuffer, sDelim, 1, sTexts, "", "").Trim() = "F" Then Exit Do
        Loop
        ' This is the look-ahead line, not yet processed by this invoice.
        ReadGarnoto_Migrering = sImportLineBuffer

    End Function

    Private Function ReadCitiDirectUSFlatFile() As String
        Dim oFreetext As Freetext
        Dim sFreetext As String
        sFreetext = xDelim(sImportLineBuffer, "#", 72, "", "", "")
        If Len(sFreetext) > 0 Then
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = sFreetext
        End If

        ' Field 72 is read on its own. Fields 74 and 75 are read only when every earlier field in
        ' the chain 73, 74 is non-empty. If 73 is empty, 74 and 75 are skipped even when filled.
        sFreetext = xDelim(sImportLineBuffer, "#", 73, "", "", "")
        If Len(sFreetext) > 0 Then
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = sFreetext
            sFreetext = xDelim(sImportLineBuffer, "#", 74, "", "", "")

            If Len(sFreetext) > 0 Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = sFreetext
                sFreetext = xDelim(sImportLineBuffer, "#", 75, "", "", "")

                If Len(sFreetext) > 0 Then
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = sFreetext
                End If
            End If
        End If

        ' No further line is read here, so the returned buffer is the same line that was parsed.
        Return sImportLineBuffer

    End Function

End Class
