' Three readers each fill the current invoice's amount, references and free texts from the line
' already held in sImportLineBuffer, then move the input forward and return the next line they did
' not consume, which the caller treats as the start of the next invoice. The first takes
' semicolon-delimited rows from an Excel worksheet. The second walks fixed-width records keyed by
' their first four characters. The third slices a single long fixed-width record. All three share
' sImportLineBuffer and oFreetexts with the rest of the class, and the first two also keep state
' in oCargo between calls.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop

Partial Public Class Invoice

    ' XNET 01.09.2011 - tillegg for å kunne lese hele første record

    ' XNET 23.08.2012 - Flyttet ut i mot Freetexts

#Region "Parsing Payment File"

    ''' <summary>
    ''' Reads one spreadsheet row; a row whose key fields are blank is handled as a continuation of
    ''' the row saved in oCargo.Temp.
    ''' </summary>
    Private Function ReadDnBNOR_Connect_Test() As String

        Dim sTmp As String
        Dim nCounter As Long

        ' The amount comes from field 4 with commas turned into points and spaces removed, then
        ' scaled to cents, so "1 234,50" becomes 1234.50 and then 123450.
        With Me
            ' 26.01.2010 - fikset bug, overser at det kan være fler enn 1 record pr melding.
            nMON_InvoiceAmount = Val(Replace(Replace(xDelim(sImportLineBuffer, ";", 4, """", "", ""), ",", "."), " ", "")) * 100
            bAmountSetInvoice = True
            ' Fields 1, 2, 3, 6 and 18 all blank means a continuation row: code, text, own
            ' reference, free text and qualifier come from the saved row, while the reference
            ' value in field 36 still comes from the current row.
            If EmptyString(Trim(xDelim(sImportLineBuffer, ";", 1, """", "", ""))) = True And EmptyString(Trim(xDelim(sImportLineBuffer, ";", 2, """", "", ""))) = True And EmptyString(Trim(xDelim(sImportLineBuffer, ";", 3, """", "", ""))) = True And EmptyString(Trim(xDelim(sImportLineBuffer, ";", 6, """", "", ""))) = True And EmptyString(Trim(xDelim(sImportLineBuffer, ";", 18, """", "", ""))) = True And oCargo.Temp <> "" Then
                .sSTATEBANK_Code = xDelim(oCargo.Temp, ";", 10, """", "", "")
                .sSTATEBANK_Text = xDelim(oCargo.Temp, ";", 11, """", "", "")
                .sREF_Own = xDelim(oCargo.Temp, ";", 3, """", "", "")
                sTmp = xDelim(oCargo.Temp, ";", 34, """", "", "") 'Freetext
                If UCase(xDelim(oCargo.Temp, ";", 37, """", "", "")) = "INVOICENO" Then
                    .sInvoiceNo = xDelim(sImportLineBuffer, ";", 36, """", "", "")
                ElseIf UCase(xDelim(oCargo.Temp, ";", 37, """", "", "")) = "RF" Then
                    .sUnique_Id = "RF" & xDelim(sImportLineBuffer, ";", 36, """", "", "")
                ElseIf UCase(xDelim(oCargo.Temp, ";", 37, """", "", "")) = "FIK" Then
                    .sUnique_Id = xDelim(sImportLineBuffer, ";", 36, """", "", "")
                    .sUnique_Id = SplitFI(.sUnique_Id, 2)
                Else
                    .sUnique_Id = xDelim(sImportLineBuffer, ";", 36, """", "", "")
                End If

            Else
                .sSTATEBANK_Code = xDelim(sImportLineBuffer, ";", 10, """", "", "")
                .sSTATEBANK_Text = xDelim(sImportLineBuffer, ";", 11, """", "", "")
                .sREF_Own = xDelim(sImportLineBuffer, ";", 3, """", "", "")
                sTmp = xDelim(sImportLineBuffer, ";", 34, """", "", "") 'Freetext
                If UCase(xDelim(sImportLineBuffer, ";", 37, """", "", "")) = "INVOICENO" Then
                    .sInvoiceNo = xDelim(sImportLineBuffer, ";", 36, """", "", "")
                ElseIf UCase(xDelim(sImportLineBuffer, ";", 37, """", "", "")) = "RF" Then
                    .sUnique_Id = "RF" & xDelim(sImportLineBuffer, ";", 36, """", "", "")
                ElseIf UCase(xDelim(sImportLineBuffer, ";", 37, """", "", "")) = "FIK" Then
                    .sUnique_Id = xDelim(sImportLineBuffer, ";", 36, """", "", "")
                    .sUnique_Id = SplitFI(.sUnique_Id, 2)
                Else
                    .sUnique_Id = xDelim(sImportLineBuffer, ";", 36, """", "", "")
                End If

                ' Only a full row is saved here, so later continuation rows keep taking their
                ' header fields from it.
                oCargo.Temp = sImportLineBuffer
            End If

            ' Free text is cut into 40-character entries, so a 95-character text gives entries of
            ' 40, 40 and 15.
            If Len(sTmp) > 0 Then
                Do While Len(sTmp) > 0
                    With oFreetexts.Add("")
                        .Text = Left$(sTmp, 40)
                        sTmp = Mid$(sTmp, 41)
                    End With
                Loop
            End If
        End With

        ' XNET 01.09.2011 - bytta struktur for å holde orden på betalingsarts nivå og antall records
        ' Vet ikke hvorfor vi hadde lagt inn en lese til for Connecttilgang,
        ' når det ikke ble lest inn alle records, men vet heller ikke hvorfor vi må ha den....
        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 42, 99999999)
        ' Rows with an empty field 4 (no amount) are skipped; after 101 skips the loop stops and
        ' returns whatever row was read last.
        Do While EmptyString(xDelim(sImportLineBuffer, ";", 4, "", "", ""))
            nCounter = nCounter + 1

            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 42, 99999999)
            If nCounter > 100 Then
                Exit Do
            End If

        Loop
        Return sImportLineBuffer

    End Function

    ''' <summary>
    ''' Consumes records for one invoice until a record starts a new one, then returns that record
    ''' unprocessed.
    ''' </summary>
    Private Function ReadGirodirekt_Plusgiro() As String
        Dim bCNDBCNKRExist As Boolean

        Dim bReadLine As Boolean
        Dim bAmountCNDB As Boolean
        Dim bAmountCNKR As Boolean

        Do
            bReadLine = True
            bAmountCNDB = False
            bAmountCNKR = False

            Select Case Left(sImportLineBuffer, 4)

                ' A PI00 ends the invoice if a CNDB or CNKR was already taken, or if this PI00 was
                ' read as the next line (see the check after reading).
                Case "PI00"
                    If bCNDBCNKRExist = True Then
                        Exit Do
                    End If
                    ' Characters 33 to 45 hold the amount in cents, so "0000000012550" gives
                    ' 12550.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 33, 13))  '13N Cents implied
                    If EmptyString(Mid$(sImportLineBuffer, 46, 25)) = False Then
                        ' The two-character subtype decides where the 25-character reference goes:
                        ' "00" and "04" set sUnique_Id, "02" is ignored, and any other subtype
                        ' becomes free text.
                        Select Case Mid$(sImportLineBuffer, 5, 2)
                            Case "00", "04" 'Structured or FIK
                                sUnique_Id = Trim$(Mid$(sImportLineBuffer, 46, 25))
                            Case "02" 'Union
                            Case Else
                                With oFreetexts.Add("")
                                    .Text = Trim$(Mid$(sImportLineBuffer, 46, 25))
                                End With
                        End Select
                    End If

                Case "BM99"
                    'Plusgiro - meldetekst
                    With oFreetexts.Add("")
                        ' The first 35-character text is always added, even when blank; the second
                        ' only when it has content.
                        .Text = Mid$(sImportLineBuffer, 5, 35)
                    End With
                    If EmptyString(Mid$(sImportLineBuffer, 40, 35)) = False Then
                        With oFreetexts.Add("")
                            .Text = Mid$(sImportLineBuffer, 40, 35)
                        End With
                    End If

                Case "BA00"
                    ' The values stored in oCargo stay there for the invoices that follow.
                    oCargo.Temp = Trim$(Mid$(sImportLineBuffer, 5, 18))
                    sREF_Own = Trim$(Mid$(sImportLineBuffer, 32, 35))
                    oCargo.REF = sREF_Own

                Case "CNDB"
                    ' A second CNDB or CNKR ends the invoice, so each invoice takes at most one of
                    ' them.
                    If bCNDBCNKRExist = True Then
                        Exit Do
                    End If
                    sREF_Own = Mid$(sImportLineBuffer, 5, 35)
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 40, 13))  '13N Cents implied
                    If EmptyString(Mid$(sImportLineBuffer, 5, 35)) = False Then
                        With oFreetexts.Add("")
                            .Text = Mid$(sImportLineBuffer, 5, 35)
                        End With
                    End If
                    bCNDBCNKRExist = True

                Case "CNKR"
                    If bCNDBCNKRExist = True Then
                        Exit Do
                    End If
                    sREF_Own = Mid$(sImportLineBuffer, 5, 35)
                    ' CNKR uses the same layout as CNDB, but its amount is negated.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 40, 13)) * (-1)  '13N Cents implied
                    If EmptyString(Mid$(sImportLineBuffer, 5, 35)) = False Then
                        With oFreetexts.Add("")
                            .Text = Mid$(sImportLineBuffer, 5, 35)
                        End With
                    End If
                    bCNDBCNKRExist = True

                Case "MT00"
                    Exit Do

                Case Else
                    Exit Do

            End Select
            ' At end of stream the loop stops without reading, so the line just processed is the
            ' one returned.
            If oFile.AtEndOfStream Then
                Exit Do
            End If
            If bReadLine Then
                sImportLineBuffer = ReadRecords.ReadGiroDirektRecord((oFile))
                ' Marking a fresh PI00 makes the next pass stop at the PI00 case, which leaves
                ' that record for the next invoice.
                If Left$(sImportLineBuffer, 4) = "PI00" Then
                    bCNDBCNKRExist = True
                End If
            End If
        Loop

        Return sImportLineBuffer
    End Function

    Private Function ReadDTAZV() As String
        ' The 14 characters at 459 and the 2 at 473 are joined into one cents value, so
        ' "00000000001234" and "56" give 123456.
        nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 459, 14) & Mid$(sImportLineBuffer, 473, 2)) '16N Cents implied
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetInvoice = True
        ' The first 4 freetext fields are present from BANSTA version 1.1
        If EmptyString(Mid$(sImportLineBuffer, 476, 35)) = False Then
            ' Each of the four 35-character free text slots, at 476, 511, 546 and 581, is added
            ' only when it is not blank.
            With oFreetexts.Add("")
                .Text = Mid$(sImportLineBuffer, 476, 35)
            End With
        End If
        If EmptyString(Mid$(sImportLineBuffer, 511, 35)) = False Then
            With oFreetexts.Add("")
                .Text = Mid$(sImportLineBuffer, 511, 35)
            End With
        End If
        If EmptyString(Mid$(sImportLineBuffer, 546, 35)) = False Then
            With oFreetexts.Add("")
                .Text = Mid$(sImportLineBuffer, 546, 35)
            End With
        End If
        If EmptyString(Mid$(sImportLineBuffer, 581, 35)) = False Then
            With oFreetexts.Add("")
                .Text = Mid$(sImportLineBuffer, 581, 35)
            End With
        End If
        ' The first 768 characters belong to this record, and whatever follows them is handed on
        ' so the reader can build the next record from that text plus the file.
        sImportLineBuffer = Mid$(sImportLineBuffer, 769)
        sImportLineBuffer = ReadRecords.ReadDTAZVRecord((oFile), sImportLineBuffer)

        Return sImportLineBuffer
    End Function

#End Region

End Class
