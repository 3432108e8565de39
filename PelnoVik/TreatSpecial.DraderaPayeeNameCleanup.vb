' Goes through every payment in every batch of every file and rewrites the payee name and address
' lines in place, skipping PayCode 649. Each payee is worked on in local copies in a fixed order:
' stray symbols become Norwegian letters, then a company form and then one title or suffix are
' taken off the name. Next the words are recased and person names are put back together. The
' address lines are recased, and the copies are written back with the A or P flag. The locals bx,
' s and aJunk are set again for each payment, and s, set by the company-form step, decides both
' how the name is rebuilt and the final flag.
Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module TreatSpecial

    ''' <summary>
    ''' Cleans the payee name and address lines of every payment in all files and flags each payee
    ''' as organisation or private person. sSpecial "TELNOFEN" adds keyword-based organisation
    ''' detection and keeps personal names in written order. Returns True only when every payment
    ''' was handled without an error.
    ''' </summary>
    Public Function TreatDRADERA(ByRef oBabelFiles As valdeNia.BabelFiles, ByVal sSpecial As String) As Boolean
        ' bx marks an organisation found without a company form in the name (an IL or IF ending,
        ' or a TELNOFEN keyword). It is set to False again at the start of each payment.
        Dim bx As Boolean
        Dim sName As String
        Dim sAdr1 As String
        Dim sAdr2 As String
        Dim sZip As String
        ' s holds the company form taken off the name. A non-empty s sends the name through the
        ' company rebuild, which writes the form after the name, and makes the payee an
        ' organisation.
        Dim s As String
        ' aNAME is a word buffer used again and again: first for the name, then for the first
        ' address line, then for the second.
        Dim aNAME() As String
        Dim i As Short
        ' aJunk holds the title or suffix taken off a person name. Titles store an empty string,
        ' so they are dropped for good, while suffixes such as Jr. are written back after
        ' reordering.
        Dim aJunk As String

        ' Any runtime error ends the whole run at ErrOut. Payments already handled keep their new
        ' values, later ones stay untouched, and the function returns False.
        On Error GoTo ErrOut

        TreatDRADERA = False

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' A 649 payment is left exactly as it came in, including its ExtraD1 and
                    ' ExtraD2 fields.
                    If oPayment.PayCode <> "649" Then 'Don't change codewords 649 here, will be changed later
                        bx = False
                        sName = oPayment.E_Name
                        sAdr1 = ""
                        sAdr2 = ""
                        ' A lone dash counts as no second address line. The payment's own E_Adr2
                        ' is cleared before the blank test below.
                        If Trim(oPayment.E_Adr2) = "-" Then
                            oPayment.E_Adr2 = ""
                        End If
                        ' With only one address line, that line is moved into sAdr2 and sAdr1
                        ' stays empty, so after write-back the single line sits in E_Adr2 rather
                        ' than E_Adr1.
                        If Len(Trim(oPayment.E_Adr2)) = 0 Then
                            sAdr2 = oPayment.E_Adr1
                        Else
                            sAdr1 = oPayment.E_Adr1
                            sAdr2 = oPayment.E_Adr2
                        End If
                        ' The zip code is only read by the comma test on the name and is written
                        ' back unchanged.
                        sZip = oPayment.E_Zip

                        ' Apostrophes are removed from the name only; the address lines keep them.
                        sName = Replace(sName, "'", "")
                        ' 28.06.2012 - changed all [ to Æ, ] to Å
                        If InStr(UCase(sName), "[") > 0 Then
                            sName = Replace(sName, "[", "Æ")
                        End If
                        If InStr(UCase(sAdr1), "[") > 0 Then
                            sAdr1 = Replace(sAdr1, "[", "Æ")
                        End If
                        If InStr(UCase(sAdr2), "[") > 0 Then
                            sAdr2 = Replace(sAdr2, "[", "Æ")
                        End If
                        If InStr(UCase(sName), "]") > 0 Then
                            sName = Replace(sName, "]", "Å")
                        End If
                        If InStr(UCase(sAdr1), "]") > 0 Then
                            sAdr1 = Replace(sAdr1, "]", "Å")
                        End If
                        If InStr(UCase(sAdr2), "]") > 0 Then
                            sAdr2 = Replace(sAdr2, "]", "Å")
                        End If
                        ' Backslash and at-sign both become Ø, and bracket-close and dollar both
                        ' become Å, so several input symbols can end up as the same letter.
                        If InStr(UCase(sName), "\") > 0 Then
                            sName = Replace(sName, "\", "Ø")
                        End If
                        If InStr(UCase(sAdr1), "\") > 0 Then
                            sAdr1 = Replace(sAdr1, "\", "Ø")
                        End If
                        If InStr(UCase(sAdr2), "\") > 0 Then
                            sAdr2 = Replace(sAdr2, "\", "Ø")
                        End If
                        If InStr(UCase(sName), "@") > 0 Then
                            sName = Replace(sName, "@", "Ø")
                        End If
                        If InStr(UCase(sAdr1), "@") > 0 Then
                            sAdr1 = Replace(sAdr1, "@", "Ø")
                        End If
                        If InStr(UCase(sAdr2), "@") > 0 Then
                            sAdr2 = Replace(sAdr2, "@", "Ø")
                        End If
                        If InStr(UCase(sName), "$") > 0 Then
                            sName = Replace(sName, "$", "Å")
                        End If
                        If InStr(UCase(sAdr1), "$") > 0 Then
                            sAdr1 = Replace(sAdr1, "$", "Å")
                        End If
                        If InStr(UCase(sAdr2), "$") > 0 Then
                            sAdr2 = Replace(sAdr2, "$", "Å")
                        End If
                        ' The form is matched in upper case. Only the leading or trailing form is
                        ' then removed, and the whole name is left in upper case. The name is
                        ' recased later because s is now set. The
                        ' removed form is kept in s so it can be written after the name.
                        If Left(UCase(sName), 3) = "AS " Then
                            ' Each prefix needs the space after it, so a name such as "ASKELAND
                            ' BYGG" is not taken as a company form. Example: "as Nordbygg" gives s
                            ' = "AS" and sName = "NORDBYGG". Only the first matching branch
                            ' applies.
                            s = "AS"
                            sName = Mid(UCase(sName), 4)
                        ElseIf Left(UCase(sName), 3) = "AL " Then
                            s = "AL"
                            sName = Mid(UCase(sName), 4)
                        ElseIf Left(UCase(sName), 4) = "ASA " Then
                            s = "ASA"
                            sName = Mid(UCase(sName), 5)
                        ElseIf UCase(Left(UCase(sName), 4)) = "ANS " Then
                            s = "ANS"
                            sName = Mid(UCase(sName), 5)
                        ElseIf Left(UCase(sName), 4) = "A.S " Then
                            s = "A.S"
                            sName = Mid(UCase(sName), 5)
                        ElseIf Left(UCase(sName), 4) = "A.L " Then
                            s = "A.L"
                            sName = Mid(UCase(sName), 5)
                        ElseIf Left(UCase(sName), 4) = "A/S " Then
                            s = "A/S"
                            sName = Mid(UCase(sName), 5)
                        ElseIf Left(UCase(sName), 4) = "A/L " Then
                            s = "A/L"
                            sName = Mid(UCase(sName), 5)

                        ElseIf Right(UCase(sName), 3) = " AS" Then
                            s = "AS"
                            sName = Left(UCase(sName), Len(sName) - 3)
                        ElseIf Right(UCase(sName), 3) = " AL" Then
                            s = "AL"
                            sName = Left(UCase(sName), Len(sName) - 3)
                        ElseIf Right(UCase(sName), 4) = " ASA" Then
                            s = "ASA"
                            sName = Left(UCase(sName), Len(sName) - 4)
                        ElseIf UCase(Right(UCase(sName), 4)) = " ANS" Then
                            s = "ANS"
                            sName = Left(UCase(sName), Len(sName) - 4)
                        ElseIf Right(UCase(sName), 4) = " A.S" Then
                            s = "A.S"
                            sName = Left(UCase(sName), Len(sName) - 4)
                        ElseIf Right(UCase(sName), 4) = " A/S" Then
                            s = "A/S"
                            sName = Left(UCase(sName), Len(sName) - 4)
                        ElseIf Right(UCase(sName), 4) = " A.L" Then
                            s = "A.L"
                            sName = Left(UCase(sName), Len(sName) - 4)
                        ElseIf Right(UCase(sName), 4) = " A/L" Then
                            s = "A/L"
                            sName = Left(UCase(sName), Len(sName) - 4)
                        ElseIf Right(UCase(sName), 3) = " IL" Then
                            s = "IL"
                            sName = Left(UCase(sName), Len(sName) - 3)
                            bx = True
                        ElseIf Right(UCase(sName), 3) = " IF" Then
                            s = "IF"
                            sName = Left(UCase(sName), Len(sName) - 3)
                            bx = True
                        Else
                            s = ""
                        End If
                        ' 22.08.2012 else added
                        If Right(sName, 4) = " Jr." Then
                            aJunk = "Jr."
                            sName = Replace(sName, " Jr.", "")
                        ElseIf Right(sName, 4) = " JR." Then
                            aJunk = "JR."
                            sName = Replace(sName, " JR.", "")
                        ElseIf Right(sName, 3) = " Jr" Then
                            aJunk = "Jr"
                            sName = Replace(sName, " Jr", "")
                        ElseIf Right(sName, 3) = " JR" Then
                            aJunk = "JR"
                            sName = Replace(sName, " JR", "")

                        ElseIf Right(sName, 4) = " Sen" Then
                            aJunk = "Sen"
                            sName = Replace(sName, " Sen", "")
                        ElseIf Right(sName, 4) = " sen" Then
                            aJunk = "sen"
                            sName = Replace(sName, " sen", "")

                        ElseIf Right(sName, 5) = " Sen." Then
                            aJunk = "Sen."
                            sName = Replace(sName, " Sen.", "")
                        ElseIf Right(sName, 5) = " sen." Then
                            aJunk = "sen."
                            sName = Replace(sName, " sen.", "")
                        ElseIf Right(sName, 4) = " Sr." Then
                            aJunk = "Sr."
                            sName = Replace(sName, " Sr.", "")
                            ' 22.08.2012, new from here
                        ElseIf Left(sName, 4) = "Hr. " Then
                            aJunk = ""
                            sName = Replace(sName, "Hr. ", "")
                        ElseIf Left(sName, 3) = "Hr " Then
                            aJunk = ""
                            sName = Replace(sName, "Hr ", "")
                        ElseIf Left(sName, 5) = "Herr " Then
                            aJunk = ""
                            sName = Replace(sName, "Herr ", "")
                        ElseIf Left(sName, 4) = "Fr. " Then
                            aJunk = ""
                            sName = Replace(sName, "Fr. ", "")
                        ElseIf Left(sName, 3) = "Fr " Then
                            aJunk = ""
                            sName = Replace(sName, "Fr ", "")
                        ElseIf Left(sName, 4) = "Frk " Then
                            aJunk = ""
                            sName = Replace(sName, "Frk ", "")
                        ElseIf Left(sName, 5) = "Frk. " Then
                            aJunk = ""
                            sName = Replace(sName, "Frk. ", "")
                        ElseIf Left(sName, 4) = "Fru " Then
                            aJunk = ""
                            sName = Replace(sName, "Fru ", "")
                        ElseIf Right(UCase(sName), 4) = " D.Y" Then
                            aJunk = ""
                            sName = Replace(UCase(sName), " D.Y", "")
                        ElseIf Right(UCase(sName), 4) = " D.E" Then
                            aJunk = ""
                            sName = Replace(UCase(sName), " D.E", "")

                        Else
                            ' Clearing aJunk stops the previous payment's suffix from being added
                            ' to this name.
                            aJunk = ""
                        End If

                        ' These tests only set bx, which picks the A or P flag at the end; they
                        ' never change the name. Their order does not matter, so a new keyword is
                        ' just one more branch. They run on the name after company forms and
                        ' titles were taken off. A space on one side stops a match inside a longer
                        ' word on that side. The Right tests catch words that end in the keyword,
                        ' such as a name ending in "LANDSFORBUND". A name flagged here without a
                        ' company form still goes through the person branch below, which under
                        ' TELNOFEN keeps the written order.
                        If sSpecial = "TELNOFEN" Then
                            ' Example: "Nordby skole" upper-cased contains " SKOLE", so bx becomes
                            ' True. "SKOLEKORPSET NORD" has no space before SKOLE, so this branch
                            ' does not match it.
                            If InStr(UCase(sName), " SKOLE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SKULE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " BARNESKOLE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " BARNESKULE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " UNGDOMSSKOLE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " UNGDOMSSKULE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " VGS") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SENTRALSKOLE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SENTRALSKULE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " HØGSKOLE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " HØGSKULE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SØNDAGSSKOLE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SØNDAGSSKULE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SØNDAGSKOLE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SØNDAGSKULE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " UNIVERSITET") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " MENIGHET") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SOKN") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " BABTISTMENIGHET") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " FILADELFIA") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "FILADELFIA ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " DOMKIRKE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "DOMKIRKE ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " KOMMUNE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "KOMMUNE ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " FYLKESKOMMUNE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "FYLKESKOMMUNE ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "KIRKELIG ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " KIRKELIG") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "FELLESRÅD ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " FELLESRÅD") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "HOVEDORGAN ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " HOVEDORGAN") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "SPAREBANK ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " SPAREBANK") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "BONDELAG ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " BONDELAG") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "MOTORKLUBB ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " MOTORKLUBB") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "FORBUND ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " FORBUND") > 0 Then
                                bx = True
                            ElseIf Right(UCase(sName), 7) = "FORBUND" Then
                                bx = True
                            ElseIf InStr(UCase(sName), "FORLAG ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " FORLAG") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "FORENING ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " FORENING") > 0 Then
                                bx = True
                            ElseIf Right(UCase(sName), 8) = "FORENING" Then
                                bx = True
                            ElseIf InStr(UCase(sName), "STIFTELSE ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " STIFTELSE") > 0 Then
                                bx = True
                            ElseIf Right(UCase(sName), 9) = "STIFTELSE" Then
                                bx = True
                            ElseIf InStr(UCase(sName), "FAGFORENING ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " FAGFORENING") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "BARNEHAGE ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " BARNEHAGE") > 0 Then
                                bx = True
                            ElseIf Right(UCase(sName), 9) = "BARNEHAGE" Then
                                bx = True
                            ElseIf InStr(UCase(sName), "ROTARY ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " ROTARY") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "EFTF ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " EFTF") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "IDRETTSLAG ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " IDRETTSLAG") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "ANSATTE ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " ANSATTE") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), "BYDEL ") > 0 Then
                                bx = True
                            ElseIf InStr(UCase(sName), " BYDEL") > 0 Then
                                bx = True
                            ElseIf Right(UCase(sName), 4) = " BHG" Then
                                bx = True
                            ElseIf Right(UCase(sName), 7) = " BARNEH" Then
                                bx = True
                            ElseIf Right(UCase(sName), 3) = " IL" Then
                                bx = True
                            ElseIf Right(UCase(sName), 3) = " IF" Then
                                bx = True
                            End If
                        End If

                        ' Company path: the upper-case name is recased word by word and the form
                        ' is written after it, while any aJunk suffix is not added back.
                        If Len(s) > 0 Then
                            aNAME = Split(Trim(sName), " ")
                            sName = ""
                            For i = 0 To UBound(aNAME)
                                ' Each word becomes capital plus lower case, so "NORDBYGG" gives
                                ' "Nordbygg". An empty word from a double space stays empty but
                                ' still gets its trailing space.
                                aNAME(i) = UCase(Left(aNAME(i), 1)) & LCase(Mid(aNAME(i), 2))
                                If InStr(aNAME(i), "-") > 0 Then
                                    ' Only the first hyphen in a word is handled: the letter after
                                    ' it is capitalised, so "olsen-hansen" gives "Olsen-Hansen".
                                    ' In "a-b-c" the third part stays lower case.
                                    aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "-")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 2))
                                End If
                                If InStr(aNAME(i), "/") > 0 Then
                                    aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "/")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 2))
                                End If

                                ' Every word is followed by a space, so sName ends with one before
                                ' the form is added.
                                sName = sName & aNAME(i) & " "
                            Next i
                            ' 22.08.2012 - 40 instead of 35
                            sName = Left(PadRight(sName & " " & s, 40, " "), 40)
                        Else
                            ' Person path: a comma may separate the name from address data copied
                            ' into it. Everything from the comma on is dropped when that part is
                            ' found in the zip code or in an address line.
                            If InStr(sName, ",") > 0 Then
                                ' The length guard is needed because InStr finds an empty search
                                ' string at position 1 of any non-empty name, which would cut
                                ' every name at its comma.
                                If Len(sZip) > 0 AndAlso InStr(sName, sZip) > 0 Then
                                    sName = Left(sName, InStr(sName, ",") - 1)
                                ElseIf InStr(UCase(sAdr1), UCase(Trim(Mid(sName, InStr(sName, ",") + 1)))) > 0 Or InStr(UCase(sAdr2), UCase(Trim(Mid(sName, InStr(sName, ",") + 1)))) > 0 Then
                                    sName = Left(sName, InStr(sName, ",") - 1)
                                End If
                            End If
                            ' A comma still present is read as "Surname, Given". The comma is
                            ' removed and the words keep their written order with no reordering,
                            ' so "NORDMANN, OLA" gives "Nordmann Ola " with a trailing space.
                            If InStr(sName, ",") > 0 Then
                                sName = Replace(sName, ",", "")
                                aNAME = Split(Trim(sName), " ")
                                sName = ""
                                For i = 0 To UBound(aNAME)
                                    aNAME(i) = UCase(Left(aNAME(i), 1)) & LCase(Mid(aNAME(i), 2))
                                    If InStr(aNAME(i), "-") > 0 Then
                                        aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "-")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 2))
                                    End If
                                    If InStr(aNAME(i), "/") > 0 Then
                                        aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "/")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 2))
                                    End If
                                    sName = sName & aNAME(i) & " "
                                Next i
                            Else
                                ' Dots are removed rather than replaced by spaces, so "A.
                                ' Nordmann" gives the words "A" and "Nordmann".
                                sName = Replace(Replace(sName, ".", ""), ",", "")
                                aNAME = Split(Trim(sName), " ")
                                ' This loop only recases the words in aNAME; sName is rebuilt from
                                ' them by the Select below.
                                For i = 0 To UBound(aNAME)
                                    aNAME(i) = UCase(Left(aNAME(i), 1)) & LCase(Mid(aNAME(i), 2))
                                    If InStr(aNAME(i), "-") > 0 Then
                                        aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "-")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 2))
                                    End If
                                    If InStr(aNAME(i), "/") > 0 Then
                                        aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "/")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 2))
                                    End If
                                Next i

                                ' TELNOFEN keeps the words in their written order. With seven or
                                ' more words only the first five and the last are kept, so the
                                ' words in between are lost.
                                If sSpecial = "TELNOFEN" Then
                                    ' put together firstname first lastname last
                                    Select Case UBound(aNAME)
                                        ' With no words at all, the name becomes a placeholder
                                        ' chosen by PayCode.
                                        Case -1
                                            If oPayment.PayCode = "602" Then 'VISMA Manuelle OCR - må ikke være i denne rutinen
                                                sName = "MANUELL"
                                            Else
                                                sName = "NN"
                                            End If
                                        Case 0
                                            sName = aNAME(0)
                                        Case 1
                                            sName = aNAME(0) & " " & aNAME(1)
                                        Case 2
                                            sName = aNAME(0) & " " & aNAME(1) & " " & aNAME(2)
                                        Case 3
                                            sName = aNAME(0) & " " & aNAME(1) & " " & aNAME(2) & " " & aNAME(3)
                                        Case 4
                                            sName = aNAME(0) & " " & aNAME(1) & " " & aNAME(2) & " " & aNAME(3) & " " & aNAME(4)
                                        Case Else
                                            ' Example: the seven words a b c d e f g give "a b c d
                                            ' e g".
                                            sName = aNAME(0) & " " & aNAME(1) & " " & aNAME(2) & " " & aNAME(3) & " " & aNAME(4) & " " & aNAME(UBound(aNAME))
                                    End Select
                                Else
                                    ' Outside TELNOFEN the last word is taken as the surname and
                                    ' moved to the front, followed by at most the first three
                                    ' words. "Given Middle Surname" becomes "Surname Given
                                    ' Middle". With five or more words, the words between the
                                    ' third and the last are dropped.
                                    Select Case UBound(aNAME)
                                        Case -1
                                            If oPayment.PayCode = "602" Then
                                                sName = "MANUELL"
                                            Else
                                                sName = "NN"
                                            End If
                                        Case 0
                                            sName = aNAME(0)
                                        Case 1
                                            ' Example: "OLA NORDMANN" gives "Nordmann Ola".
                                            sName = aNAME(1) & " " & aNAME(0)
                                        Case 2
                                            sName = aNAME(2) & " " & aNAME(0) & " " & aNAME(1)
                                        Case 3
                                            sName = aNAME(3) & " " & aNAME(0) & " " & aNAME(1) & " " & aNAME(2)
                                        Case Else
                                            ' Example: "Ola Per Kari Lie Nordmann" gives "Nordmann
                                            ' Ola Per Kari".
                                            sName = aNAME(UBound(aNAME)) & " " & aNAME(0) & " " & aNAME(1) & " " & aNAME(2)
                                    End Select
                                End If
                            End If
                            ' Any name other than "Ukjent" gets the saved suffix back after
                            ' reordering and is cut to 40 characters. "Given Surname Jr." ends as
                            ' "Surname Given Jr." outside TELNOFEN.
                            If sName <> "Ukjent" Then
                                ' When aJunk is empty this still adds a trailing space. Left then
                                ' caps the name at 40 characters before the padding.
                                sName = sName & " " & aJunk
                                sName = PadRight(Left(sName, 40), 40, " ")
                            End If
                        End If

                        ' These two replacements run after the name was recased, so the letter put
                        ' into the name keeps the case written here wherever it stands. In the
                        ' address lines they run before recasing, so there the recasing below
                        ' still applies to them.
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

                        ' Commas are only turned into spaces when the line also holds a dot. One
                        ' pass folds double spaces: "Storgt. 1" becomes "Storgt  1" and then
                        ' "Storgt 1".
                        If InStr(sAdr1, ".") > 0 Then
                            sAdr1 = Replace(Replace(sAdr1, ".", " "), ",", " ")
                            sAdr1 = Replace(sAdr1, "  ", " ")
                        End If
                        ' The first address line is recased word by word with the same hyphen and
                        ' slash rule as the name, and it ends with a trailing space.
                        aNAME = Split(Trim(sAdr1), " ")
                        sAdr1 = ""
                        For i = 0 To UBound(aNAME)
                            aNAME(i) = UCase(Left(aNAME(i), 1)) & LCase(Mid(aNAME(i), 2))
                            If InStr(aNAME(i), "-") > 0 Then
                                aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "-")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 2))
                            End If
                            If InStr(aNAME(i), "/") > 0 Then
                                aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "/")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 2))
                            End If
                            sAdr1 = sAdr1 & aNAME(i) & " "
                        Next i

                        If InStr(sAdr2, ".") > 0 Then
                            sAdr2 = Replace(Replace(sAdr2, ".", " "), ",", " ")
                            sAdr2 = Replace(sAdr2, "  ", " ")
                        End If
                        ' The second address line gets the same dot, comma and recasing treatment
                        ' as the first.
                        aNAME = Split(Trim(sAdr2), " ")
                        sAdr2 = ""
                        For i = 0 To UBound(aNAME)
                            aNAME(i) = UCase(Left(aNAME(i), 1)) & LCase(Mid(aNAME(i), 2))
                            If InStr(aNAME(i), "-") > 0 Then
                                aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "-")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "-") + 2))
                            End If
                            If InStr(aNAME(i), "/") > 0 Then
                                aNAME(i) = Left(aNAME(i), InStr(aNAME(i), "/")) & UCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 1, 1)) & LCase(Mid(aNAME(i), InStr(aNAME(i), "/") + 2))
                            End If
                            sAdr2 = sAdr2 & aNAME(i) & " "
                        Next i

                        ' Only now are the cleaned copies written back. Up to here the payment's
                        ' name and address fields are unchanged, apart from a cleared dash in
                        ' E_Adr2.
                        oPayment.E_Name = sName
                        oPayment.E_Adr1 = sAdr1
                        oPayment.E_Adr2 = sAdr2
                        oPayment.E_Zip = sZip

                        ' A company form in the name or a set bx gives the organisation flag A
                        ' with ExtraD2 "1".
                        If Not EmptyString(s) Then
                            oPayment.ExtraD1 = "A"
                            oPayment.ExtraD2 = "1"
                        ElseIf bx Then
                            oPayment.ExtraD1 = "A"
                            oPayment.ExtraD2 = "1"
                        Else
                            ' Private persons get P, and ExtraD2 keeps whatever value it came in
                            ' with.
                            oPayment.ExtraD1 = "P"
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' True is reached only when all files, batches and payments were gone through without a
        ' runtime error.
        TreatDRADERA = True
        Exit Function

ErrOut:
        ' The error path returns False and does not undo changes already written to earlier
        ' payments.
        TreatDRADERA = False

    End Function

End Module
