' Translates a payment or transaction code from one of many bank file formats into a common
' three-character pay code. It picks a lookup table by the format name in sFormat, then looks up
' the incoming code in that table. The single function bbSetPayCode does all the work: some tables
' fall back to a default code, some leave the result empty, and the DTAUS and ShipNet tables raise
' error 10025 on an unknown code. The ISO20022 branch reads up to three code levels (sInCode,
' sInCode2, sInCode3) and splits on bCredits. It also consults the country and bank, and writes a
' detail type back into the caller's sType. Only local variables are used, so calls do not depend
' on each other or on their order.
Option Strict Off
Option Explicit On

Imports System.Math
Imports valdeNia.BabelFiles
Imports valdeNia.File

Partial Module bb_utils

    ''' <summary>
    ''' Returns the mapped pay code, or an empty string when neither the format nor the code is
    ''' covered and no default applies. sType is read by TELEPAY, ErhvervsGiro and UNITELPC to
    ''' choose a default, but it is assigned only inside the ISO20022 branch. The caller should
    ''' therefore pass a variable it expects to see changed there. The other ByRef arguments are
    ''' only read. bCredits, sInCode2, sInCode3, eCountryName, sMessageType and eBank are used only
    ''' by the ISO20022 branch.
    ''' </summary>
    Public Function bbSetPayCode(ByRef sInCode As String, ByRef sType As String, ByRef sFormat As String, Optional ByVal bCredits As Boolean = True, Optional ByRef sInCode2 As String = "", Optional ByRef sInCode3 As String = "", Optional ByRef eCountryName As CountryName = 0, Optional ByVal sMessageType As String = "", Optional ByVal eBank As Bank = 0) As String
        ' Added eCountrname-part for AutoMatching 29.10.2019
        Dim sPayCode As String = ""

        ' The format is compared against the literal names below. A format not named here falls to
        ' the last Case Else, which passes through only 180 and 190.
        Select Case sFormat

            ' The three TELEPAY variants share one table, and several incoming codes give the same
            ' result. For example, 036 and 609 both give 105, and 157 and 607 both give 201.
            Case "TELEPAY", "TELEPAY2", "TELEPAY+"
                Select Case sInCode
                    Case "030" ' KID
                        sPayCode = "101"
                    Case "033"
                        sPayCode = "102"
                    Case "034"
                        sPayCode = "103"
                    Case "035"
                        sPayCode = "104"
                    Case "036", "609"
                        sPayCode = "105"
                    Case "037" ' Due to error from a customer Nov 2016. They sent 037 instead of 137 for OCR
                        sPayCode = "106"
                    Case "150", "602"
                        sPayCode = "150"
                    Case "600"
                        sPayCode = "250"
                    Case "603"
                        sPayCode = "160"
                    Case "608"
                        sPayCode = "108"
                    Case "630"
                        sPayCode = "130"
                    Case "157", "607"
                        sPayCode = "201"
                    Case "160"
                        sPayCode = "202"
                    Case "165", "604"
                        sPayCode = "203"
                    Case "166", "605"
                        sPayCode = "204"
                    Case "167", "606"
                        sPayCode = "205"
                    Case "621"
                        sPayCode = "221"
                    Case "622"
                        sPayCode = "222"
                    Case "601"
                        sPayCode = "301"
                    ' Any unlisted code falls back on the transaction type. M or L gives 165, and
                    ' any other value, including an empty sType, gives 150. For example, sInCode
                    ' 999 with sType L yields 165.
                    Case Else
                        If sType = "M" Or sType = "L" Then
                            sPayCode = "165"     ' KODP
                        Else
                            sPayCode = "150" ' Giro
                        End If
                End Select

            ' Reads two-digit codes. Code 66 and every unlisted code map to 150, so this table
            ' never returns an empty string.
            Case "DIRREM"
                Select Case sInCode
                    Case "01"
                        sPayCode = "203"
                    Case "02"
                        sPayCode = "250"
                    Case "03"
                        sPayCode = "150"
                    Case "04"
                        sPayCode = "160"
                    Case "65"
                        sPayCode = "201"
                    Case "62"
                        sPayCode = "205"
                    Case "12"
                        sPayCode = "301"
                    Case "16"
                        sPayCode = "302"
                    Case "17"
                        sPayCode = "303"
                    Case "39"
                        sPayCode = "401"
                    Case "66"
                        sPayCode = "150"
                    Case Else
                        sPayCode = "150"
                End Select

            ' Only 02 and 03 are mapped. With no Case Else, any other code returns an empty
            ' string, which the caller has to handle.
            Case "Autogiro", "AutogiroEngangs"
                Select Case sInCode
                    Case "02"
                        sPayCode = "611"
                    Case "03"
                        sPayCode = "612"
                End Select

            ' Codes 10 to 17 map to 510 to 517 by putting a 5 in front of the pair. Anything else,
            ' including an empty code, defaults to 510.
            Case "OCR"
                Select Case sInCode
                    Case "10"
                        sPayCode = "510"
                    Case "11"
                        sPayCode = "511"
                    Case "12"
                        sPayCode = "512"
                    Case "13"
                        sPayCode = "513"
                    Case "14"
                        sPayCode = "514"
                    Case "15"
                        sPayCode = "515"
                    Case "16"
                        sPayCode = "516"
                    Case "17"
                        sPayCode = "517"
                    Case Else
                        sPayCode = "510"
                End Select

            ' The single-digit codes 0, 1 and 2 become 530, 531 and 532, and every other value
            ' becomes 530.
            Case "OCR_FBO", "AVTALEGIRO_FBO"
                Select Case sInCode
                    Case "0"
                        sPayCode = "530"
                    Case "1"
                        sPayCode = "531"
                    Case "2"
                        sPayCode = "532"
                    Case Else
                        sPayCode = "530"
                End Select

            Case "ErhvervsGiro"
                ' vb er på dette tidspunktet restruktureret, så vi får inn sInCode alene , uten sInCode2 og 3 i matteriksfeltene
                Select Case sInCode
                    ' Both 410 and 411 map to 150. Unlisted codes fall back to 200 for type M or L
                    ' and to 100 for any other type.
                    Case "410"
                        sPayCode = "150"
                    Case "411"
                        sPayCode = "150"
                    Case "600"
                        sPayCode = "206"
                    Case "605"
                        sPayCode = "203"
                    Case "630"
                        sPayCode = "160"
                    Case "910"
                        sPayCode = "301"
                    Case Else
                        If sType = "M" Or sType = "L" Then
                            sPayCode = "200"     ' Best guess
                        Else
                            sPayCode = "100" ' Best guess
                        End If
                End Select

            ' Numeric and three-letter codes share one table. For example, 232 and DDT both give
            ' 611, and 233, IBB, UBB and AAW all give 601. Unlisted codes also give 601, so the
            ' result alone cannot tell an unknown CREMUL code from those four.
            Case "CREMUL"
                Select Case sInCode
                    Case "230", "YT8", "AAE"
                        sPayCode = "510"
                    Case "231"
                        sPayCode = "518"
                    Case "DDT", "232"
                        sPayCode = "611"
                    Case "IBB", "UBB", "233", "AAW"
                        sPayCode = "601"
                    Case "AAH", "234"
                        sPayCode = "602"
                    Case "240"
                        sPayCode = "629"
                    Case "ADV"
                        sPayCode = "604"
                    Case "BGI"
                        sPayCode = "605"
                    Case "BKD"
                        sPayCode = "606"
                    Case "BKT"
                        sPayCode = "603"
                    Case "CAS"
                        sPayCode = "607"
                    Case "CHI"
                        sPayCode = "608"
                    Case "CHN", "26"
                        sPayCode = "609"
                    Case "COC"
                        sPayCode = "610"
                    Case "CPP"
                        sPayCode = "630"
                    Case "CUX"
                        sPayCode = "631"
                    Case "DIV"
                        sPayCode = "632"
                    Case "FEX"
                        sPayCode = "633"
                    Case "GDS"
                        sPayCode = "634"
                    Case "GVT"
                        sPayCode = "635"
                    Case "IBK"
                        sPayCode = "519"
                    Case "INS"
                        sPayCode = "636"
                    Case "INT"
                        sPayCode = "637"
                    Case "LIF"
                        sPayCode = "638"
                    Case "LOA"
                        sPayCode = "639"
                    Case "LOR"
                        sPayCode = "640"
                    Case "PEN"
                        sPayCode = "641"
                    Case "REN"
                        sPayCode = "642"
                    Case "SAL"
                        sPayCode = "643"
                    Case "SCV"
                        sPayCode = "644"
                    Case "SSB"
                        sPayCode = "645"
                    Case "TAX"
                        sPayCode = "646"
                    Case "VAT"
                        sPayCode = "647"
                    Case "COM"
                        sPayCode = "648"
                    Case "ZZZ"
                        sPayCode = "600"
                    Case Else
                        sPayCode = "601"
                End Select

            ' Gives the same results as the letter codes of the CREMUL table, minus the letter
            ' codes only CREMUL lists, such as DDT, IBB or BKT. Numeric codes are not listed here
            ' and fall to the default 601.
            Case "PAYMUL", "DEBMUL" ' transrest credits and debets
                Select Case sInCode
                    Case "ADV"
                        sPayCode = "604"
                    Case "CAS"
                        sPayCode = "607"
                    Case "COC"
                        sPayCode = "610"
                    Case "COM"
                        sPayCode = "648"
                    Case "DIV"
                        sPayCode = "632"
                    Case "FEX"
                        sPayCode = "633"
                    Case "GDS"
                        sPayCode = "634"
                    Case "GVT"
                        sPayCode = "635"
                    Case "INS"
                        sPayCode = "636"
                    Case "INT"
                        sPayCode = "637"
                    Case "LIF"
                        sPayCode = "638"
                    Case "LOA"
                        sPayCode = "639"
                    Case "LOR"
                        sPayCode = "640"
                    Case "PEN"
                        sPayCode = "641"
                    Case "REN"
                        sPayCode = "642"
                    Case "SAL"
                        sPayCode = "643"
                    Case "SCV"
                        sPayCode = "644"
                    Case "SSB"
                        sPayCode = "645"
                    Case "TAX"
                        sPayCode = "646"
                    Case "VAT"
                        sPayCode = "647"
                    Case "ZZZ"
                        sPayCode = "600"
                    Case Else
                        sPayCode = "601"
                End Select

            ' Only the first two characters choose the code. For the prefix 05, the last three
            ' characters choose a sub-code, so 05005 gives 614 and 05015 gives 616.
            Case "DTAUS"
                Dim sTmpCode As String
                ' Left$ returns the whole string when it is shorter than two characters, so a
                ' one-character code is compared as it is.
                sTmpCode = Left$(sInCode, 2)
                Select Case sTmpCode
                    Case "04"
                        sPayCode = "612"
                    Case "05"
                        sTmpCode = Right$(sInCode, 3)
                        Select Case sTmpCode
                            Case "000"
                                sPayCode = "613"
                            Case "005"
                                sPayCode = "614"
                            Case "006"
                                sPayCode = "615"
                            Case "015"
                                sPayCode = "616"
                            Case Else
                                ' Raised for an 05 code whose last three characters are not
                                ' listed, with the full incoming code as the argument. A bare 05
                                ' also ends here, because Right$ of a two-character string returns
                                ' the whole string 05, which matches none of the cases.
                                Err.Raise(10025, "vbBabel", LRS(10025, sInCode)) ' Unknown PAYCODE %1
                        End Select
                    Case "51"
                        sPayCode = "150"
                    Case "53"
                        sPayCode = "203"
                    Case "54"
                        sPayCode = "208"
                    Case "56"
                        sPayCode = "207"
                    Case Else
                        ' Raised for any other prefix, but with only the two-character prefix as
                        ' the argument. An empty sInCode gives an empty prefix and also ends here.
                        Err.Raise(10025, "vbBabel", LRS(10025, Left$(sInCode, 2))) ' Unknown PAYCODE %1
                End Select

            ' Each code is accepted in a short form and in a form with 100 added, so 7 and 107
            ' both give 403. There is no default, and anything else raises error 10025.
            Case "ShipNet"
                Select Case sInCode
                    Case "1", "101"
                        sPayCode = "201"
                    Case "2", "102"
                        sPayCode = "203"
                    Case "3", "103"
                        sPayCode = "205"
                    Case "4", "104"
                        sPayCode = "401"
                    Case "5", "105"
                        sPayCode = "175"
                    Case "6", "106"
                        sPayCode = "402"
                    Case "7", "107"
                        sPayCode = "403"
                    Case "8", "108"
                        sPayCode = "101"
                    Case "9", "109"
                        sPayCode = "105"
                    Case "10", "110"
                        sPayCode = "150"
                    Case "11", "111"
                        sPayCode = "301"
                    Case "12", "112"
                        sPayCode = "160"
                    Case Else
                        Err.Raise(10025, "vbBabel", LRS(10025, sInCode)) ' Unknown PAYCODE %1
                End Select

            ' The first character selects the path. S gives 601, N or F looks at the last three
            ' characters, and any other first character gives 601. For example, NCHK gives 609 and
            ' FINT gives 637, and every path returns a code.
            Case "MT940"
                Select Case Left$(sInCode, 1)
                    Case "S"
                        sPayCode = "601"
                    Case "N", "F"
                        ' Right$ takes the last three characters whatever the length, so NTRF and
                        ' a longer code ending in TRF both map to 601. An unlisted ending also
                        ' gives 601.
                        Select Case Right$(sInCode, 3)
                            Case "TRF"
                                sPayCode = "601"
                            Case "MSC"
                                sPayCode = "601"
                            Case "CHK"
                                sPayCode = "609"
                            Case "CLR", "COL", "ECK", "TCK"
                                sPayCode = "601"
                            Case "INT"
                                sPayCode = "637"
                            Case "CMI"
                                sPayCode = "661"
                            Case "LOC"
                                sPayCode = "629"
                            Case "LBX"
                                sPayCode = "660"
                            Case Else
                                sPayCode = "601"
                        End Select
                    Case Else
                        sPayCode = "601"
                End Select

            ' Unlisted codes default to 200. Codes 60 to 64 and 68 share 205, while 65 to 67 are
            ' not listed and fall to the default.
            Case "PERIODISKABETALNINGAR"
                Select Case sInCode
                    Case "20"
                        sPayCode = "201"
                    Case "19"
                        sPayCode = "202"
                    Case "10"
                        sPayCode = "203"
                    Case "60", "61", "62", "63", "64", "68"
                        sPayCode = "205"
                    Case Else
                        sPayCode = "200"
                End Select

            ' A maps to 203 and B to 105. C, D, E and every other value give 150, so this table
            ' always returns a code.
            Case "LEVERANTORSBETALNINGAR"
                Select Case sInCode
                    Case "A"
                        sPayCode = "203"
                    Case "B"
                        sPayCode = "105"
                    Case "C"
                        sPayCode = "150"
                    Case "D"
                        sPayCode = "150"
                    Case "E"
                        sPayCode = "150"
                    Case Else
                        sPayCode = "150"
                End Select

            ' Reads the same incoming codes as TELEPAY but produces different results; for
            ' example, 150 or 602 gives 102 here instead of 150. Unlisted codes give 099 for type
            ' M or L and 102 otherwise, and 165, 604, 166 and 605 all give 099.
            Case "UNITELPC" ' 27.08.2015
                Select Case sInCode
                    Case "033"
                        sPayCode = "035"
                    Case "034"
                        sPayCode = "161"
                    Case "036", "609"
                        sPayCode = "151"
                    Case "150", "602"
                        sPayCode = "102"
                    Case "157", "607"
                        sPayCode = "103"
                    Case "165", "604"
                        sPayCode = "099"
                    Case "166", "605"
                        sPayCode = "099"
                    Case Else
                        If sType = "M" Or sType = "L" Then
                            sPayCode = "099"     ' KODP
                        Else
                            sPayCode = "102" ' Giro
                        End If
                End Select

            ' First splits on bCredits, then on whether sInCode is the domain code PMNT, compared
            ' after UCase. PMNT entries are resolved by family (sInCode2) and sub-family
            ' (sInCode3), and other domains by sInCode alone. Any path that leaves sPayCode or
            ' sType empty is filled in by the defaults after the two If blocks.
            Case "ISO20022"
                If bCredits Then
                    If UCase(sInCode) = "PMNT" Then
                        Select Case UCase(sInCode2)
                            Case "ICCN" '  IncomingCheque
                                Select Case UCase(sInCode3)
                                    Case "COAT"
                                        sPayCode = "603"
                                        sType = "D"     'No details exist for COAT
                                End Select
                            Case "IDDT" ' Incoming DirectDebit
                                Select Case UCase(sInCode3)
                                    Case "DMCT"
                                        sPayCode = "515"
                                        sType = "D"     'No details exist for DMCT
                                    Case "PMDD"
                                        sPayCode = "515"
                                        sType = "D"     'No details exist for PMDD
                                End Select
                            Case "MCRD" ' Miscellaneous card transactions
                                Select Case UCase(sInCode3)
                                    Case "POSP"
                                        sPayCode = "671"
                                        sType = "D"     'No details exist for POSP
                                End Select
                            Case "RCDT" ' incoming transfer
                                Select Case UCase(sInCode3)
                                    Case "AUTT"
                                        sPayCode = "601"
                                        sType = "D"     'No details exist for AUTT
                                    Case "VCOM"
                                        ' VCOM sets 510 but does not touch sType. The caller's
                                        ' value survives unless it is empty, in which case the
                                        ' default below turns it into D.
                                        sPayCode = "510"
                                    Case "XBCT"
                                        sPayCode = "672"
                                        sType = "I"   'No Domestic amount on XBCT
                                    ' Bank SEB_NO is tested before the country and gives 510
                                    ' whatever eCountryName holds. For Norway the last assignment
                                    ' leaves 601, and any other country gives 675. All three
                                    ' outcomes set type D.
                                    Case "DMCT"
                                        If eBank = Bank.SEB_NO Then
                                            sPayCode = "510"
                                        ElseIf eCountryName = CountryName.Norway Then
                                            sPayCode = "602"
                                            sPayCode = "601"
                                        Else
                                            sPayCode = "675"
                                        End If
                                        sType = "D"
                                    Case "ACDT"
                                        sPayCode = "676"
                                        sType = "M"
                                    Case "ATXN"
                                        ' Sweden and Denmark give type D, with 677 when
                                        ' IsZenmeTro(eBank) is True and 510 otherwise. Every other
                                        ' country gives 677 with type M.
                                        If eCountryName = CountryName.Sweden Or eCountryName = CountryName.Denmark Then
                                            If IsZenmeTro(eBank) Then
                                                sPayCode = "677"
                                            Else
                                                sPayCode = "510"
                                            End If
                                            sType = "D"
                                        Else
                                            sPayCode = "677"   'Global split
                                            sType = "M"
                                        End If
                                    Case "ESCT"
                                        sPayCode = "150"   ' Not final code yet
                                        sType = "D"     'No details exist for ESCT
                                End Select
                            Case "NTAV" '27.02.2018 Added case for NTAV
                                Select Case UCase(sInCode3)
                                    Case "NTAV"
                                        sPayCode = "601"
                                End Select
                            Case "RDDT"    ' Revesed Direct debit
                                Select Case UCase(sInCode3)
                                    Case "PMDD"     ' Gjorde om 150 til 611 22.03.2018
                                        sPayCode = "611"
                                        sType = "D"     'No details exist for PMDD
                                End Select
                            Case "RCCN" ' incoming check
                                Select Case UCase(sInCode3)
                                    Case "ICCT"
                                        sPayCode = "673"
                                End Select
                            Case "MCOP"
                                Select Case UCase(sInCode3)
                                    Case "OTHR"
                                        sPayCode = "674"
                                End Select
                            Case "OTHR"
                                Select Case UCase(sInCode3)
                                    Case "OTHR"
                                        sPayCode = "600"
                                End Select
                        End Select
                    Else
                        ' Non-PMNT credit domains are matched on sInCode as passed, without UCase.
                        ' Unlisted domains give 600 with type D. Entries such as XAP, XAF or XBT
                        ' set only the code and leave sType as the caller passed it.
                        Select Case sInCode
                            Case "XAP"
                                sPayCode = "617"
                            Case "XAF"
                                sPayCode = "618"
                            Case "XAN"
                                sPayCode = "619"
                            Case "XAU", "XBB", "XDD", "XDP"
                                sPayCode = "611"
                            Case "XLS"
                                sPayCode = "601"
                            Case "XBT"
                                sPayCode = "510"
                            Case "SECU"
                                ' Only the pair NTAV with NTAV gives 633. Any other family or
                                ' sub-family gives 600, and every path sets type D.
                                If sInCode2 = "NTAV" Then
                                    If sInCode3 = "NTAV" Then     'Endregj.
                                        sPayCode = "633"
                                        sType = "D"
                                    Else
                                        sPayCode = CStr(600)
                                        sType = "D"
                                    End If
                                Else
                                    sPayCode = CStr(600)
                                    sType = "D"
                                End If
                            Case "CAMT"
                                ' The sub-family matters only when IsDanskeBank(eBank) is True and
                                ' the family is ACCB: ZABA then gives 648 and TOPG gives 683.
                                ' Every other combination gives 510, and sType is left unchanged.
                                If IsDanskeBank(eBank) Then
                                    If sInCode2 = "ACCB" Then
                                        If sInCode3 = "ZABA" Then
                                            sPayCode = "648"
                                        ElseIf sInCode3 = "TOPG" Then
                                            sPayCode = "683"
                                        Else
                                            sPayCode = "510"
                                        End If
                                    Else
                                        sPayCode = "510"
                                    End If
                                Else
                                    sPayCode = "510"
                                End If
                            Case "DERV"
                                ' Only NTAV with NTAV gives 652 with type I. Any other combination
                                ' sets nothing here, so the defaults below give 601 and, if sType
                                ' is empty, D.
                                If sInCode2 = "NTAV" Then
                                    If sInCode3 = "NTAV" Then
                                        sPayCode = "652"
                                        sType = "I"
                                    End If
                                End If
                            Case "FORX"
                                ' Family MDOP or MCOP gives 601 whatever the sub-family. Otherwise
                                ' Miderel_NO gives 633 and any other bank 601. Every FORX path
                                ' sets type I.
                                If sInCode2 = "MDOP" Or sInCode2 = "MCOP" Then
                                    If sInCode3 = "NTAV" Then
                                        sPayCode = "601"
                                        sType = "I"
                                    Else
                                        sPayCode = "601"
                                        sType = "I"
                                    End If
                                Else
                                    If eBank = Bank.Miderel_NO Then
                                        sPayCode = "633"
                                    Else
                                        sPayCode = "601"
                                    End If
                                    sType = "I"
                                End If
                            Case Else
                                sPayCode = CStr(600)
                                sType = "D"
                        End Select
                    End If
                Else
                    ' For debit PMNT codes, an unmatched family or sub-family leaves sPayCode
                    ' empty, and the defaults below turn it into 150.
                    If UCase(sInCode) = "PMNT" Then
                        Select Case UCase(sInCode2)
                            Case "MCRD"
                                Select Case UCase(sInCode3)
                                    Case "POSP"
                                        sPayCode = "413"
                                        sType = "D"     'No details exist for POSP
                                End Select
                            Case "ICDT"
                                Select Case UCase(sInCode3)
                                    Case "ATXN"
                                        ' sMessageType must equal Camt.053 exactly to give type I.
                                        ' Any other text, including the default empty string,
                                        ' gives D. Both paths set code 150.
                                        If sMessageType = "Camt.053" Then
                                            sType = "I"
                                        Else
                                            sType = "D"
                                        End If
                                        sPayCode = "150"
                                    Case "ACDT"
                                        sPayCode = "250"
                                        sType = "M"
                                    Case "XBCT"
                                        sPayCode = "150"
                                        sType = "I"
                                    ' AUTT under ICDT sets only the code, unlike RCDT with AUTT
                                    ' further down, which also sets type D.
                                    Case "AUTT"
                                        sPayCode = "150"
                                    Case "ESCT"
                                        sPayCode = "150"
                                        sType = "I"
                                    Case "SALA"
                                        sPayCode = "203"
                                        sType = "S"
                                    Case "BCHQ"
                                        sPayCode = "608"
                                        sType = "I"
                                    Case "DMCT"
                                        sPayCode = "150"
                                        sType = "D"
                                End Select
                            Case "IDDT"
                                Select Case UCase(sInCode3)
                                    Case "URDD"
                                        sPayCode = "408"
                                End Select
                            Case "ICCN"
                                Select Case UCase(sInCode3)
                                    Case "ICCT"
                                        sPayCode = "403"
                                End Select
                            Case "ICHQ"
                                Select Case UCase(sInCode3)
                                    Case "XBCQ"
                                        sPayCode = "150"
                                        sType = "I"
                                    Case "BCHQ"
                                        sPayCode = "150"
                                        sType = "D"
                                End Select
                            Case "OTHR"
                                Select Case UCase(sInCode3)
                                    Case "OTHR"
                                        sPayCode = "100"
                                End Select
                            Case "RCDT"
                                Select Case UCase(sInCode3)
                                    Case "AUTT"
                                        sPayCode = "150"
                                        sType = "D"
                                End Select
                        End Select
                    Else
                        ' Unlisted debit domains give 150 with type D. Listed ones such as XAP,
                        ' XLS or PDT set only the code and keep the caller's sType.
                        Select Case sInCode
                            Case "XAP"
                                sPayCode = "409"
                            Case "XAF"
                                sPayCode = "410"
                            Case "XAN"
                                sPayCode = "411"
                            Case "XAU", "XBB", "XDD", "XDP"
                                sPayCode = "412"
                            Case "XLS"
                                sPayCode = "150"
                            Case "XBT"
                                sPayCode = "301"
                            Case "PDT"
                                sPayCode = "520"
                            Case "XTND"
                                ' Sets type D and 150 only for Norway. For other countries nothing
                                ' is set here, and the defaults below give 150 and change sType
                                ' only if it is empty.
                                If eCountryName = CountryName.Norway Then
                                    sType = "D"
                                    sPayCode = "150"
                                End If
                            Case "FORX"
                                ' Every FORX path gives 150 with type I, whatever the family and
                                ' sub-family.
                                If sInCode2 = "MDOP" Or sInCode2 = "MCOP" Then
                                    If sInCode3 = "NTAV" Then
                                        sPayCode = "150"
                                        sType = "I"
                                    Else
                                        sPayCode = "150"
                                        sType = "I"
                                    End If
                                Else
                                    sPayCode = "150"
                                    sType = "I"
                                End If
                            Case Else
                                sType = "D"
                                sPayCode = "150"
                        End Select
                    End If
                End If

                ' Runs after every ISO20022 path. An empty sType becomes D, and because sType is
                ' ByRef the caller receives this value.
                If EmptyString(sType) Then
                    sType = "D"
                End If
                ' An empty code becomes 601 for credits and 150 for debits. For example, a credit
                ' PMNT with family ICCN and any sub-family other than COAT returns 601.
                If EmptyString(sPayCode) Then
                    If bCredits Then
                        sPayCode = "601"
                    Else
                        sPayCode = "150"
                    End If
                End If

            ' For formats not named above, only 180 and 190 are passed through unchanged, and
            ' every other code returns an empty string.
            Case Else
                Select Case sInCode
                    Case "180"
                        sPayCode = "180"
                    Case "190"
                        sPayCode = "190"
                End Select
        End Select

        ' Assigning to the function name sets the return value. Any change made to sType above
        ' stays with the caller through ByRef.
        bbSetPayCode = sPayCode

    End Function
End Module
