' Each method parses one invoice from the current fixed-width line or lines of a particular import
' format. It fills the Invoice's amount, own reference, unique id, invoice number and freetexts.
' The methods share sImportLineBuffer as the input cursor: each starts from the line already in
' it, and most then read the next line from oFile through a format-specific record reader and
' return it, so the caller sees where the next invoice begins. ReadVALMELOR returns the line it
' was given unchanged. Option Compare Text makes the = string comparisons below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Math
Imports valdeNia.BabelFiles
Imports valdeNia.DBTool

Partial Public Class Invoice

    ''' <summary>
    ''' Collects one invoice spread over several records, with the record type at position 5. A "1"
    ''' record opens the invoice, "L" records are skipped, a "2" record sets the final amount and
    ''' own reference, and a "9" record or the end of the stream stops the loop. A second "1" record
    ''' ends the loop without being consumed, so the returned buffer already holds the next
    ''' invoice's first record.
    ''' </summary>
    Private Function ReadLUM_International_Finland() As String
        Dim bGetNewCargo As Boolean
        Dim sTxt As String
        Dim oFreetext As Freetext
        Dim bNotFirstRecord As Boolean

        ' bGetNewCargo is never cleared, so every record that does not exit the loop leads to
        ' reading the next one.
        bGetNewCargo = True
        Do While True
            sTxt = Mid(sImportLineBuffer, 5, 1) ' Record type
            If sTxt = "1" Then
                ' Invoice record
                If bNotFirstRecord Then
                    ' Get out - this is a new invoice
                    Exit Do
                End If
                ' The four 20-character text fields sit 35 positions apart (334, 369, 404, 439),
                ' and each non-blank one becomes a freetext padded to 40 characters.
                If Len(Trim(Mid(sImportLineBuffer, 334, 20))) > 0 Then
                    oFreetext = Freetexts.Add("")
                    oFreetext.Text = PadRight(Mid(sImportLineBuffer, 334, 20), 40, " ")
                End If
                If Len(Trim(Mid(sImportLineBuffer, 369, 20))) > 0 Then
                    oFreetext = Freetexts.Add("")
                    oFreetext.Text = PadRight(Mid(sImportLineBuffer, 369, 20), 40, " ")
                End If
                If Len(Trim(Mid(sImportLineBuffer, 404, 20))) > 0 Then
                    oFreetext = Freetexts.Add("")
                    oFreetext.Text = PadRight(Mid(sImportLineBuffer, 404, 20), 40, " ")
                End If
                If Len(Trim(Mid(sImportLineBuffer, 439, 20))) > 0 Then
                    oFreetext = Freetexts.Add("")
                    oFreetext.Text = PadRight(Mid(sImportLineBuffer, 439, 20), 40, " ")
                End If
                ' This is a provisional amount that a later "2" record overwrites.
                nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 474, 15))

            ElseIf sTxt = "L" Then
                ' Line record - read next record
                bGetNewCargo = True

            ElseIf sTxt = "2" Then
                ' VAT record
                nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 12, 15))
                ' A "2" at position 11 marks a credit, so an amount field of 12500 becomes -12500.
                If Mid$(sImportLineBuffer, 11, 1) = "2" Then
                    ' Credit invoice - set amount = amount*-1
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
                sREF_Own = Trim$(Mid$(sImportLineBuffer, 81, 50)) 'Invoice_no
                bGetNewCargo = True

            ElseIf sTxt = "9" Then
                ' End record
                Exit Do

            Else
                ' An unknown record type is reported, and if the call returns, the loop goes on to
                ' the next record.
                Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-008", "", "", "", 0)
            End If

            ' The stream is checked before reading, so at the end of the file the buffer keeps the
            ' last record processed.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bGetNewCargo Then
                sImportLineBuffer = ReadLUM_International_FinlandRecord(oFile)
            End If
            ' This is set after the first pass whatever the record type, so any later "1" record
            ' is treated as a new invoice.
            bNotFirstRecord = True
        Loop
        ReadLUM_International_Finland = sImportLineBuffer

    End Function

    ''' <summary>
    ''' An invoice here is a single record with its type at position 1. At the end of the stream the
    ''' current line is returned again instead of a new one.
    ''' </summary>
    Private Function ReadPeriodiskaBetalningarFinland() As String
        Dim bGetNewCargo As Boolean
        Dim sTxt As String
        Dim oFreetext As Freetext

        bGetNewCargo = True

        sTxt = Mid$(sImportLineBuffer, 1, 1) ' Record type
        If sTxt = "1" Then
            ' Invoice record
            sREF_Own = Mid$(sImportLineBuffer, 24, 9)
            oFreetext = oFreetexts.Add("")
            ' The 11-character field at 65 is trimmed, then padded to 35 characters.
            oFreetext.Text = PadRight(Trim(Mid$(sImportLineBuffer, 65, 11)), 35, " ")
            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 35, 11))
        Else
            Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-008", "", "", "", 0)
        End If

        ' Read a new line
        If oFile.AtEndOfStream Then
        Else
            ' Read to next invoice or group
            If bGetNewCargo Then
                sImportLineBuffer = ReadPeriodiskaBetalningarFinlandRecord(oFile)
            End If
        End If

        ReadPeriodiskaBetalningarFinland = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one CODA line, locating every field relative to an F, K or U marker whose expected
    ''' position is 20.
    ''' </summary>
    Private Function ReadCodaFile() As String

        ' Check where the F, K or U is
        Dim i As Short
        'Added 20.02.2006
        Dim oFreetext As Freetext

        ' Scans positions 10 to 20 and stops at the first marker, leaving i as its distance left
        ' of 20. For example, a marker at 18 gives i = 2, so the amount comes from 54, the
        ' reference from 70 and the code from 430. If no marker is found, the loop ends with i =
        ' -1 and every field shifts one position to the right.
        For i = 10 To 0 Step -1
            If InStr("FKU", Mid$(sImportLineBuffer, 20 - i, 1)) > 0 Then
                Exit For
            End If
        Next i

        nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 56 - i, 16))
        bAmountSetInvoice = True
        sREF_Own = Mid$(sImportLineBuffer, 72 - i, 25) ' AlphaNumeric
        sSTATEBANK_Code = Mid$(sImportLineBuffer, 432 - i, 2)
        If oCargo.Special = "TRN" Then
            sSTATEBANK_Text = "Varekjøp i henhold til mottatte fakturaer "
        End If

        ' On a K line, the unique id is the 25 characters at 226 - i.
        If Mid$(sImportLineBuffer, 20 - i, 1) = "K" Then
            'NB, SEE INCLUDED STRING AT END OF LINE, THE FIRST RECORD OF INVOICE

            sUnique_Id = Mid$(sImportLineBuffer, 226 - i, 25)
            If sUnique_Id = "" Then
            End If
            ' 18.05.2010
            ' Added next elseif
        ElseIf Mid$(sImportLineBuffer, 20 - i, 1) = "F" And Mid$(sImportLineBuffer, 226 - i, 1) = "*" Then
            ' New 10.12.06
            ' The split of invoices has changed. No longer a "*" after invoice no

            'Modifikasjon startet 14.04.05 (Feil i EDB-rutinene)
            If vbIsNumeric(Trim(Mid$(sImportLineBuffer, 227 - i, 25)), "0123456789-") Then
                ' The 25 characters after the asterisk become the unique id only when vbIsNumeric
                ' accepts them with digits and minus as the allowed characters.
                sUnique_Id = Mid$(sImportLineBuffer, 227 - i, 25)
            Else
                ' The label "Fakturanummer:" at 261 - i marks an invoice number in the 21
                ' characters after it. Without the label, 30 characters from 261 - i become
                ' freetext.
                If Mid$(sImportLineBuffer, 261 - i, 14) = "Fakturanummer:" Then
                    sInvoiceNo = Trim$(Mid$(sImportLineBuffer, 275 - i, 21))
                Else
                    ' Added 20.02.2006
                    ' No longer any detailed records after invoice "header record"
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 261 - i, 30))
                End If
            End If
        ElseIf oCargo.Special = "DORROREL" And Left$(Trim$(Replace(Mid(sImportLineBuffer, 226 - i, 27), "Invno.:", "")), 1) = "+" Then
            ' For DORROREL, the label "Invno.:" is removed and a leading "+" marks the id. The id
            ' is the text after the "+", taken from a 35-character window rather than the 27
            ' characters used for the test.
            sUnique_Id = Mid$(Trim$(Replace(Mid$(sImportLineBuffer, 226 - i, 35), "Invno.:", "")), 2)
        Else
            ' Added 200220
            If oCargo.Special = "TORDELIX_SVERIGE" Then
                ' These positions are absolute and ignore the offset i, and the own reference read
                ' earlier is overwritten.
                sREF_Own = Trim$(Mid$(sImportLineBuffer, 228, 25))
                oFreetext = oFreetexts.Add("")
                ' An asterisk at 228 puts the text directly after it; otherwise the text is taken
                ' from 263.
                If Mid$(sImportLineBuffer, 228, 1) = "*" Then
                    oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 229, 30))
                Else
                    oFreetext.Text = Mid$(sImportLineBuffer, 263, 30)
                End If
            Else
                'Added 25.10.2006 for å få med fakturanr
                If Mid$(sImportLineBuffer, 261 - i, 14) = "Fakturanummer:" Then
                    sInvoiceNo = Trim$(Mid$(sImportLineBuffer, 275 - i, 21))
                End If

                'Added 20.02.2006 for å få med tekst
                'Text can be in 2 strings, both with leagth 35
                oFreetext = oFreetexts.Add("")
                ' The text can occupy two 35-character fields at 226 - i and 261 - i. Each is
                ' padded to 40, and the second is added only when it is not blank, including when
                ' it holds the invoice number label.
                oFreetext.Text = Mid$(sImportLineBuffer, 226 - i, 35) & Space(5)
                If Trim$(Mid$(sImportLineBuffer, 261 - i, 35)) <> "" Then
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sImportLineBuffer, 261 - i, 35) & Space(5)
                End If
            End If
            ' slutt på utvidelse
        End If

        ' Teste på ny record
        ' Read to next invoice or group
        sImportLineBuffer = ReadCodaRecord(oFile)

        ' The next CODA record is read without an end-of-stream check and returned to the caller.
        ReadCodaFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' PayCode "D" selects the AR-credit layout and any other code selects a payment layout. No
    ''' further line is read, so the caller must advance the buffer.
    ''' </summary>
    Private Function ReadVALMELOR() As String

        Dim oFreetext As Freetext

        If oCargo.PayCode = "D" Then
            ' AR-Credit record
            '22.01.2015 - added next IF for DALNEVIK (different file than UK)
            If Mid$(sImportLineBuffer, 3, 1) = "*" And Not EmptyString(Mid$(sImportLineBuffer, 4, 5)) Then
                ' New way of storing reference
                ' XNET 13.12.2013 - Bit messy code below. Different use of fields for different customers
                sUnique_Id = Mid(sImportLineBuffer, 4, 29)
            ElseIf Mid(sImportLineBuffer, 3, 8) = "FAKT.NR:" And (oCargo.Special <> "VALMELOR_SWEDEN" And oCargo.Special <> "PGSUK" And oCargo.Special <> "DALNEVIK" And oCargo.Special <> "VALMELOR_ARROW" And oCargo.Special <> "VALMELOR_TBI_UK") Then
                ' A label at position 3 counts only for Special values outside the listed ones,
                ' and the number is the 20 characters from 12.
                sInvoiceNo = Trim$(Mid$(sImportLineBuffer, 12, 20))
            ElseIf Mid(sImportLineBuffer, 33, 8) = "FAKT.NR:" And (oCargo.Special <> "VALMELOR_SWEDEN" And oCargo.Special <> "PGSUK" And oCargo.Special <> "VALMELOR_TBI_UK" And oCargo.Special <> "DALNEVIK") Then
                ' The label at 33 excludes a shorter list without VALMELOR_ARROW, so that value
                ' can still take its number from 42.
                sInvoiceNo = Trim$(Mid$(sImportLineBuffer, 42, 20))
            Else
                ' Some freetext
                If Not Trim$(Mid$(sImportLineBuffer, 3, 30)) = "*" Then
                    ' The first field is skipped only when it holds just an asterisk. A blank
                    ' first field is still added, whereas the fields at 33 and 63 are added only
                    ' when not blank.
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sImportLineBuffer, 3, 30) & Space(10)
                End If
                If Len(Trim(Mid(sImportLineBuffer, 33, 30))) > 0 Then
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sImportLineBuffer, 33, 30) & Space(10)
                End If
                If Len(Trim(Mid(sImportLineBuffer, 63, 30))) > 0 Then
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sImportLineBuffer, 63, 30) & Space(10)
                End If
            End If

            ' Dots are removed before Val, so "1234.56" becomes 123456.
            nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 98, 17), ".", ""))

        Else

            '# 31.03.2005
            '# Added an elseif:
            If Mid(sImportLineBuffer, 157, 1) = "." Then
                ' Moved ReadNewCargo to the End
                ' New way of storing reference
                If Not Trim$(Mid$(sImportLineBuffer, 3, 35)) = "*" Then
                    ' Position 157 lies inside the 17-character amount field at 143, so a dot
                    ' there identifies this layout with four 35-character text fields.
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sImportLineBuffer, 3, 35) & Space(10)
                End If
                If Len(Trim(Mid(sImportLineBuffer, 38, 35))) > 0 Then
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sImportLineBuffer, 38, 35) & Space(10)
                End If
                If Len(Trim(Mid(sImportLineBuffer, 73, 35))) > 0 Then
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sImportLineBuffer, 73, 35) & Space(10)
                End If
                If Len(Trim(Mid(sImportLineBuffer, 108, 35))) > 0 Then
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sImportLineBuffer, 108, 35) & Space(10)
                End If

                nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 143, 17), ".", ""))

            Else
                ' Some freetext
                oFreetext = oFreetexts.Add("")
                ' Without that dot, the short layout applies: one 30-character text from position
                ' 3 and the amount from 38.
                oFreetext.Text = Mid$(sImportLineBuffer, 3, 30) & Space(10)
                nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 38, 17), ".", ""))
            End If

        End If

        ' Every branch above sets an amount, so the flag is raised unconditionally.
        bAmountSetInvoice = True

        ReadVALMELOR = sImportLineBuffer

    End Function
    Private Function ReadISS_LonnsTrekk() As String


        ' Every minus sign is removed and the value is scaled by 100, so "125.50-" gives 12550 and
        ' the sign is dropped.
        nMON_InvoiceAmount = Val(Replace(Mid(sImportLineBuffer, 83, 9), "-", "")) * 100
        bAmountSetInvoice = True

        ' freetexts:
        Dim oFreetext As Freetext
        oFreetext = oFreetexts.Add("")
        ' The first text is padded to 40 characters and the second to 46 ("F.nr. " plus 11 plus
        ' 29).
        oFreetext.Text = Mid(sImportLineBuffer, 61, 20) & Space(20)

        oFreetext = oFreetexts.Add("")
        oFreetext.Text = "F.nr. " & Mid(sImportLineBuffer, 38, 11) & Space(29)

        ' The next record is read without an end-of-stream check and returned as the start of the
        ' following invoice.
        sImportLineBuffer = ReadISS_LonnsTrekkRecord(oFile)
        ReadISS_LonnsTrekk = sImportLineBuffer

    End Function
    Private Function ReadZenmeTroNattsafe() As String

    End Function
End Class
