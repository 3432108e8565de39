' Two readers turn one delimited record in sImportLineBuffer into this invoice's shared fields:
' the amount, customer and invoice numbers, own reference, unique id, the Sweden national bank
' code and text, and Freetext lines added to oFreetexts. ReadVelveraFile parses
' semicolon-separated values and, when there is no KID, builds freetext from a message template in
' the file setup. ReadDanskeBankLokaleDanske parses comma-separated values and branches on the
' record type in position 1. The Velvera reader returns the buffer it was given, while the Danske
' reader reads the next record from oFile and returns that, so callers advance through the file
' differently. Option Compare Text makes InStr, Replace and the = comparisons here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Invoice

    ' XNET - 17.10.2011

    Private Function ReadVelveraFile() As String

        Dim oFreetext As Freetext
        Dim sMessage As String
        ' nLineNo holds the position of a #CrLf# marker in the split loop below, not a line count.
        Dim nLineNo As Short
        Dim nAmount As Double

        ' xx - xx Invoice amount
        nMON_InvoiceAmount = Val(Trim(xDelim(sImportLineBuffer, ";", 27, """", "", "")))
        bAmountSetInvoice = True
        ' xx - xx Supplier no (not creditor(customer) no)
        sCustomerNo = Trim(xDelim(sImportLineBuffer, ";", 19, """", oCargo.FilenameIn, "CreditorNo"))
        ' xx - xx Supplier invoice no
        sInvoiceNo = Trim(xDelim(sImportLineBuffer, ";", 18, """", oCargo.FilenameIn, "InvoiceNo"))

        ' Combines supplier number and invoice number, e.g. 1001 and 55 give "1001/55".
        sREF_Own = sCustomerNo & "/" & sInvoiceNo

        ' With an empty KID (position 17) a readable message is built instead; otherwise the KID
        ' becomes the unique id.
        If Len(Trim(xDelim(sImportLineBuffer, ";", 17, """", oCargo.FilenameIn, "KID"))) = 0 Then
            ' The template comes from the first file setup id and may hold #InvoiceNo#, #Total#,
            ' #Discount#, #Net# and #CrLf# placeholders.
            sMessage = Trim(oProfile.FileSetups.Item(FileSetup_ID(0)).Message)
            If InStr(1, sMessage, "#InvoiceNo#") <> 0 Then
                sMessage = Replace(sMessage, "#InvoiceNo#", sInvoiceNo)
            End If
            If InStr(1, sMessage, "#Total#") <> 0 Then
                nAmount = Val(Trim(xDelim(sImportLineBuffer, ";", 25, """", oCargo.FilenameIn, "TotalAmount")))
                ' Amounts are held in hundredths, so 123450 divided by 100 formats with "Standard"
                ' as 1,234.50 (two decimals, group separators, culture-dependent).
                sMessage = Replace(sMessage, "#Total#", VB6.Format(nAmount / 100, "Standard"))
            End If
            If InStr(1, sMessage, "#Discount#") <> 0 Then
                nAmount = Val(Trim(xDelim(sImportLineBuffer, ";", 26, """", oCargo.FilenameIn, "CashDiscount")))
                sMessage = Replace(sMessage, "#Discount#", VB6.Format(nAmount / 100, "Standard"))
            End If
            If InStr(1, sMessage, "#Net#") <> 0 Then
                ' #Net# reuses the invoice amount read from position 27 rather than reading
                ' another field.
                sMessage = Replace(sMessage, "#Net#", VB6.Format(nMON_InvoiceAmount / 100, "Standard"))
            End If

            ' Splits the message into freetext lines of at most 40 characters, breaking early at a
            ' #CrLf# marker.
            Do While Len(sMessage) > 0
                If Len(sMessage) > 40 Then
                    ' Searching the first 45 characters catches a six-character marker that starts
                    ' as late as position 40; nLineNo < 41 then keeps the text before it within
                    ' 40.
                    nLineNo = InStr(1, Left(sMessage, 45), "#CrLf#")
                    If nLineNo > 0 And nLineNo < 41 Then
                        oFreetext = oFreetexts.Add("")
                        ' The first marker is removed, so Mid from nLineNo starts right after it:
                        ' "Invoice 123#CrLf#Total..." gives the line "Invoice 123" padded to 40
                        ' and continues at "Total".
                        sMessage = Replace(sMessage, "#CrLf#", "", 1, 1)
                        oFreetext.Text = PadRight(Left(sMessage, nLineNo - 1), 40, " ")
                        sMessage = Mid(sMessage, nLineNo)
                    Else
                        oFreetext = oFreetexts.Add("")
                        ' With no usable marker the text is cut hard at 40 characters and the rest
                        ' carries on.
                        oFreetext.Text = Left(sMessage, 40)
                        sMessage = Mid(sMessage, 41)
                    End If
                Else
                    ' For the last 40 characters or fewer, a marker still splits the text; a
                    ' marker at position 1 yields a line of 40 spaces.
                    nLineNo = InStr(1, Left(sMessage, 40), "#CrLf#")
                    If nLineNo > 0 And nLineNo < 41 Then
                        oFreetext = oFreetexts.Add("")
                        sMessage = Replace(sMessage, "#CrLF#", "", 1, 1)
                        oFreetext.Text = PadRight(Left(sMessage, nLineNo - 1), 40, " ")
                        sMessage = Mid(sMessage, nLineNo)
                    Else
                        oFreetext = oFreetexts.Add("")
                        ' The final piece is padded to 40 characters and the loop ends.
                        oFreetext.Text = PadRight(sMessage, 40, " ")
                        sMessage = ""
                    End If
                End If
            Loop
        Else
            ' XX - xx Unique identification/reference for the given transaction.
            sUnique_Id = Trim(xDelim(sImportLineBuffer, ";", 17, """", "", ""))

        End If

        ' National Bank in Sweden
        sSTATEBANK_Code = Trim(xDelim(sImportLineBuffer, ";", 29, """", oCargo.FilenameIn, "National Bank Code"))
        sSTATEBANK_Text = Trim(xDelim(sImportLineBuffer, ";", 30, """", oCargo.FilenameIn, "National Bank Text"))

        ' The buffer is returned unchanged; this reader does not fetch the next record.
        ReadVelveraFile = sImportLineBuffer
        Exit Function
    End Function
    Private Function ReadDanskeBankLokaleDanske() As String

        ' Reads first recordtype of two in ImportFormat 'DanskeBankLokaleDanske'

        Dim oFreetext As Freetext
        Dim sLine As String
        Dim nLineNo As Short
        Dim sTempName As String

        ' Every record type, including unmatched ones, gets the own reference "X".
        sREF_Own = "X"

        ' A record type not listed below sets nothing but the reference before the next record is
        ' read.
        Select Case xDelim(sImportLineBuffer, ",", 1, """", "", "")
            Case "CMBO"
                ' Collection only
                nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 4, """", "", ""), "", ".,", True, False)
                bAmountSetInvoice = True

                ' Only when position 3 begins with "IK" are positions 23 and 24 joined into the
                ' unique id.
                If Left(xDelim(sImportLineBuffer, ",", 3, """", "", ""), 2) = "IK" Then
                    ' Unique identification of a transcation set up by the bank.
                    sUnique_Id = xDelim(sImportLineBuffer, ",", 23, """", "", "") & xDelim(sImportLineBuffer, ",", 24, """", "", "")
                End If

                ' For J, S and U in position 8, position 25 gives the customer number and position
                ' 26 becomes the first freetext.
                Select Case xDelim(sImportLineBuffer, ",", 8, """", "", "")
                    Case "J", "S", "U"
                        ' Customer NO and InvoiceNo
                        sTempName = xDelim(sImportLineBuffer, ",", 25, """", "", "")
                        If Len(sTempName) > 0 Then
                            sCustomerNo = sTempName.Trim
                        End If

                        ' Get InvoiceNo
                        sTempName = xDelim(sImportLineBuffer, ",", 26, """", "", "")
                        If Len(sTempName) > 0 Then
                            ' fix freetexts
                            oFreetext = oFreetexts.Add("")
                            oFreetext.Text = sTempName.Trim
                        End If
                End Select
                ' Freetexts
                For nLineNo = 27 To 67
                    ' Empty positions are skipped, so freetext lines keep their order without
                    ' gaps.
                    sLine = xDelim(sImportLineBuffer, ",", nLineNo, """", "", "")
                    If Len(sLine) > 0 Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = sLine
                    End If
                Next nLineNo
                ' After the loop sLine holds position 67, so position 22 is added only when that
                ' last position is empty.
                If EmptyString(sLine) Then
                    If Not EmptyString(xDelim(sImportLineBuffer, ",", 22, """", "", "")) Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Trim$(xDelim(sImportLineBuffer, ",", 22, """", "", ""))
                    End If
                End If

            Case "CMNI"
                ' Purchase transactions
                nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 4, """", "", ""), "", ".,", True, False)
                bAmountSetInvoice = True

                ' An "R" in position 8 yields a unique id from position 24 and no freetext.
                If xDelim(sImportLineBuffer, ",", 8, """", "", "") = "R" Then
                    sUnique_Id = xDelim(sImportLineBuffer, ",", 24, """", "", "")
                Else
                    For nLineNo = 27 To 67
                        sLine = xDelim(sImportLineBuffer, ",", nLineNo, """", "", "")
                        If Len(sLine) > 0 Then
                            oFreetext = oFreetexts.Add("")
                            oFreetext.Text = sLine
                        End If
                    Next nLineNo
                End If

                ' National Bank in Sweden
                sSTATEBANK_Code = xDelim(sImportLineBuffer, ",", 25, """", "", "")
                ' Bank text joins positions 70 and 71 with one space, which stays even when both
                ' are empty.
                sSTATEBANK_Text = xDelim(sImportLineBuffer, ",", 70, """", "", "") & " " & xDelim(sImportLineBuffer, ",", 71, """", "", "")

            Case "CMSI"

                ' 4170 - Salgstransaksjon
                nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 4, """", "", ""), "", ".,", True, False)
                bAmountSetInvoice = True

                ' Left$ takes two characters but is compared with "R", so this matches only when
                ' position 8 is just "R" (or "r").
                If Left$(xDelim(sImportLineBuffer, ",", 8, """", "", ""), 2) = "R" Then
                    sUnique_Id = xDelim(sImportLineBuffer, ",", 24, """", "", "")
                Else

                    ' Freetexts
                    For nLineNo = 27 To 56
                        sLine = xDelim(sImportLineBuffer, ",", nLineNo, """", "", "")
                        If Len(sLine) > 0 Then
                            oFreetext = oFreetexts.Add("")
                            oFreetext.Text = sLine
                        End If
                    Next nLineNo
                    ' Here sLine holds position 56, the last one read, so position 22 is added
                    ' only if position 56 is empty.
                    If EmptyString(sLine) Then
                        If Not EmptyString(xDelim(sImportLineBuffer, ",", 22, """", "", "")) Then
                            oFreetext = oFreetexts.Add("")
                            oFreetext.Text = Trim$(xDelim(sImportLineBuffer, ",", 22, """", "", ""))
                        End If
                    End If
                End If

                ' National Bank in Sweden
                sSTATEBANK_Code = xDelim(sImportLineBuffer, ",", 25, """", "", "")
                sSTATEBANK_Text = xDelim(sImportLineBuffer, ",", 70, """", "", "") & " " & xDelim(sImportLineBuffer, ",", 71, """", "", "")

            Case "CMUO", "CMUONO", "CMUOSE"
                ' This record family carries its amount in position 5, not 4.
                nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 5, """", "", ""), "", ".,", True, False)
                bAmountSetInvoice = True

                For nLineNo = 18 To 21
                    sLine = xDelim(sImportLineBuffer, ",", nLineNo, """", "", "")
                    If Len(sLine) > 0 Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = sLine
                    End If
                Next nLineNo

                ' CMUONO takes only a code from position 55, CMUO takes code and text from
                ' positions 25, 26 and 29, and CMUOSE sets neither.
                If xDelim(sImportLineBuffer, ",", 1, """", "", "") = "CMUONO" Then
                    sSTATEBANK_Code = xDelim(sImportLineBuffer, ",", 55, """", "", "")
                ElseIf xDelim(sImportLineBuffer, ",", 1, """", "", "") = "CMUO" Then
                    ' National Bank in Sweden
                    sSTATEBANK_Code = xDelim(sImportLineBuffer, ",", 25, """", "", "")
                    sSTATEBANK_Text = xDelim(sImportLineBuffer, ",", 26, """", "", "")
                    sSTATEBANK_Text = sSTATEBANK_Text & " " & Trim$(xDelim(sImportLineBuffer, ",", 29, """", "", ""))
                End If

                sTempName = ""
                ' Positions 32 to 35 are joined with spaces: "A", "", "B", "" give " A  B " and,
                ' after Trim$, "A  B" with the inner double space kept.
                For nLineNo = 32 To 35
                    sTempName = sTempName & " " & Trim$(xDelim(sImportLineBuffer, ",", nLineNo, """", "", ""))
                Next nLineNo
                sTempName = Trim$(sTempName)
                ' For CMUONO and CMUOSE this appends to whatever sSTATEBANK_Text already held
                ' before this record.
                sSTATEBANK_Text = sSTATEBANK_Text & " " & sTempName
                sSTATEBANK_Text = Trim$(sSTATEBANK_Text)

        End Select

        ' Reads the following record into the buffer and returns it, so the caller receives the
        ' next line rather than the one just parsed.
        sImportLineBuffer = ReadDanskeBankLokaleDanskeRecord(oFile)

        ReadDanskeBankLokaleDanske = sImportLineBuffer

    End Function

End Class
