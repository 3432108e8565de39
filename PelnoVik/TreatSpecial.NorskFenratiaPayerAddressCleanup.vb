' Cleans up the payer name and address fields of every payment in a set of imported files, and
' rewrites them in place on each payment object. For each payment, the name is cleared of scanner
' substitution characters. Any company-form prefix or personal suffix or title is split off, then
' each word is re-cased, the words are reordered with the last name first, and the result is
' padded to 40 characters. The two address lines are shifted so that a single line ends up in the
' second field, and then re-cased the same way. Finally, each payment is flagged as company or
' private, depending on whether a company-form prefix was found.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports Scripting


Partial Module TreatSpecial
    ''' <summary>
    ''' Walks files, batches and payments in nested order and edits each payment directly, so there
    ''' is no separate output; the Boolean only reports whether the walk finished. It returns False
    ''' as soon as any runtime error occurs, and payments already handled keep their changes while
    ''' later ones stay untouched.
    ''' </summary>
    Public Function TreatNorsk_Fenratia(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sName As String
        Dim sAdr1 As String
        Dim sAdr2 As String
        Dim sZip As String
        Dim sAs As String
        Dim sJr As String
        Dim arr() As String
        Dim i As Integer

        ' Any error in any payment jumps to the handler at the end, so one bad record stops the
        ' whole run rather than being skipped.
        On Error GoTo err_Renamed

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    ' Working copies are built in locals and written back together at the end of
                    ' the loop body, so E_Adr2 is the only payment field changed before that
                    ' point.
                    sName = oPayment.E_Name
                    sAdr1 = vbNullString
                    sAdr2 = vbNullString
                    ' A lone dash in the second address line counts as empty, which sends the
                    ' payment down the single-line path below.
                    If Trim$(oPayment.E_Adr2) = "-" Then
                        oPayment.E_Adr2 = vbNullString
                    End If
                    ' With only one address line, that line is moved into sAdr2 and sAdr1 stays
                    ' empty. For example, Adr1 "Storgata 1" with Adr2 "-" ends with E_Adr1 blank
                    ' and E_Adr2 holding the street.
                    If Len(Trim$(oPayment.E_Adr2)) = 0 Then
                        sAdr2 = oPayment.E_Adr1
                    Else
                        sAdr1 = oPayment.E_Adr1
                        sAdr2 = oPayment.E_Adr2
                    End If
                    sZip = oPayment.E_Zip

                    ' Apostrophes are dropped from the name only. The fixed character codes that
                    ' follow are mapped to Norwegian letters in the name and both address lines
                    ' before any re-casing, so the mapped letters take part in the later
                    ' capitalisation; codes 92 and 64 both become Ø, and 93 and 36 both become Å.
                    sName = Replace(sName, Chr(39), vbNullString)
                    ' XNET 23.11.2011 - special characters used by WinScanner
                    If InStr(UCase(sName), Chr(91)) > 0 Then
                        sName = Replace(sName, Chr(91), "Æ")
                    End If
                    If InStr(UCase(sAdr1), Chr(91)) > 0 Then
                        sAdr1 = Replace(sAdr1, Chr(91), "Æ")
                    End If
                    If InStr(UCase(sAdr2), Chr(91)) > 0 Then
                        sAdr2 = Replace(sAdr2, Chr(91), "Æ")
                    End If
                    If InStr(UCase(sName), Chr(93)) > 0 Then
                        sName = Replace(sName, Chr(93), "Å")
                    End If
                    If InStr(UCase(sAdr1), Chr(93)) > 0 Then
                        sAdr1 = Replace(sAdr1, Chr(93), "Å")
                    End If
                    If InStr(UCase(sAdr2), Chr(93)) > 0 Then
                        sAdr2 = Replace(sAdr2, Chr(93), "Å")
                    End If
                    If InStr(UCase(sName), Chr(92)) > 0 Then
                        sName = Replace(sName, Chr(92), "Ø")
                    End If
                    If InStr(UCase(sAdr1), Chr(92)) > 0 Then
                        sAdr1 = Replace(sAdr1, Chr(92), "Ø")
                    End If
                    If InStr(UCase(sAdr2), Chr(92)) > 0 Then
                        sAdr2 = Replace(sAdr2, Chr(92), "Ø")
                    End If
                    If InStr(UCase(sName), Chr(64)) > 0 Then
                        sName = Replace(sName, Chr(64), "Ø")
                    End If
                    If InStr(UCase(sAdr1), Chr(64)) > 0 Then
                        sAdr1 = Replace(sAdr1, Chr(64), "Ø")
                    End If
                    If InStr(UCase(sAdr2), Chr(64)) > 0 Then
                        sAdr2 = Replace(sAdr2, Chr(64), "Ø")
                    End If
                    If InStr(UCase(sName), Chr(36)) > 0 Then
                        sName = Replace(sName, Chr(36), "Å")
                    End If
                    If InStr(UCase(sAdr1), Chr(36)) > 0 Then
                        sAdr1 = Replace(sAdr1, Chr(36), "Å")
                    End If
                    If InStr(UCase(sAdr2), Chr(36)) > 0 Then
                        sAdr2 = Replace(sAdr2, Chr(36), "Å")
                    End If
                    ' If firmname at the beginning of name
                    If Left(UCase(sName), 3) = "AS " Then
                        ' Only the first matching company-form prefix is stripped, and the match
                        ' ignores case. Because Replace is given the upper-cased name, the whole
                        ' name comes back in upper case, which the word loop further down
                        ' re-cases. For example, "as norsk bygg" gives sAs "AS" and sName "NORSK
                        ' BYGG", and a non-empty sAs later selects the company branch and the "A"
                        ' flag.
                        sAs = "AS"
                        sName = Replace(UCase(sName), "AS ", vbNullString, 1, 1)
                    ElseIf Left(UCase(sName), 3) = "AL " Then
                        sAs = "AL"
                        sName = Replace(UCase(sName), "AL ", vbNullString, 1, 1)
                    ElseIf Left(UCase(sName), 4) = "ASA " Then
                        sAs = "ASA"
                        sName = Replace(UCase(sName), "ASA ", vbNullString, 1, 1)
                    ElseIf UCase(Left(UCase(sName), 4)) = "ANS " Then
                        sAs = "ANS"
                        sName = Replace(UCase(sName), "ANS ", vbNullString, 1, 1)

                    ElseIf Left(UCase(sName), 4) = "A.S " Then
                        sAs = "A.S"
                        sName = Replace(UCase(sName), "A.S ", vbNullString, 1, 1)
                    ElseIf Left(UCase(sName), 4) = "A.L " Then
                        sAs = "A.L"
                        sName = Replace(UCase(sName), "A.L ", vbNullString, 1, 1)
                    ElseIf Left(UCase(sName), 4) = "A/S " Then
                        sAs = "A/S"
                        sName = Replace(UCase(sName), "A/S ", vbNullString, 1, 1)
                    ElseIf Left(UCase(sName), 4) = "A/L " Then
                        sAs = "A/L"
                        sName = Replace(UCase(sName), "A/L ", vbNullString, 1, 1)
                    Else
                        sAs = vbNullString
                    End If

                    ' Only the first matching rule in this chain applies. Suffixes such as Jr or
                    ' Sen are kept in sJr to be put back after reordering. Titles such as Hr or
                    ' Fru are dropped with sJr cleared. The D.Y and D.E endings are dropped and
                    ' leave the name upper case. Every test except those last two is
                    ' case-sensitive.
                    If Right(sName, 4) = " Jr." Then
                        sJr = "Jr."
                        sName = Replace(sName, " Jr.", vbNullString)
                    ElseIf Right(sName, 4) = " JR." Then
                        sJr = "JR."
                        sName = Replace(sName, " JR.", vbNullString)
                    ElseIf Right(sName, 3) = " Jr" Then
                        sJr = "Jr"
                        sName = Replace(sName, " Jr", vbNullString)
                    ElseIf Right(sName, 3) = " JR" Then
                        sJr = "JR"
                        sName = Replace(sName, " JR", vbNullString)
                        'XokNET 19.06.2013
                    ElseIf Right(sName, 4) = " Sen" Then
                        sJr = "Sen"
                        sName = Replace(sName, " Sen", vbNullString)
                    ElseIf Right(sName, 4) = " sen" Then
                        sJr = "sen"
                        sName = Replace(sName, " sen", vbNullString)
                    ElseIf Right(sName, 5) = " Sen." Then
                        sJr = "Sen."
                        sName = Replace(sName, " Sen.", vbNullString)
                    ElseIf Right(sName, 5) = " sen." Then
                        sJr = "sen."
                        sName = Replace(sName, " sen.", vbNullString)
                    ElseIf Right(sName, 4) = " Sr." Then
                        sJr = "Sr."
                        sName = Replace(sName, " Sr.", vbNullString)
                    ElseIf Left(sName, 4) = "Hr. " Then
                        sJr = vbNullString
                        sName = Replace(sName, "Hr. ", vbNullString)
                    ElseIf Left(sName, 3) = "Hr " Then
                        sJr = vbNullString
                        sName = Replace(sName, "Hr ", vbNullString)
                    ElseIf Left(sName, 5) = "Herr " Then
                        sJr = vbNullString
                        sName = Replace(sName, "Herr ", vbNullString)
                    ElseIf Left(sName, 4) = "Fr. " Then
                        sJr = vbNullString
                        sName = Replace(sName, "Fr. ", vbNullString)
                    ElseIf Left(sName, 3) = "Fr " Then
                        sJr = vbNullString
                        sName = Replace(sName, "Fr ", vbNullString)
                    ElseIf Left(sName, 4) = "Frk " Then
                        sJr = vbNullString
                        sName = Replace(sName, "Frk ", vbNullString)
                    ElseIf Left(sName, 5) = "Frk. " Then
                        sJr = vbNullString
                        sName = Replace(sName, "Frk. ", vbNullString)
                    ElseIf Left(sName, 4) = "Fru " Then
                        sJr = vbNullString
                        sName = Replace(sName, "Fru ", vbNullString)
                    ElseIf Right(UCase(sName), 4) = " D.Y" Then
                        sJr = vbNullString
                        sName = Replace(UCase(sName), " D.Y", vbNullString)
                    ElseIf Right(UCase(sName), 4) = " D.E" Then
                        sJr = vbNullString
                        sName = Replace(UCase(sName), " D.E", vbNullString)
                    Else
                        sJr = vbNullString
                    End If

                    ' Company names keep their word order. Each word gets an upper-case first
                    ' letter and a lower-case rest, and the form is appended after two spaces.
                    ' Tracing "NORSK BYGG" with "AS" gives "Norsk Bygg  AS", which is then padded
                    ' and cut to exactly 40 characters. The suffix held in sJr is not put back in
                    ' this branch.
                    If Len(sAs) > 0 Then
                        ' 24.05.2012 - Added next line
                        arr = Split(Trim$(sName), " ")
                        sName = vbNullString
                        ' Make first name of each subname length = 1
                        For i = 0 To UBound(arr)
                            ' Only the first hyphen and the first slash in a word get a capital
                            ' after them. For example, "OLSEN-HANSEN" becomes "Olsen-hansen" and
                            ' then "Olsen-Hansen".
                            arr(i) = UCase(Left(arr(i), 1)) & LCase(Mid(arr(i), 2))
                            If InStr(arr(i), "-") > 0 Then
                                arr(i) = Left(arr(i), InStr(arr(i), "-")) & UCase(Mid(arr(i), InStr(arr(i), "-") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "-") + 2))
                            End If
                            If InStr(arr(i), "/") > 0 Then
                                arr(i) = Left(arr(i), InStr(arr(i), "/")) & UCase(Mid(arr(i), InStr(arr(i), "/") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "/") + 2))
                            End If
                            sName = sName & arr(i) & " "
                        Next i
                        ' Treat the special financial institutions
                        sName = sName & " " & sAs
                        sName = Left(PadRight(sName, 40, " "), 40)
                    Else
                        ' Standard name with lastname, firstname
                        If InStr(sName, ",") > 0 Then
                            'XNET 13.11.2013
                            'Sometimes OCR picks up two or more names,
                            ' the lastname followed by the same lastname,
                            'or the first name followed by a new lastname
                            ' Try to remove what we believe is lastname number 2
                            If Len(sZip) > 0 AndAlso InStr(sName, sZip) > 0 Then
                                'Accordingly to this xls-file, lastname is now followed by ZIP
                                sName = Left$(sName, InStr(sName, ",") - 1)
                            ElseIf InStr(UCase(sAdr1), UCase(Trim$(Mid$(sName, InStr(sName, ",") + 1)))) > 0 _
                                Or InStr(UCase(sAdr2), UCase(Trim$(Mid$(sName, InStr(sName, ",") + 1)))) > 0 Then
                                'Accordingly to this xls-file, the last word in the String sName is also the
                                ' first word in adr1 or adr2
                                sName = Left$(sName, InStr(sName, ",") - 1)
                            End If
                        End If
                        ' The block above keeps only the text before the comma when the zip code
                        ' appears in the name, or when the text after the comma appears in either
                        ' address line. A name trimmed this way has no comma left and takes the
                        ' no-comma path below. Otherwise a comma form such as "NORDMANN, OLA"
                        ' loses its comma but keeps its order, giving "Nordmann Ola " with a
                        ' trailing space.
                        If InStr(sName, ",") > 0 Then
                            sName = Replace(sName, ",", vbNullString)
                            arr = Split(Trim$(sName), " ")
                            sName = vbNullString
                            ' Make first name of each subname length = 1
                            For i = 0 To UBound(arr)
                                arr(i) = UCase(Left(arr(i), 1)) & LCase(Mid(arr(i), 2))
                                If InStr(arr(i), "-") > 0 Then
                                    arr(i) = Left(arr(i), InStr(arr(i), "-")) & UCase(Mid(arr(i), InStr(arr(i), "-") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "-") + 2))
                                End If
                                If InStr(arr(i), "/") > 0 Then
                                    arr(i) = Left(arr(i), InStr(arr(i), "/")) & UCase(Mid(arr(i), InStr(arr(i), "/") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "/") + 2))
                                End If
                                sName = sName & arr(i) & " "
                            Next i
                        Else
                            ' If only firstname(s) then , and . and , is removed.
                            sName = Replace(Replace(sName, ".", vbNullString), ",", vbNullString)
                            ' Without a comma, dots are dropped too. The words are taken as first
                            ' names followed by a last name, so the last word is moved to the
                            ' front once they are re-cased.
                            arr = Split(Trim$(sName), " ")
                            For i = 0 To UBound(arr)
                                arr(i) = UCase(Left(arr(i), 1)) & LCase(Mid(arr(i), 2))
                                If InStr(arr(i), "-") > 0 Then
                                    arr(i) = Left(arr(i), InStr(arr(i), "-")) & UCase(Mid(arr(i), InStr(arr(i), "-") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "-") + 2))
                                End If
                                If InStr(arr(i), "/") > 0 Then
                                    arr(i) = Left(arr(i), InStr(arr(i), "/")) & UCase(Mid(arr(i), InStr(arr(i), "/") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "/") + 2))
                                End If
                            Next i
                            ' Words are reordered by count. "ola nordmann" gives "Nordmann Ola",
                            ' and "Ola Per Nordmann" gives "Nordmann Ola Per". With five or more
                            ' words, only the first three and the last are kept, so "A B C D E"
                            ' becomes "E A B C". The -1 case writes a fixed placeholder chosen by
                            ' whether PayCode is "602".
                            Select Case UBound(arr)

                                Case -1
                                    If oPayment.PayCode = "602" Then
                                        sName = "MANUELL"
                                    Else
                                        sName = "NN"
                                    End If
                                Case 0
                                    sName = arr(0)
                                Case 1
                                    sName = arr(1) & " " & arr(0)
                                Case 2
                                    sName = arr(2) & " " & arr(0) & " " & arr(1)
                                Case 3
                                    sName = arr(3) & " " & arr(0) & " " & arr(1) & " " & arr(2)
                                Case Else
                                    sName = arr(UBound(arr)) & " " & arr(0) & " " & arr(1) & " " & arr(2)
                            End Select

                        End If
                        ' A name equal to "Ukjent" is left without suffix or padding. Every other
                        ' personal name gets a space and sJr appended, is cut to 40 and padded to
                        ' 40. For example, "Nordmann Ola" with sJr "Jr" becomes "Nordmann Ola Jr"
                        ' followed by blanks.
                        If sName <> "Ukjent" Then
                            sName = sName & " " & sJr
                            sName = Left(sName, 40)
                            'Pad to add blanks at the end
                            sName = PadRight(sName, 40, " ")
                        End If
                    End If
                    ' These two codes are mapped after the name has been re-cased, so in the name
                    ' the lower-case ø stays lower case even at the start of a word. In the
                    ' address lines, the word loops below still re-case it.
                    If InStr(UCase(sName), Chr(162)) > 0 Then
                        sName = Replace(sName, Chr(162), "ø")
                    End If
                    If InStr(UCase(sAdr1), Chr(162)) > 0 Then
                        sAdr1 = Replace(sAdr1, Chr(162), "ø")
                    End If
                    If InStr(UCase(sAdr2), Chr(162)) > 0 Then
                        sAdr2 = Replace(sAdr2, Chr(162), "ø")
                    End If

                    If InStr(UCase(sName), Chr(187)) > 0 Then
                        sName = Replace(sName, Chr(187), "Å")
                    End If
                    If InStr(UCase(sAdr1), Chr(187)) > 0 Then
                        sAdr1 = Replace(sAdr1, Chr(187), "Å")
                    End If
                    If InStr(UCase(sAdr2), Chr(187)) > 0 Then
                        sAdr2 = Replace(sAdr2, Chr(187), "Å")
                    End If
                    ' Dots and commas become spaces only when the line contains a dot, so a line
                    ' with commas but no dot keeps its commas. One pass of double-space
                    ' replacement then shrinks each pair; for example, "Gt. 5" becomes "Gt  5" and
                    ' then "Gt 5".
                    If InStr(sAdr1, ".") > 0 Then
                        sAdr1 = Replace(Replace(sAdr1, ".", " "), ",", " ")
                        sAdr1 = Replace(sAdr1, "  ", " ")
                    End If
                    ' Each address line is rebuilt word by word with the same capitalisation rules
                    ' as the names, leaving one trailing space after the last word.
                    arr = Split(Trim$(sAdr1), " ")
                    sAdr1 = vbNullString
                    ' Make first name of each subname length = 1
                    For i = 0 To UBound(arr)
                        arr(i) = UCase(Left(arr(i), 1)) & LCase(Mid(arr(i), 2))
                        If InStr(arr(i), "-") > 0 Then
                            arr(i) = Left(arr(i), InStr(arr(i), "-")) & UCase(Mid(arr(i), InStr(arr(i), "-") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "-") + 2))
                        End If
                        If InStr(arr(i), "/") > 0 Then
                            arr(i) = Left(arr(i), InStr(arr(i), "/")) & UCase(Mid(arr(i), InStr(arr(i), "/") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "/") + 2))
                        End If
                        sAdr1 = sAdr1 & arr(i) & " "
                    Next i
                    If InStr(sAdr2, ".") > 0 Then
                        sAdr2 = Replace(Replace(sAdr2, ".", " "), ",", " ")
                        sAdr2 = Replace(sAdr2, "  ", " ")
                    End If
                    arr = Split(Trim$(sAdr2), " ")
                    sAdr2 = vbNullString
                    ' Make first name of each subname length = 1
                    For i = 0 To UBound(arr)
                        arr(i) = UCase(Left(arr(i), 1)) & LCase(Mid(arr(i), 2))
                        If InStr(arr(i), "-") > 0 Then
                            arr(i) = Left(arr(i), InStr(arr(i), "-")) & UCase(Mid(arr(i), InStr(arr(i), "-") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "-") + 2))
                        End If
                        If InStr(arr(i), "/") > 0 Then
                            arr(i) = Left(arr(i), InStr(arr(i), "/")) & UCase(Mid(arr(i), InStr(arr(i), "/") + 1, 1)) & LCase(Mid(arr(i), InStr(arr(i), "/") + 2))
                        End If
                        sAdr2 = sAdr2 & arr(i) & " "
                    Next i
                    ' Only these four fields are written back, and E_Zip receives the value
                    ' exactly as it was read.
                    oPayment.E_Name = sName
                    oPayment.E_Adr1 = sAdr1
                    oPayment.E_Adr2 = sAdr2
                    oPayment.E_Zip = sZip

                    ' The company flag depends only on whether a company-form prefix was stripped
                    ' from the name. ExtraD2 is set only for companies and is left as it was for
                    ' private payers.
                    If Not EmptyString(sAs) Then
                        ' Privat, Forretning eller Offentlig:
                        oPayment.ExtraD1 = "A"
                        oPayment.ExtraD2 = "1"
                    Else
                        oPayment.ExtraD1 = "P"
                    End If

                Next
            Next
        Next

        ' Reached only when every payment in every batch and file was processed without an error.
        TreatNorsk_Fenratia = True
        Exit Function

err_Renamed:
        TreatNorsk_Fenratia = False

    End Function

End Module
