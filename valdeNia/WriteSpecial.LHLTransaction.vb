' Turns one payment, with its payer name, address lines, amount, date and references, into a
' single fixed-width text record, and sSpecial chooses the field layout. For most modes the payer
' name and address lines are first rewritten in place: letter substitution, detection of
' company-type markers and titles, word capitalisation and surname-first reordering. For BRISAVEL
' the payer is also sorted into a customer-number class. The locals sAsInName, sTempFirstName and
' sTmpCustomerNo carry those findings forward to the later formatting steps. The invoice-based
' layout takes most fields from oInvoice and oPayment, and in one case writes back to oInvoice.
' Option Compare Text at the top makes every = and <> between strings ignore case, so the
' fixed-text tests match any mix of upper and lower case.
Option Compare Text
Option Strict Off
Option Explicit On
Partial Module WriteSpecial
    ''' <summary>
    ''' Builds one fixed-width record. TELNOFEN, KN and NORSK_FENRATIA use the invoice-based layout
    ''' and take sName as given. Every other sSpecial gets name and address cleanup and the shorter
    ''' layout below. Returns vbNullString when the amount text is empty or the cleaned name is
    ''' "Ukjent".
    ''' </summary>
    Public Function WriteLHLTransaction(ByVal sSpecial As String, ByVal sName As String, ByVal sAdr1 As String, ByVal sAdr2 As String, ByVal sZip As String, ByVal nAmount As Double, ByVal dDate As Date, ByVal sArchiveRef As String, ByVal sId As String, ByVal sToAccount As String, ByVal sFromAccount As String, ByVal sRef1 As String, ByVal sRef2 As String, ByVal sFreetext As String, ByVal sPayCode As String, ByVal oPayment As valdeNia.Payment, ByVal sGLAccount As String, ByVal sNoMatchAccount As String, ByVal oInvoice As Invoice) As String

        ' Returns one transaction, including freetext, if given
        ' Checks the length of different elements
        ' Reorders the parts of the name
        ' missing fields not written

        Dim sTmp As String
        ' Payer class number for the BRISAVEL customer-number field. The cleanup block starts it
        ' at 69014, and the keyword tests may move it to 69015 through 69018. The name reordering
        ' reads it to decide whether a name belongs to a person. The default layout writes it,
        ' possibly mapped to the 6001x series, only for BRISAVEL.
        Dim sTmpCustomerNo As String
        ' Company-type marker, such as AS or A/L, cut from the start or end of the name. When it
        ' is non-empty the name is treated as a company: the word order is kept, the marker is
        ' added back at the end, no Jr./Sen suffix is added, and BRISAVEL files it as 69015 if no
        ' keyword matched first.
        Dim sAsInName As String
        ' Holds a generational suffix (Jr., Sen., Sr. and similar) cut from the end of a person's
        ' name, so that the reordering does not take it as the surname. It is added back after
        ' reordering. Titles such as Hr. or Fru are dropped and leave it empty.
        Dim sTempFirstName As String
        ' Word array, reused in turn for the name and for each address line.
        Dim aArr() As String
        Dim lCounter As Long
        ' Decides whether the invoice-based layout writes the invoice's customer number or 8
        ' blanks.
        Dim bCheckAddress As Boolean = False
        ' Free text collected for the 80-character text field of the invoice-based layout.
        Dim sDummy As String
        Dim oFreetext As Freetext
        Dim sTekst As String
        ' Set when the amount text has no usable length; the finished invoice-based record is then
        ' thrown away.
        Dim bReturn As Boolean

        ' Analyse name etc:
        If sSpecial <> "TELNOFEN" And sSpecial <> "KN" And sSpecial <> "NORSK_FENRATIA" Then
            ' This is the default customer number; it is changed only for BRISAVEL below.
            sTmpCustomerNo = "69014" ' Default:
            ' Only the name loses its apostrophes; the address lines keep them.
            sName = Replace(sName, "'", vbNullString)

            ' Letter [ should be Æ
            If InStr(UCase(sName), "[") > 0 Then
                ' These substitutions run before the company, title and keyword checks, so those
                ' checks see the converted letters. "Vestland H\gskule" becomes "Vestland
                ' HØgskule", and its upper-case form then matches " HØGSKULE" in the BRISAVEL
                ' tests. sZip and the references are not converted.
                sName = Replace(sName, "[", "Æ")
            End If
            If InStr(UCase(sAdr1), "[") > 0 Then
                sAdr1 = Replace(sAdr1, "[", "Æ")
            End If
            If InStr(UCase(sAdr2), "[") > 0 Then
                sAdr2 = Replace(sAdr2, "[", "Æ")
            End If

            ' Letter ] should be Å
            If InStr(UCase(sName), "]") > 0 Then
                sName = Replace(sName, "]", "Å")
            End If
            If InStr(UCase(sAdr1), "]") > 0 Then
                sAdr1 = Replace(sAdr1, "]", "Å")
            End If
            If InStr(UCase(sAdr2), "]") > 0 Then
                sAdr2 = Replace(sAdr2, "]", "Å")
            End If

            ' Letter \ should be Ø
            If InStr(UCase(sName), "\") > 0 Then
                sName = Replace(sName, "\", "Ø")
            End If
            If InStr(UCase(sAdr1), "\") > 0 Then
                sAdr1 = Replace(sAdr1, "\", "Ø")
            End If
            If InStr(UCase(sAdr2), "\") > 0 Then
                sAdr2 = Replace(sAdr2, "\", "Ø")
            End If

            ' Letter @ should be Ø
            If InStr(UCase(sName), "@") > 0 Then
                sName = Replace(sName, "@", "Ø")
            End If
            If InStr(UCase(sAdr1), "@") > 0 Then
                sAdr1 = Replace(sAdr1, "@", "Ø")
            End If
            If InStr(UCase(sAdr2), "@") > 0 Then
                sAdr2 = Replace(sAdr2, "@", "Ø")
            End If

            ' Letter $ should be Å
            If InStr(UCase(sName), "$") > 0 Then
                sName = Replace(sName, "$", "Å")
            End If
            If InStr(UCase(sAdr1), "$") > 0 Then
                sAdr1 = Replace(sAdr1, "$", "Å")
            End If
            If InStr(UCase(sAdr2), "$") > 0 Then
                sAdr2 = Replace(sAdr2, "$", "Å")
            End If

            ' Find if name contains company type as "AS"
            If Left(UCase(sName), 3) = "AS " Then
                sAsInName = "AS"
                ' Only the leading marker is removed, and the name is left in upper case. The
                ' word-by-word capitalisation further down restores mixed case.
                sName = Mid(UCase(sName), 4)
            ElseIf Left(UCase(sName), 3) = "AL " Then
                sAsInName = "AL"
                sName = Mid(UCase(sName), 4)
            ElseIf Left(UCase(sName), 4) = "ASA " Then
                sAsInName = "ASA"
                sName = Mid(UCase(sName), 5)
            ElseIf UCase(Left(UCase(sName), 4)) = "ANS " Then
                sAsInName = "ANS"
                sName = Mid(UCase(sName), 5)
            ElseIf Left(UCase(sName), 4) = "A.S " Then
                sAsInName = "A.S"
                sName = Mid(UCase(sName), 5)
            ElseIf Left(UCase(sName), 4) = "A.L " Then
                sAsInName = "A.L"
                sName = Mid(UCase(sName), 5)
            ElseIf Left(UCase(sName), 4) = "A/S " Then
                sAsInName = "A/S"
                sName = Mid(UCase(sName), 5)
            ElseIf Left(UCase(sName), 4) = "A/L " Then
                sAsInName = "A/L"
                sName = Mid(UCase(sName), 5)
            ElseIf Right(UCase(sName), 3) = " AS" Then
                sAsInName = "AS"
                sName = Left(UCase(sName), Len(sName) - 3)
            ElseIf Right(UCase(sName), 3) = " AL" Then
                sAsInName = "AL"
                sName = Left(UCase(sName), Len(sName) - 3)
            ElseIf Right(UCase(sName), 4) = " ASA" Then
                sAsInName = "ASA"
                sName = Left(UCase(sName), Len(sName) - 4)
            ElseIf UCase(Right(UCase(sName), 4)) = " ANS" Then
                sAsInName = "ANS"
                sName = Left(UCase(sName), Len(sName) - 4)
            ElseIf Right(UCase(sName), 4) = " A.S" Then
                sAsInName = "A.S"
                sName = Left(UCase(sName), Len(sName) - 4)
            ElseIf Right(UCase(sName), 4) = " A/S" Then
                sAsInName = "A/S"
                sName = Left(UCase(sName), Len(sName) - 4)
            ElseIf Right(UCase(sName), 4) = " A.L" Then
                sAsInName = "A.L"
                sName = Left(UCase(sName), Len(sName) - 4)
            ElseIf Right(UCase(sName), 4) = " A/L" Then
                sAsInName = "A/L"
                sName = Left(UCase(sName), Len(sName) - 4)
            Else
                ' Len of Nothing is 0, so the later Len(sAsInName) > 0 tests read this as "not a
                ' company".
                sAsInName = Nothing
            End If

            ' find if name contains "Jr." as last letters, or a title first
            If Right(sName, 4) = " Jr." Then
                sTempFirstName = "Jr."
                sName = Replace(sName, " Jr.", vbNullString)
            ElseIf Right(sName, 4) = " JR." Then
                sTempFirstName = "JR."
                sName = Replace(sName, " JR.", vbNullString)
            ElseIf Right(sName, 3) = " Jr" Then
                sTempFirstName = "Jr"
                sName = Replace(sName, " Jr", vbNullString)
            ElseIf Right(sName, 3) = " JR" Then
                sTempFirstName = "JR"
                sName = Replace(sName, " JR", vbNullString)
            ElseIf Right(sName, 4) = " Sen" Then
                sTempFirstName = "Sen"
                sName = Left(sName, Len(sName) - 4)
            ElseIf Right(sName, 4) = " sen" Then
                sTempFirstName = "sen"
                sName = Replace(sName, " sen", vbNullString)
            ElseIf Right(sName, 5) = " Sen." Then
                sTempFirstName = "Sen."
                sName = Replace(sName, " Sen.", vbNullString)
            ElseIf Right(sName, 5) = " sen." Then
                sTempFirstName = "sen."
                sName = Replace(sName, " sen.", vbNullString)
            ElseIf Right(sName, 4) = " Sr." Then
                sTempFirstName = "Sr."
                sName = Replace(sName, " Sr.", vbNullString)
            ElseIf Left(sName, 4) = "Hr. " Then
                sTempFirstName = vbNullString
                sName = Replace(sName, "Hr. ", vbNullString)
            ElseIf Left(sName, 3) = "Hr " Then
                sTempFirstName = vbNullString
                sName = Replace(sName, "Hr ", vbNullString)
            ElseIf Left(sName, 5) = "Herr " Then
                sTempFirstName = vbNullString
                sName = Replace(sName, "Herr ", vbNullString)
            ElseIf Left(sName, 4) = "Fr. " Then
                sTempFirstName = vbNullString
                sName = Replace(sName, "Fr. ", vbNullString)
            ElseIf Left(sName, 3) = "Fr " Then
                sTempFirstName = vbNullString
                sName = Replace(sName, "Fr ", vbNullString)
            ElseIf Left(sName, 4) = "Frk " Then
                sTempFirstName = vbNullString
                sName = Replace(sName, "Frk ", vbNullString)
            ElseIf Left(sName, 5) = "Frk. " Then
                sTempFirstName = vbNullString
                sName = Replace(sName, "Frk. ", vbNullString)
            ElseIf Left(sName, 4) = "Fru " Then
                sTempFirstName = vbNullString
                sName = Replace(sName, "Fru ", vbNullString)
            ElseIf Right(UCase(sName), 4) = " D.Y" Then
                sTempFirstName = vbNullString
                ' A trailing " D.Y" or " D.E" is cut off and the rest of the name is upper-cased.
                ' The word capitalisation further down restores mixed case for person names.
                sName = Left(UCase(sName), Len(sName) - 4)
            ElseIf Right(UCase(sName), 4) = " D.E" Then
                sTempFirstName = vbNullString
                sName = Left(UCase(sName), Len(sName) - 4)
            Else
                sTempFirstName = vbNullString
            End If

            'Check for institutions:
            If sSpecial = "BRISAVEL" Then
                'Inst: 69014, lag/foreninger: 69015, menigheter: 69016
                If InStr(UCase(sName), " SKOLE") > 0 Then
                    ' The tests run from top to bottom and the first hit wins. Schools and
                    ' universities (69017) therefore beat congregations (69016), which beat public
                    ' bodies, banks and associations (69015). Most keywords need a space before or
                    ' after them: "Oslo Kommune" matches " KOMMUNE" and gets 69015, while a name
                    ' that is only "Kommune" matches nothing and keeps 69014.
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " SKULE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " BARNESKOLE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " BARNESKULE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " UNGDOMSSKOLE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " UNGDOMSSKULE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " VGS") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " SENTRALSKOLE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " SENTRALSKULE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " HØGSKOLE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " HØGSKULE") > 0 Then
                    sTmpCustomerNo = "69017"

                    ' Church
                ElseIf InStr(UCase(sName), " SØNDAGSSKOLE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " SØNDAGSSKULE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " SØNDAGSKOLE") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " SØNDAGSKULE") > 0 Then
                    sTmpCustomerNo = "69017"

                    ' Universitet; Pretty controversial:
                ElseIf InStr(UCase(sName), " UNIVERSITET") > 0 Then
                    sTmpCustomerNo = "69017"

                ElseIf InStr(UCase(sName), " MENIGHET") > 0 Then
                    sTmpCustomerNo = "69016"

                    ' SOKN
                ElseIf InStr(UCase(sName), " SOKN") > 0 Then
                    sTmpCustomerNo = "69016"

                ElseIf InStr(UCase(sName), " BABTISTMENIGHET") > 0 Then
                    sTmpCustomerNo = "69016"

                ElseIf InStr(UCase(sName), " FILADELFIA") > 0 Then
                    sTmpCustomerNo = "69016"

                ElseIf InStr(UCase(sName), "FILADELFIA ") > 0 Then
                    sTmpCustomerNo = "69016"

                ElseIf InStr(UCase(sName), " DOMKIRKE") > 0 Then
                    sTmpCustomerNo = "69016"

                ElseIf InStr(UCase(sName), "DOMKIRKE ") > 0 Then
                    sTmpCustomerNo = "69016"

                    ' State / government
                ElseIf InStr(UCase(sName), " KOMMUNE") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "KOMMUNE ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " FYLKESKOMMUNE") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "FYLKESKOMMUNE ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "KIRKELIG ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " KIRKELIG") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "FELLESRÅD ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " FELLESRÅD") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "HOVEDORGAN ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " HOVEDORGAN") > 0 Then
                    sTmpCustomerNo = "69015"

                    ' Banks and financial organisations
                ElseIf InStr(UCase(sName), "SPAREBANK ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " SPAREBANK") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "BONDELAG ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " BONDELAG") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "MOTORKLUBB ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " MOTORKLUBB") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "FORBUND ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " FORBUND") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf Right(UCase(sName), 7) = "FORBUND" Then
                    ' The Right() tests, here and for FORENING, STIFTELSE and BARNEHAGE, catch
                    ' compound words that the spaced tests miss. "Nordre Sanitetsforening" matches
                    ' neither " FORENING" nor "FORENING ", but it ends in FORENING, so it gets
                    ' 69015.
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "FORLAG ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " FORLAG") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "FORENING ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " FORENING") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf Right(UCase(sName), 8) = "FORENING" Then
                    sTmpCustomerNo = "69015"

                    ' 07.02.2020 added stiftelse
                ElseIf InStr(UCase(sName), "STIFTELSE ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " STIFTELSE") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf Right(UCase(sName), 9) = "STIFTELSE" Then
                    sTmpCustomerNo = "69015"

                    ' Other organisations
                ElseIf InStr(UCase(sName), "FAGFORENING ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " FAGFORENING") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "BARNEHAGE ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " BARNEHAGE") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf Right(UCase(sName), 9) = "BARNEHAGE" Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "ROTARY ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " ROTARY") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), "EFTF ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " EFTF") > 0 Then
                    sTmpCustomerNo = "69015"

                    ' 06.02.13 added;
                ElseIf InStr(UCase(sName), "IDRETTSLAG ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " IDRETTSLAG") > 0 Then
                    sTmpCustomerNo = "69015"

                    ' 26.02.2021 added works council;
                ElseIf InStr(UCase(sName), "ANSATTE ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " ANSATTE") > 0 Then
                    sTmpCustomerNo = "69015"

                    ' 16.10.2021 added city districts;
                ElseIf InStr(UCase(sName), "BYDEL ") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf InStr(UCase(sName), " BYDEL") > 0 Then
                    sTmpCustomerNo = "69015"

                ElseIf Not EmptyString(sAsInName) Then 'If company type in name, it is a company
                    ' The company marker is looked at only after every keyword test. "OSLO SKOLE
                    ' AS", stripped to "OSLO SKOLE", is therefore filed as a school (69017) rather
                    ' than as a company.
                    sTmpCustomerNo = "69015"

                    ' From 02.01.2019 Treat unnamed individuals separate;
                ElseIf UCase(sName) = "NN" Then
                    ' Only a name that is exactly NN or N N becomes 69018; NN inside a longer name
                    ' does not.
                    sTmpCustomerNo = "69018"

                ElseIf UCase(sName) = "N N" Then
                    sTmpCustomerNo = "69018"

                End If
            End If

            ' For companies, sName arrives upper-cased from the marker stripping, so each word is
            ' rebuilt as a capital letter followed by lower case.
            If Len(sAsInName) > 0 Then
                ' Companies keep the order of the words, and get the company type at the end
                aArr = Split(Trim(sName), " ")
                sName = vbNullString
                For lCounter = 0 To UBound(aArr)
                    ' Each word gets an upper-case first letter and lower case for the rest. The
                    ' hyphen and slash steps then raise the letter after the first - or / only. So
                    ' "sør-vest" becomes "Sør-Vest" and "c/o" becomes "C/O", while a second hyphen
                    ' in the same word is followed by lower case.
                    aArr(lCounter) = UCase(Left(aArr(lCounter), 1)) & LCase(Mid(aArr(lCounter), 2))
                    If InStr(aArr(lCounter), "-") > 0 Then
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "-")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 2))
                    End If
                    If InStr(aArr(lCounter), "/") > 0 Then
                        ' added 10.03.2017. If name starts with / dont reduce following letters to lowercase
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "/")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 2))
                    End If
                    sName = sName & aArr(lCounter) & " "
                Next
                ' The trailing space of the last word is trimmed, so one space precedes the type:
                ' "BYGG OG ANLEGG AS" becomes "Bygg Og Anlegg AS", which is then cut or padded to
                ' exactly 40. The Jr./Sen suffix is not added for companies.
                sName = Left(PadRight(Trim(sName) & " " & sAsInName, 40, " "), 40)
            Else
                'code for eliminating ref from donor name
                If InStr(sName, ",") > 0 Then
                    ' Added 26.09.2017
                    ' Make sure that sName do not contain zip. If so, remove from comma
                    ' and forward;
                    ' Or if part of sName is already in sAdr1 or sAdr2, remove from comma
                    If Len(sZip) > 0 AndAlso InStr(sName, sZip) > 0 Then
                        ' If the zip code appears anywhere in the name, everything from the first
                        ' comma on is dropped. With sZip 0150, "Ola Nordmann, 0150 Oslo" becomes
                        ' "Ola Nordmann", which the reordering below then turns into "Nordmann
                        ' Ola".
                        sName = Left(sName, InStr(sName, ",") - 1)
                    ElseIf InStr(UCase(sAdr1), UCase(Trim(Mid(sName, InStr(sName, ",") + 1)))) > 0 _
                        Or InStr(UCase(sAdr2), UCase(Trim(Mid(sName, InStr(sName, ",") + 1)))) > 0 Then
                        ' The same cut is made when the trimmed text after the first comma occurs
                        ' in either address line, ignoring case. With sAdr1 "Storgata 1", "Ola
                        ' Nordmann, storgata 1" is cut to "Ola Nordmann".
                        sName = Left(sName, InStr(sName, ",") - 1)
                    End If
                End If

                ' A comma still present here is read as "surname, first name". For classes other
                ' than 69016 and 69017, the commas are removed and the words are capitalised in
                ' their given order, without the reordering used below, so "NORDMANN, OLA" becomes
                ' "Nordmann Ola". Classes 69016 and 69017 keep the name as written, comma
                ' included.
                If InStr(sName, ",") > 0 Then
                    ' Names as SMITH, Oliver, shall be converted to
                    ' Smith Oliver
                    'And if claim = institution numbers, should not be converted
                    If sTmpCustomerNo <> "69016" And sTmpCustomerNo <> "69017" Then
                        sName = Replace(sName, ",", vbNullString)
                        aArr = Split(Trim(sName), " ")
                        sName = vbNullString
                        For lCounter = 0 To UBound(aArr)
                            aArr(lCounter) = UCase(Left(aArr(lCounter), 1)) & LCase(Mid(aArr(lCounter), 2))
                            If InStr(aArr(lCounter), "-") > 0 Then
                                aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "-")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 2))
                            End If
                            If InStr(aArr(lCounter), "/") > 0 Then
                                ' added 10.03.2017. If name starts with / dont reduce following letters to lowercase
                                aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "/")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 2))
                            End If
                            sName = sName & aArr(lCounter) & " "
                        Next
                    End If

                Else
                    ' 09.07.2007 Changes made to avoid company names
                    If sTmpCustomerNo <> "69015" And sTmpCustomerNo <> "69016" And sTmpCustomerNo <> "69017" Then

                        ' Only 69015, 69016, 69017 and 69018 survive this branch. Any other
                        ' value becomes 69014 here.
                        If sTmpCustomerNo <> "69018" Then
                            sTmpCustomerNo = "69014"
                        End If
                        ' Dots and commas are removed before splitting, so an initial such as "J."
                        ' becomes "J". "Ola J. Nordmann" ends up as "Nordmann Ola J".
                        sName = Replace(Replace(sName, ".", vbNullString), ",", vbNullString)
                        aArr = Split(Trim(sName), " ")
                        For lCounter = 0 To UBound(aArr)
                            aArr(lCounter) = UCase(Left(aArr(lCounter), 1)) & LCase(Mid(aArr(lCounter), 2))
                            If InStr(aArr(lCounter), "-") > 0 Then
                                aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "-")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 2))
                            End If
                            If InStr(aArr(lCounter), "/") > 0 Then
                                ' added 10.03.2017 If name starts with / dont reduce following letters to lowercase
                                aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "/")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 2))
                            End If
                        Next
                        ' The last word is moved to the front as the surname, so "Kari Berit
                        ' Nordmann" becomes "Nordmann Kari Berit". Names of five or more words
                        ' keep only the last word and the first three: "Ola Per Jon Nils Nordmann"
                        ' becomes "Nordmann Ola Per Jon".
                        Select Case UBound(aArr)
                            Case -1 ' empty name
                                ' With no words left, BRISAVEL files the payer as NN under 69018
                                ' whatever the pay code. Any other mode that reaches this branch
                                ' gets Ukjent, which makes the function return vbNullString
                                ' further down.
                                If sSpecial = "TELNOFEN" Or sSpecial = "KN" Then
                                    If sPayCode = "602" Then
                                        ' this is the manual case
                                        sName = "MANUELL"
                                    Else
                                        sName = "NN"
                                    End If
                                ElseIf sSpecial = "BRISAVEL" Then
                                    sTmpCustomerNo = "69018"
                                    sName = "NN"
                                    If sPayCode = "602" Then
                                        ' this is the manual case
                                        sName = "NN"
                                    End If
                                Else
                                    ' No name available
                                    sName = "Ukjent"
                                End If
                            Case 0
                                sName = aArr(0)
                            Case 1
                                sName = aArr(1) & " " & aArr(0)
                            Case 2
                                sName = aArr(2) & " " & aArr(0) & " " & aArr(1)
                            Case 3
                                sName = aArr(3) & " " & aArr(0) & " " & aArr(1) & " " & aArr(2)
                            Case Else
                                'assume that lastname is the last word
                                sName = aArr(UBound(aArr)) & " " & aArr(0) & " " & aArr(1) & " " & aArr(2)
                        End Select
                    End If
                End If

                ' if name is not "Ukjent"
                'Add endings as Jr.
                If sName <> "Ukjent" Then
                    ' The suffix follows a single space. When there is no suffix this leaves a
                    ' trailing space, which the padding absorbs. The name is cut to 40 before
                    ' padding, so the field is 40 characters wide, positions 9 to 48 of the
                    ' default layout.
                    sName = sName & " " & sTempFirstName
                    sName = PadRight(Left(sName, 40), 40, " ")
                End If
            End If

            ' Change 23.08.06: Exchange the "Stort Ø" to small ø:
            If InStr(UCase(sName), Chr(162)) > 0 Then
                ' This runs after the name is finished, and swapping one character for one
                ' character keeps the name's 40-character width.
                sName = Replace(sName, Chr(162), "ø")
            End If
            If InStr(UCase(sAdr1), Chr(162)) > 0 Then
                sAdr1 = Replace(sAdr1, Chr(162), "ø")
            End If
            If InStr(UCase(sAdr2), Chr(162)) > 0 Then
                sAdr2 = Replace(sAdr2, Chr(162), "ø")
            End If
            ' Exchange Stor Å
            If InStr(UCase(sName), Chr(187)) > 0 Then
                sName = Replace(sName, Chr(187), "Å")
            End If
            If InStr(UCase(sAdr1), Chr(187)) > 0 Then
                sAdr1 = Replace(sAdr1, Chr(187), "Å")
            End If
            If InStr(UCase(sAdr2), Chr(187)) > 0 Then
                sAdr2 = Replace(sAdr2, Chr(187), "Å")
            End If
            ' end change 23.08.06
        End If

        ' The invoice-based layout. sName is used as passed in, and here only the address lines
        ' get word capitalisation. When the invoice is matched on a GL account, the inner block is
        ' skipped and no value is assigned, so the function returns its default Nothing.
        If sSpecial = "TELNOFEN" Or sSpecial = "KN" Or sSpecial = "NORSK_FENRATIA" Then
            bReturn = False
            If sSpecial = "NORSK_FENRATIA" Then
                sDummy = ""
            Else
                sDummy = sFreetext
            End If

            ' Each freetext with a Qualifier above 3 is put in front of the text already
            ' collected, so the last one found comes first. Texts A and then B, with sFreetext F,
            ' give "B A F".
            For Each oFreetext In oInvoice.Freetexts
                If oFreetext.Qualifier > 3 Then
                    ' "Real" freetext
                    sDummy = RTrim(oFreetext.Text) & " " & sDummy
                End If
            Next
            If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                ' The invoice's customer number is written only when it is non-empty and differs
                ' from sNoMatchAccount, compared after trimming and ignoring case. Otherwise 8
                ' blanks fill the field.
                If UCase(Trim(oInvoice.CustomerNo)) = UCase(Trim(sNoMatchAccount)) Then
                    bCheckAddress = False
                Else
                    If EmptyString(oInvoice.CustomerNo) Then
                        bCheckAddress = False
                    Else
                        bCheckAddress = True
                    End If
                End If
                If bCheckAddress Then
                    sTmp = PadLeft(oInvoice.CustomerNo, 8, " ")
                Else
                    ' 06.04.06: If CustomerNo is blanked out, then insert 8 blanks instead !
                    sTmp = Space(8)
                End If
                sTmp = sTmp & PadRight(sName, 40, " ")

                ' Address
                If InStr(sAdr1, ".") > 0 Then
                    ' Dots and commas are turned into spaces only when the line contains a dot; a
                    ' line with commas but no dot keeps its commas. "storgt. 12,b" becomes "storgt
                    ' 12 b" and, after capitalisation, "Storgt 12 B", padded or cut to 30.
                    sAdr1 = Replace(Replace(sAdr1, ".", " "), ",", " ")
                    ' Remove double spaces, or else the split won't work
                    sAdr1 = Replace(sAdr1, "  ", " ")
                End If
                aArr = Split(Trim(sAdr1), " ")
                sAdr1 = vbNullString
                For lCounter = 0 To UBound(aArr)
                    aArr(lCounter) = UCase(Left(aArr(lCounter), 1)) & LCase(Mid(aArr(lCounter), 2))
                    If InStr(aArr(lCounter), "-") > 0 Then
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "-")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 2))
                    End If
                    If InStr(aArr(lCounter), "/") > 0 Then
                        ' added 10.03.2017. If name starts with / dont reduce following letters to lowercase
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "/")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 2))
                    End If
                    sAdr1 = sAdr1 & aArr(lCounter) & " "
                Next
                sTmp = sTmp & Left(PadRight(sAdr1, 30, " "), 30)

                If InStr(sAdr2, ".") > 0 Then
                    sAdr2 = Replace(Replace(sAdr2, ".", " "), ",", " ")
                    ' Remove double spaces, or else the split won't work
                    sAdr2 = Replace(sAdr2, "  ", " ")
                End If
                aArr = Split(Trim(sAdr2), " ")
                sAdr2 = vbNullString
                For lCounter = 0 To UBound(aArr)
                    aArr(lCounter) = UCase(Left(aArr(lCounter), 1)) & LCase(Mid(aArr(lCounter), 2))
                    If InStr(aArr(lCounter), "-") > 0 Then
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "-")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 2))
                    End If
                    If InStr(aArr(lCounter), "/") > 0 Then
                        ' added 10.03.2017. If name starts with / dont reduce following letters to lowercase
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "/")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 2))
                    End If
                    sAdr2 = sAdr2 & aArr(lCounter) & " "
                Next
                sTmp = sTmp & Left(PadRight(sAdr2, 30, " "), 30)

                ' Bank and Postoffice:
                sTmp = sTmp & Space(30)

                ' The zip is padded on the left with zeros and cut to 4 characters, so a zip of
                ' 150 becomes 0150.
                sTmp = sTmp & Left(PadLeft(sZip, 4, "0"), 4)

                ' One flag character. A NORSK_FENRATIA payment writes K or M only when ExtraD1 is
                ' P and ExtraD2 is K or M; every other case writes I.
                If sSpecial = "NORSK_FENRATIA" Then
                    'ExtraD1 = "P" on the first half of the split.
                    'ExtraD2 contains "K" or "M", depending on the INPUT we have got.
                    If oPayment.ExtraD1 = "P" Then
                        If oPayment.ExtraD2 = "K" Then
                            sTmp = sTmp & "K"
                        ElseIf oPayment.ExtraD2 = "M" Then
                            sTmp = sTmp & "M"
                        Else
                            sTmp = sTmp & "I"
                        End If
                    Else
                        sTmp = sTmp & "I"
                    End If
                Else
                    sTmp = sTmp & "I"
                End If

                ' 27.06.2023 added update the name
                If sSpecial = "NORSK_FENRATIA" And oPayment.ExtraD3 = "UPDATENAME" Then
                    ' A second flag: J requests a name update and is written only for
                    ' NORSK_FENRATIA with ExtraD3 set to UPDATENAME.
                    sTmp = sTmp & "J"
                Else
                    sTmp = sTmp & " " 'Blank
                End If

                ' 25.06.2012 - new code introduced for unmatched accounts
                If sSpecial = "NORSK_FENRATIA" And Not oInvoice.MATCH_Matched Then
                    ' This changes the caller's invoice object, not just the record. The cleared
                    ' number makes the field below fall back to 610009, and the invoice still has
                    ' the empty number after the call.
                    oInvoice.InvoiceNo = ""
                End If

                ' 06.04.2023 - added check for ISWAP
                If (sSpecial = "TELNOFEN" Or sSpecial = "KN") And oInvoice.MyField = "ISWAP" Then
                    ' ISWAP invoices for TELNOFEN and KN write MATCH_ID, right-aligned in 8
                    ' characters, in place of the invoice number. For TELNOFEN the text field
                    ' further down then carries the invoice number.
                    sTmp = sTmp & PadLeft(oInvoice.MATCH_ID, 8, " ")
                Else
                    'InvoiceNo
                    If Not EmptyString(oInvoice.InvoiceNo) Then
                        sTmp = sTmp & PadLeft(oInvoice.InvoiceNo, 8, " ")
                    Else
                        ' With no invoice number, each mode writes its own fixed fallback, always
                        ' 8 characters wide.
                        If sSpecial = "TELNOFEN" Then
                            sTmp = sTmp & "     999"
                        ElseIf sSpecial = "NORSK_FENRATIA" Then
                            sTmp = sTmp & "  610009"
                        Else
                            sTmp = sTmp & "   99999"
                        End If
                    End If
                End If

                If Not EmptyString(oInvoice.MyField) Then
                    ' Only the first character of MyField is written.
                    sTmp = sTmp & Left(oInvoice.MyField, 1)
                Else
                    ' Shouldn't occur
                    sTmp = sTmp & "M"
                End If

                ' Amount
                sTekst = Trim(Str(oInvoice.MON_InvoiceAmount))

                ' Str puts a leading space before a non-negative number, which Trim removes. The
                ' last two characters become the decimals. 12345 is written as "      123" plus
                ' "45"; 7 as "        0" plus "07"; 50 as "        0" plus "50". In each case the
                ' field is 11 characters.
                If Len(sTekst) > 2 Then
                    sTmp = sTmp & PadLeft(Left(sTekst, Len(sTekst) - 2), 9, " ")
                    sTmp = sTmp & Right(sTekst, 2)
                ElseIf Len(sTekst) = 1 Then
                    sTmp = sTmp & PadLeft("0", 9, " ")
                    sTmp = sTmp & "0" & sTekst
                ElseIf Len(sTekst) = 2 Then
                    sTmp = sTmp & PadLeft("0", 9, " ")
                    sTmp = sTmp & sTekst
                Else
                    bReturn = True
                End If

                ' Transaction type
                sTmp = sTmp & "B"
                ' After the credit code B comes one character from ExtraD1, or P when ExtraD1 is
                ' empty.
                If EmptyString(oPayment.ExtraD1) Then
                    sTmp = sTmp & "P"
                Else
                    ' Taken from diskette
                    sTmp = sTmp & Left(oPayment.ExtraD1, 1)
                End If

                ' A two-character code. KN always writes blanks. Otherwise ExtraD2 wins when
                ' present: NORSK_FENRATIA right-aligns its trimmed value, and TELNOFEN writes a
                ' blank followed by its first character. Without ExtraD2, an ExtraD1 starting with
                ' A gives " 2" for NORSK_FENRATIA and " 1" for TELNOFEN; anything else gives two
                ' blanks.
                If sSpecial = "KN" Then
                    ' pr. 11.10.2017, we are removing this code
                    sTmp = sTmp & "  "
                Else
                    If Not EmptyString(oPayment.ExtraD2) Then
                        ' Taken from diskette LINE:09
                        If sSpecial = "NORSK_FENRATIA" Then
                            sTmp = sTmp & PadLeft(Trim(oPayment.ExtraD2), 2, " ")
                        Else
                            sTmp = sTmp & " " & Left(oPayment.ExtraD2, 1)
                        End If
                    Else
                        If Left(oPayment.ExtraD1, 1) = "A" Then
                            '09.03.2023
                            If sSpecial = "NORSK_FENRATIA" Then
                                sTmp = sTmp & " 2"
                            Else
                                sTmp = sTmp & " 1"
                            End If
                        Else
                            sTmp = sTmp & "  "
                        End If

                    End If
                End If

                ' Use the payment date if possible, otherwise today
                If dDate > Date.FromOADate(Now.ToOADate - 1000) Then
                    ' OLE automation dates count in days, so the cutoff is exactly 1000 days
                    ' before now. A payment date older than that, or an unset Date, is replaced by
                    ' today. It is written as dd.MM.yyyy, 10 characters.
                    sTmp = sTmp & Format(dDate, "dd.MM.yyyy")
                Else
                    sTmp = sTmp & Format(Now, "dd.MM.yyyy")
                End If

                ' REF
                If oPayment.PayCode = "649" Then
                    ' The check reads the payment's own PayCode, not the sPayCode argument.
                    sTmp = sTmp & PadRight(oPayment.REF_Own, 15, " ")
                Else
                    sTmp = sTmp & Space(15)
                End If

                ' Text:
                sTmp = sTmp & Space(40)

                ' Our ref/archive ref
                sTmp = sTmp & PadRight(sArchiveRef, 13, " ")

                ' GLAccount
                sTmp = sTmp & PadRight(sGLAccount, 9, " ")

                ' From account
                ' 03.12.2015 - encrypt
                If sSpecial = "KN" Or sSpecial = "NORSK_FENRATIA" Then
                    ' For KN and NORSK_FENRATIA the account goes through BBEncrypt before padding,
                    ' so this field holds its output, not the plain account.
                    sTmp = sTmp & PadRight(BBEncrypt(sFromAccount, 95, False), 11, " ")
                Else
                    ' TELNOFEN writes the from-account exactly as given.
                    sTmp = sTmp & PadRight(sFromAccount, 11, " ")
                End If

                ' 19.04.2023 - For Teller, use the first freetext
                If sSpecial = "KN" And oPayment.ExtraD3 = "Teller" Then
                    ' For a KN Teller payment the collected freetext is replaced by the trimmed
                    ' first freetext. That text skips the | to 1 and quote handling below; its |
                    ' characters become spaces in the next step instead.
                    If oInvoice.Freetexts.Count > 0 Then
                        sDummy = Trim(oInvoice.Freetexts.Item(1).Text)
                    End If
                Else
                    ' For Eurowin, need to change | to 1
                    sDummy = Replace(Replace(sDummy, "|", "1"), """", vbNullString)
                End If

                ' 06.04.2023
                If sSpecial = "TELNOFEN" And oInvoice.MyField = "ISWAP" Then
                    ' For TELNOFEN ISWAP invoices the text field carries "ORDR" plus the invoice
                    ' number instead of freetext.
                    sTmp = sTmp & PadRight("ORDR" & oInvoice.InvoiceNo, 80, " ")
                Else
                    ' CR and LF are removed first. The text is then cut to 80, any remaining | is
                    ' turned into a space, and the result is padded to 80.
                    sTmp = sTmp & PadRight(Replace(Left(Replace(Replace(sDummy, vbCr, vbNullString), vbLf, vbNullString), 80), "|", " "), 80, " ")
                End If

                ' Reference to account owner
                sTmp = sTmp & PadRight(sRef1, 30, " ")

                ' Reference to account owner Arkivref
                sTmp = sTmp & PadRight(sRef2, 30, " ")

                ' Only KN and NORSK_FENRATIA get these 23 extra characters; TELNOFEN records end
                ' without them. An all-zero organisation number is written as blanks.
                If sSpecial = "KN" Then
                    ' Additional information
                    ' I-account and receiving organisation number
                    sTmp = sTmp & Space(1)
                    ' I_Account follows one blank.
                    sTmp = sTmp & PadRight(oPayment.I_Account, 11, " ")
                    If oPayment.e_OrgNo = "00000000000" Then
                        sTmp = sTmp & Space(11)
                    Else
                        sTmp = sTmp & PadRight(oPayment.e_OrgNo, 11, " ")
                    End If
                ElseIf sSpecial = "NORSK_FENRATIA" Then
                    sTmp = sTmp & Space(1)
                    sTmp = sTmp & Space(11)
                    If oPayment.e_OrgNo = "00000000000" Or EmptyString(oPayment.e_OrgNo) Then
                        sTmp = sTmp & Space(11)
                    Else
                        sTmp = sTmp & PadRight(oPayment.e_OrgNo, 11, " ")
                    End If
                End If

                ' for id type:
                sTmp = sTmp & Space(10) & "0" ' Spaces and '0' (Egen referanse)
                sTmp = sTmp & " "

                ' When every value fits its width, a TELNOFEN record comes to 418 characters and a
                ' KN or NORSK_FENRATIA record to 441.
                If bReturn Then
                    WriteLHLTransaction = vbNullString
                Else
                    WriteLHLTransaction = sTmp
                End If

            End If

        Else

            ' The default layout. The name is already exactly 40 characters, so the fields below
            ' start at fixed positions. When every value fits, BRISAVEL records are 147 characters
            ' and other modes 159, because only BRISAVEL leaves out the 12-character archive
            ' reference.
            If sName <> "Ukjent" Then

                ' LINE 01 and 02
                ' --------------
                ' Blanks: 1 - 8
                'sName: Pos 9 - 48
                sTmp = Space(8)
                sTmp = sTmp & sName

                ' LINE 03
                ' -------
                ' Blanks: 1 - 8
                ' sAdr1: Pos 9 - 38
                ' Remove dots
                If InStr(sAdr1, ".") > 0 Then
                    sAdr1 = Replace(Replace(sAdr1, ".", " "), ",", " ")
                    ' Remove double spaces, or else the split won't work
                    sAdr1 = Replace(sAdr1, "  ", " ")
                End If

                ' Same address cleanup and capitalisation as in the invoice-based layout, with
                ' each line cut or padded to 30.
                aArr = Split(Trim(sAdr1), " ")
                sAdr1 = vbNullString
                For lCounter = 0 To UBound(aArr)
                    aArr(lCounter) = UCase(Left(aArr(lCounter), 1)) & LCase(Mid(aArr(lCounter), 2))
                    If InStr(aArr(lCounter), "-") > 0 Then
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "-")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 2))
                    End If
                    If InStr(aArr(lCounter), "/") > 0 Then
                        ' added 10.03.2017. If name starts with / dont reduce following letters to lowercase
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "/")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 2))
                    End If
                    sAdr1 = sAdr1 & aArr(lCounter) & " "
                Next
                sTmp = sTmp & Left(PadRight(sAdr1, 30, " "), 30)

                ' LINE 04
                ' --------
                ' Blanks: 1 - 8
                ' sAdr2: Pos 9 - 38
                ' Remove dots
                If InStr(sAdr2, ".") > 0 Then
                    sAdr2 = Replace(Replace(sAdr2, ".", " "), ",", " ")
                    ' Remove double spaces, or else the split won't work
                    sAdr2 = Replace(sAdr2, "  ", " ")
                End If
                aArr = Split(Trim(sAdr2), " ")
                sAdr2 = vbNullString
                For lCounter = 0 To UBound(aArr)
                    aArr(lCounter) = UCase(Left(aArr(lCounter), 1)) & LCase(Mid(aArr(lCounter), 2))
                    If InStr(aArr(lCounter), "-") > 0 Then
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "-")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "-") + 2))
                    End If
                    If InStr(aArr(lCounter), "/") > 0 Then
                        ' added 10.03.2017. If name starts with / dont reduce following letters to lowercase
                        aArr(lCounter) = Left(aArr(lCounter), InStr(aArr(lCounter), "/")) & UCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 1, 1)) & LCase(Mid(aArr(lCounter), InStr(aArr(lCounter), "/") + 2))
                    End If
                    sAdr2 = sAdr2 & aArr(lCounter) & " "
                Next
                sTmp = sTmp & Left(PadRight(sAdr2, 30, " "), 30)

                ' LINE 05
                ' --------
                ' Zip code
                sTmp = sTmp & Left(PadLeft(sZip, 4, "0"), 4)

                sTmp = sTmp & "I"
                'Blank(s)
                sTmp = sTmp & " "

                ' LINE 06
                ' --------
                ' Customer number
                If sSpecial = "BRISAVEL" Then

                    ' Payments to this one receiving account use a parallel customer-number
                    ' series, where each 6901x class maps to its 6001x counterpart. A school,
                    ' 69017, becomes 60015. Any other account keeps the 6901x number.
                    If sToAccount = "16024026535" Then
                        'Inst: 69014, lag/foreninger: 69015, menigheter: 69016
                        Select Case sTmpCustomerNo
                            Case "69014"
                                sTmpCustomerNo = "60012"
                            Case "69015"
                                sTmpCustomerNo = "60013"
                            Case "69016"
                                sTmpCustomerNo = "60014"
                            Case "69017" ' skole...
                                sTmpCustomerNo = "60015"
                            Case "69018" ' NN
                                sTmpCustomerNo = "60016"
                        End Select
                    End If
                    sTmp = sTmp & PadRight(sTmpCustomerNo, 8, " ")

                Else
                    ' Other modes leave the customer-number field blank.
                    sTmp = sTmp & Space(8)
                End If

                ' After 5 blanks, nAmount is divided by 100 and formatted with two decimals, so
                ' 12345 gives 123.45, with the decimal separator taken from the current culture.
                ' The value is right-aligned in 10 characters, and Right keeps only the last 10,
                ' so a wider value loses its leading digits.
                sTmp = sTmp & Space(5)

                ' Amount
                sTmp = sTmp & Right(PadLeft(Format(nAmount / 100, "###0.00"), 10, " "), 10)

                ' Transaction code, B = Credit
                sTmp = sTmp & "B"

                ' LINE 07
                ' -------
                ' date of payment, today if older
                If dDate > Date.FromOADate(Now.ToOADate - 1000) Then
                    ' Same 1000-day cutoff as the invoice-based layout, but written as dd MM yy (8
                    ' characters) and followed by one blank.
                    sTmp = sTmp & Format(dDate, "dd MM yy")
                Else
                    sTmp = sTmp & Format(Now, "dd MM yy")
                End If
                sTmp = sTmp & " "

                ' Our ref/arkivref
                If sSpecial <> "BRISAVEL" Then
                    ' BRISAVEL records have no archive reference field.
                    sTmp = sTmp & PadRight(sArchiveRef, 12, " ")
                End If

                ' LINE 08
                ' -------
                If sSpecial = "TELNOFEN" Then

                    sTmp = sTmp & PadRight(sFromAccount, 35, " ")

                    sTmp = sTmp & PadRight(sToAccount, 11, " ")

                    sTmp = sTmp & PadRight(sRef1, 30, " ")

                    sTmp = sTmp & PadRight(sRef2, 30, " ")

                    ' Credit type
                    If Len(sAsInName) > 0 Then
                        ' A company marker found during cleanup makes the credit type B; otherwise
                        ' it is P.
                        sTmp = sTmp & "B"
                    Else
                        sTmp = sTmp & "P"
                    End If

                    ' Bank information to account owner
                    sTmp = sTmp & PadRight(Left(sFreetext, 250), 250, " ")

                End If
                WriteLHLTransaction = sTmp

            Else

                WriteLHLTransaction = vbNullString

            End If
        End If

    End Function

End Module
