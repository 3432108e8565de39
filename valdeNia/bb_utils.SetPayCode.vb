' Translates a payment or transaction code from one of many input formats into a three-digit
' internal pay code, returned as a String. The function first picks a mapping table by sFormat and
' then looks up sInCode in it. Most tables fall back to a fixed code, or to one chosen by sType,
' when the code is unknown; DTAUS and ShipNet raise error 10025 instead. For ISO20022 the three
' codes sInCode, sInCode2 and sInCode3 are read together, separate tables serve credits and
' debits, bank and country can change the result, and sType is rewritten so the caller gets both a
' code and a type back through the ByRef arguments. Option Compare Text makes every string
' comparison here ignore letter case, including all Select Case matches.
Option Compare Text
Option Strict Off
Option Explicit On
Imports vbLog.vbLogging

Partial Module bb_utils

    ''' <summary>
    ''' The result starts as an empty string and stays empty when a table has no entry and no
    ''' fallback, for example Autogiro with code "05". Only the ISO20022 branch writes sType and
    ''' reads bCredits, sInCode2, sInCode3, eCountryName, sMessageType and eBank. The other ByRef
    ''' arguments are only read, so for every format except ISO20022 the caller's variables come
    ''' back unchanged.
    ''' </summary>
    Public Function bbSetPayCode(ByRef sInCode As String, ByRef sType As String, ByRef sFormat As String, Optional ByVal bCredits As Boolean = True, Optional ByRef sInCode2 As String = "", Optional ByRef sInCode3 As String = "", Optional ByRef eCountryName As BabelFiles.CountryName = BabelFiles.CountryName.Unknown, Optional ByVal sMessageType As String = "", Optional ByVal eBank As BabelFiles.Bank = BabelFiles.Bank.No_Bank_Specified) As String

        ' Set BabelCode 3 and BabelCode 4
        ' When bCredits = True we are importing credits into the Babel system.
        ' When bCredits = False we are exporting debits (credits paid by Client)
        bbSetPayCode = ""

        ' Because text comparison is in force, "telepay" or "Ocr" reach the same branches as the
        ' upper-case spellings; any format not listed drops to the final Case Else.
        Select Case sFormat
            ' The three TelePay variants share one table, and several pairs of input codes
            ' collapse onto one result, for example "036" and "609" both giving "105" and "157"
            ' and "607" both giving "201".
            Case "TELEPAY", "TELEPAY2", "TELEPAY+"

                Select Case sInCode

                    Case "030"
                        bbSetPayCode = "101"
                    Case "033"
                        bbSetPayCode = "102"
                    Case "034"
                        bbSetPayCode = "103"
                    Case "035"
                        bbSetPayCode = "104"
                    Case "036", "609"
                        bbSetPayCode = "105"
                    Case "037"
                        bbSetPayCode = "106"
                    Case "150", "602"
                        bbSetPayCode = "150"
                    Case "600"
                        bbSetPayCode = "250"
                    Case "603"
                        bbSetPayCode = "160"
                    Case "608"
                        bbSetPayCode = "108"
                    Case "630"
                        bbSetPayCode = "130"
                    Case "157", "607"
                        bbSetPayCode = "201"
                    Case "160"
                        bbSetPayCode = "202"
                    Case "165", "604"
                        bbSetPayCode = "203"
                    Case "166", "605"
                        bbSetPayCode = "204"
                    Case "167", "606"
                        bbSetPayCode = "205"
                    Case "621"
                        bbSetPayCode = "221"
                    Case "622"
                        bbSetPayCode = "222"
                    Case "601"
                        bbSetPayCode = "301"
                    ' Unknown TelePay codes are resolved by sType. "M" or "L" (in either case)
                    ' give "165", and anything else, including an empty type, gives "150". For
                    ' example "999" with sType "L" returns "165". sType itself is not changed
                    ' here.
                    Case Else
                        If sType = "M" Or sType = "L" Then
                            bbSetPayCode = "165"
                        Else
                            bbSetPayCode = "150"
                        End If
                End Select

            ' DIRREM codes are two-digit strings. "03", "66" and every unknown code all return
            ' "150", so the result alone cannot show which of these came in.
            Case "DIRREM"

                Select Case sInCode

                    Case "03"
                        bbSetPayCode = "150"
                    Case "66"
                        bbSetPayCode = "150"
                    Case "04"
                        bbSetPayCode = "160"
                    Case "01"
                        bbSetPayCode = "203"
                    Case "65"
                        bbSetPayCode = "201"
                    Case "62"
                        bbSetPayCode = "205"
                    Case "02"
                        bbSetPayCode = "250"
                    Case "12"
                        bbSetPayCode = "301"
                    Case "16"
                        bbSetPayCode = "302"
                    Case "17"
                        bbSetPayCode = "303"
                    Case "39"
                        bbSetPayCode = "401"
                    Case Else
                        bbSetPayCode = "150"
                End Select

            ' Only "02" and "03" are recognised here. Any other code, including an empty one,
            ' leaves the result as the initial empty string, since this table has no Case Else.
            Case "Autogiro", "AutogiroEngangs"

                Select Case sInCode

                    Case "02"
                        bbSetPayCode = "611"
                    Case "03"
                        bbSetPayCode = "612"
                End Select

            ' Codes "10" to "17" map to "510" to "517", which is the input plus 500 (for example
            ' "13" gives "513"). An unknown code gets "510", the same as "10".
            Case "OCR"

                Select Case sInCode

                    Case "10"
                        bbSetPayCode = "510"
                    Case "11"
                        bbSetPayCode = "511"
                    Case "12"
                        bbSetPayCode = "512"
                    Case "13"
                        bbSetPayCode = "513"
                    Case "14"
                        bbSetPayCode = "514"
                    Case "15"
                        bbSetPayCode = "515"
                    Case "16"
                        bbSetPayCode = "516"
                    Case "17"
                        bbSetPayCode = "517"
                    Case Else
                        bbSetPayCode = "510"
                End Select

            ' The two formats share a single-digit table, "0" to "2" giving "530" to "532", and an
            ' unknown digit falls back to "530".
            Case "OCR_FBO", "AVTALEGIRO_FBO"

                Select Case sInCode
                    Case "0"
                        bbSetPayCode = "530"
                    Case "1"
                        bbSetPayCode = "531"
                    Case "2"
                        bbSetPayCode = "532"
                    Case Else
                        bbSetPayCode = "530"
                End Select

            ' The fallback here differs from TelePay: "M" or "L" give "200" and any other type
            ' gives "100". "410" and "411" both give "150".
            Case "ErhvervsGiro"

                Select Case sInCode
                    Case "410"
                        bbSetPayCode = "150"
                    Case "411"
                        bbSetPayCode = "150"
                    Case "600"
                        bbSetPayCode = "206"
                    Case "605"
                        bbSetPayCode = "203"
                    Case "630"
                        bbSetPayCode = "160"
                    Case "910"
                        bbSetPayCode = "301"
                    Case Else
                        If sType = "M" Or sType = "L" Then
                            bbSetPayCode = "200"
                        Else
                            bbSetPayCode = "100"
                        End If
                End Select

            ' One table mixes three-digit numeric codes and three-letter codes. "233" and any
            ' unrecognised code both give "601", and the numeric "26" is grouped with "CHN" under
            ' "609".
            Case "CREMUL"

                Select Case sInCode
                    Case "230", "YT8", "AAE"
                        bbSetPayCode = "510"
                    Case "231"
                        bbSetPayCode = "518"
                    Case "232", "DDT"
                        bbSetPayCode = "611" ' Debet
                    Case "233", "AAW", "IBB", "UBB"
                        bbSetPayCode = "601"
                    Case "234", "AAH"
                        bbSetPayCode = "602"
                    Case "240"
                        bbSetPayCode = "629"
                    Case "ADV"
                        bbSetPayCode = "604"
                    Case "BGI"
                        bbSetPayCode = "605"
                    Case "BKD"
                        bbSetPayCode = "606"
                    Case "BKT"
                        bbSetPayCode = "603"
                    Case "CAS"
                        bbSetPayCode = "607"
                    Case "CHI"
                        bbSetPayCode = "608"
                    Case "CHN", "26"
                        bbSetPayCode = "609"
                    Case "COC"
                        bbSetPayCode = "610"
                    Case "CPP"
                        bbSetPayCode = "630"
                    Case "CUX"
                        bbSetPayCode = "631"
                    Case "DIV"
                        bbSetPayCode = "632"
                    Case "FEX"
                        bbSetPayCode = "633"
                    Case "GDS"
                        bbSetPayCode = "634"
                    Case "GVT"
                        bbSetPayCode = "635"
                    Case "IBK"
                        bbSetPayCode = "519"
                    Case "INS"
                        bbSetPayCode = "636"
                    Case "INT"
                        bbSetPayCode = "637"
                    Case "LIF"
                        bbSetPayCode = "638"
                    Case "LOA"
                        bbSetPayCode = "639"
                    Case "LOR"
                        bbSetPayCode = "640"
                    Case "PEN"
                        bbSetPayCode = "641"
                    Case "REN"
                        bbSetPayCode = "642"
                    Case "SAL"
                        bbSetPayCode = "643"
                    Case "SCV"
                        bbSetPayCode = "644"
                    Case "SSB"
                        bbSetPayCode = "645"
                    Case "TAX"
                        bbSetPayCode = "646"
                    Case "VAT"
                        bbSetPayCode = "647"
                    Case "COM"
                        bbSetPayCode = "648"
                    Case "ZZZ"
                        bbSetPayCode = "600"
                    Case Else
                        bbSetPayCode = "601"
                End Select

            ' The letter codes and results are the same as in the CREMUL table, but no numeric
            ' codes are listed. A code such as "230" therefore returns "601" here but "510" under
            ' CREMUL.
            Case "PAYMUL", "DEBMUL"
                ' BankgiroMax data
                ' Set BBCode3
                Select Case sInCode
                    Case "ADV"
                        bbSetPayCode = "604"
                    Case "CAS"
                        bbSetPayCode = "607"
                    Case "COC"
                        bbSetPayCode = "610"
                    Case "COM"
                        bbSetPayCode = "648"
                    Case "DIV"
                        bbSetPayCode = "632"
                    Case "FEX"
                        bbSetPayCode = "633"
                    Case "GDS"
                        bbSetPayCode = "634"
                    Case "GVT"
                        bbSetPayCode = "635"
                    Case "INS"
                        bbSetPayCode = "636"
                    Case "INT"
                        bbSetPayCode = "637"
                    Case "LIF"
                        bbSetPayCode = "638"
                    Case "LOA"
                        bbSetPayCode = "639"
                    Case "LOR"
                        bbSetPayCode = "640"
                    Case "PEN"
                        bbSetPayCode = "641"
                    Case "REN"
                        bbSetPayCode = "642"
                    Case "SAL"
                        bbSetPayCode = "643"
                    Case "SCV"
                        bbSetPayCode = "644"
                    Case "SSB"
                        bbSetPayCode = "645"
                    Case "TAX"
                        bbSetPayCode = "646"
                    Case "VAT"
                        bbSetPayCode = "647"
                    Case "ZZZ"
                        bbSetPayCode = "600"
                    Case Else
                        bbSetPayCode = "601"
                End Select

            Case "DTAUS" ' debet
                ' Only the first two characters pick the case, so "51123" and "51" both give
                ' "150". A code shorter than two characters yields fewer characters and falls to
                ' the error branch.
                Select Case Left$(sInCode, 2)
                    Case "04"
                        bbSetPayCode = "612"
                    Case "05"
                        ' For a leading "05" the last three characters decide. For example "05006"
                        ' gives Left "05" and Right "006", which returns "615". A bare "05" has
                        ' Right "05", matches nothing and raises the error.
                        Select Case Right$(sInCode, 3)
                            Case "000"
                                bbSetPayCode = "613"
                            Case "005"
                                bbSetPayCode = "614"
                            Case "006"
                                bbSetPayCode = "615"
                            Case "015"
                                bbSetPayCode = "616"
                            Case Else
                                ' Err.Raise leaves the function at once, so no pay code is
                                ' returned and the caller must handle error 10025. LRS builds the
                                ' message text from the error number and the offending code.
                                Err.Raise(10025, "vbBabel", LRS(10025, sInCode))
                        End Select
                    Case "51"
                        bbSetPayCode = "150"
                    Case "53"
                        bbSetPayCode = "203"
                    Case "54"
                        bbSetPayCode = "208"
                    Case "56"
                        bbSetPayCode = "207"
                    Case Else
                        ' The message reports only the two leading characters, because those were
                        ' all that were matched.
                        Err.Raise(10025, "vbBabel", LRS(10025, Left$(sInCode, 2)))
                End Select

            ' ShipNet accepts each code in a short form and a form offset by 100, so "7" and "107"
            ' both give "403". Any other code raises error 10025, with no fallback.
            Case "ShipNet"

                Select Case sInCode
                    Case "1", "101"
                        bbSetPayCode = "201"
                    Case "2", "102"
                        bbSetPayCode = "203"
                    Case "3", "103"
                        bbSetPayCode = "205"
                    Case "4", "104"
                        bbSetPayCode = "401"
                    Case "5", "105"
                        bbSetPayCode = "175"
                    Case "6", "106"
                        bbSetPayCode = "402"
                    Case "7", "107"
                        bbSetPayCode = "403"
                    Case "8", "108"
                        bbSetPayCode = "101"
                    Case "9", "109"
                        bbSetPayCode = "105"
                    Case "10", "110"
                        bbSetPayCode = "150"
                    Case "11", "111"
                        bbSetPayCode = "301"
                    Case "12", "112"
                        bbSetPayCode = "160"
                    Case Else
                        Err.Raise(10025, "vbBabel", LRS(10025, sInCode))
                End Select

            Case "MT940"

                ' The first character selects the group. "S" always gives "601", "N" or "F" defer
                ' to the last three characters, and any other first character, or an empty code,
                ' gives "601".
                Select Case Left$(sInCode, 1)
                    Case "S"
                        bbSetPayCode = "601"
                    Case "N", "F"
                        ' For example "NINT" has first character "N" and last three "INT", and
                        ' returns "637". "FCHK" returns "609". Unlisted suffixes give "601".
                        Select Case Right$(sInCode, 3)
                            Case "TRF"
                                ' Overføringer mellom 01-70
                                bbSetPayCode = "601"
                            Case "MSC"
                                bbSetPayCode = "601"
                            Case "CHK"
                                bbSetPayCode = "609"
                            Case "CLR", "COL", "ECK", "TCK"
                                bbSetPayCode = "601"
                            Case "INT"
                                bbSetPayCode = "637"
                            Case "CMI"
                                bbSetPayCode = "661"
                            Case "LOC"
                                bbSetPayCode = "629"
                            Case "LBX"
                                bbSetPayCode = "660"
                            Case Else
                                bbSetPayCode = "601"
                        End Select
                    Case Else
                        bbSetPayCode = "601"
                End Select

            ' Six different codes from 60 to 68 share "205". Any code not listed, including an
            ' empty one, returns "200".
            Case "PERIODISKABETALNINGAR"

                Select Case sInCode
                    Case "20"
                        bbSetPayCode = "201"
                    Case "19"
                        bbSetPayCode = "202"
                    Case "10"
                        bbSetPayCode = "203"
                    Case "60", "61", "62", "63", "64", "68"
                        bbSetPayCode = "205"
                    Case Else
                        bbSetPayCode = "200"
                End Select

            ' Only "A" and "B" get their own results. "C", "D", "E" and every other value return
            ' "150".
            Case "LEVERANTORSBETALNINGAR"

                Select Case sInCode
                    Case "A"
                        bbSetPayCode = "203"
                    Case "B"
                        bbSetPayCode = "105"
                    Case "C"
                        bbSetPayCode = "150"
                    Case "D"
                        bbSetPayCode = "150"
                    Case "E"
                        bbSetPayCode = "150"
                    Case Else
                        bbSetPayCode = "150"
                End Select

            ' The input codes resemble TelePay's, but the outputs differ: "150" gives "102" here
            ' rather than "150". "165", "166", "604" and "605" all give "099".
            Case "UNITELPC"

                Select Case sInCode
                    Case "033"
                        bbSetPayCode = "035"
                    Case "034"
                        bbSetPayCode = "161"
                    Case "036", "609"
                        bbSetPayCode = "151"
                    Case "150", "602"
                        bbSetPayCode = "102"
                    Case "157", "607"
                        bbSetPayCode = "103"
                    Case "165", "604"
                        bbSetPayCode = "099"
                    Case "166", "605"
                        bbSetPayCode = "099"
                    Case Else
                        ' The fallback again depends on sType: "M" or "L" give "099", and any
                        ' other type gives "102".
                        If sType = "M" Or sType = "L" Then
                            bbSetPayCode = "099"
                        Else
                            bbSetPayCode = "102" ' netgiro
                        End If
                End Select

            ' The three codes are read as domain, family and sub-family of an ISO 20022 bank
            ' transaction code, for example PMNT / RCDT / DMCT. Nested Select Case blocks without
            ' Case Else leave the result empty when a family or sub-family is not listed. The
            ' defaults after the credit and debit tables fill that gap.
            Case "ISO20022"
                ' bCredits chooses between two independent tables. The credit side yields mostly
                ' 5xx and 6xx codes, the debit side mostly 1xx to 4xx codes, and the same domain
                ' code can map differently on each side.
                If bCredits Then
                    'CdtTrfTxInf
                    Select Case UCase$(sInCode)
                        ' Within PMNT both the family and the sub-family must match for a code to
                        ' be set. For example PMNT / RCDT / XBCT returns "672" with sType "I",
                        ' while PMNT / RCDT / ZZZZ sets nothing here.
                        Case "PMNT"
                            Select Case UCase$(sInCode2)
                                Case "ICCN"
                                    Select Case UCase$(sInCode3)
                                        Case "COAT"
                                            bbSetPayCode = "603" ' ExPrestetExteneElekt, accountgiro
                                            ' sType is ByRef, so the caller receives "D" alongside
                                            ' the code.
                                            sType = "D"
                                    End Select

                                ' The DMCT and PMDD sub-families give the same code and type.
                                Case "IDDT"
                                    Select Case UCase$(sInCode3)
                                        Case "DMCT"
                                            bbSetPayCode = "515"
                                            sType = "D"
                                        Case "PMDD"
                                            bbSetPayCode = "515"
                                            sType = "D"
                                    End Select

                                Case "MCRD"
                                    Select Case UCase$(sInCode3)
                                        Case "POSP"
                                            bbSetPayCode = "671"
                                            sType = "D"
                                    End Select

                                ' Not every sub-family here sets sType. VCOM returns "510" but
                                ' leaves sType as the caller passed it, unless it is empty, in
                                ' which case the default below turns it into "D".
                                Case "RCDT"
                                    Select Case UCase$(sInCode3)
                                        Case "AUTT"
                                            bbSetPayCode = "601"
                                            sType = "D"
                                        Case "VCOM"
                                            bbSetPayCode = "510"
                                        Case "XBCT"
                                            bbSetPayCode = "672"
                                            sType = "I"
                                        Case "DMCT"
                                            ' For Valvoro, det kommer inn mottakgiro, men kun som opplysninger på transaksjonsnivå
                                            ' Satt BB.C3 = 150 og konverteres i bb_NetterminsKoderPostProc til Mtlg Opplysning
                                            If eBank = BabelFiles.Bank.Valvoro Then
                                                bbSetPayCode = "510"
                                            ElseIf eCountryName = BabelFiles.CountryName.Norway Then
                                                ' For Norway the next assignment overwrites this
                                                ' one, so the value actually returned is "601".
                                                bbSetPayCode = "602"
                                                ' keeps record type 20, will be changed in "bb_NetterminsKoderPostprocess
                                                bbSetPayCode = "601"
                                            Else
                                                ' Previously set as 510, but changed to be able to find error in prior version
                                                bbSetPayCode = "675"
                                            End If
                                            ' Every DMCT outcome leaves sType as "D", whichever
                                            ' code was chosen above.
                                            sType = "D"

                                        Case "ACDT"
                                            bbSetPayCode = "676"
                                            sType = "M"
                                        Case "ATXN"
                                            ' For Sweden or Denmark the type is "D" and the code
                                            ' depends on IsZenmeTro(eBank): "677" when it is true,
                                            ' "510" otherwise. Every other country gets "677" with
                                            ' type "M".
                                            If eCountryName = BabelFiles.CountryName.Sweden Or eCountryName = BabelFiles.CountryName.Denmark Then
                                                If IsZenmeTro(eBank) Then
                                                    bbSetPayCode = "677" ' ? Inbetaling til annen bank, men ikke bankgiro, og ikke via SWIFT
                                                Else
                                                    bbSetPayCode = "510"
                                                End If
                                                sType = "D"
                                            Else
                                                bbSetPayCode = "677" ' ? Inbetaling til annen bank, men ikke bankgiro, og ikke via SWIFT
                                                sType = "M"
                                            End If
                                        Case "ESCT"
                                            bbSetPayCode = "150" ' ? Inbetaling til annen bank, men ikke bankgiro, og ikke via SWIFT
                                            sType = "D" ' 06.11.2017
                                    End Select

                                ' Only NTAV / NTAV is matched, and it sets the code without
                                ' touching sType.
                                Case "NTAV"
                                    Select Case UCase$(sInCode3)
                                        Case "NTAV"
                                            bbSetPayCode = "601"
                                    End Select

                                Case "RDDT"
                                    Select Case UCase$(sInCode3)
                                        Case "PMDD"
                                            bbSetPayCode = "611" ' DirecteDebitsEuroUbestemt
                                            sType = "D"
                                    End Select

                                Case "RCCN"
                                    Select Case UCase$(sInCode3)
                                        Case "ICCT"
                                            bbSetPayCode = "673" ' ? mottak av telegiro inbetaling fra utlandet
                                    End Select

                                ' The only sub-family listed here is OTHR, which returns "674" and
                                ' leaves sType unchanged.
                                Case "MCOP"
                                    Select Case UCase$(sInCode3)
                                        Case "OTHR"
                                            bbSetPayCode = "674" ' ? avregning av debetnota
                                            ' ? avregning av kredittnota
                                    End Select

                                ' OTHR / OTHR returns "600"; any other OTHR sub-family leaves the
                                ' code empty for the defaults below.
                                Case "OTHR"
                                    Select Case UCase$(sInCode3)
                                        Case "OTHR"
                                            bbSetPayCode = "600"
                                    End Select
                            End Select

                        ' Domains other than PMNT are matched on sInCode without UCase$, but text
                        ' comparison still makes the match case-insensitive. The rules for
                        ' sInCode2 and sInCode3 differ for each domain below.
                        Case Else
                            Select Case sInCode
                                Case "CAMT"
                                    ' Special codes apply only when the bank check on eBank passes
                                    ' and the family is ACCB: sub-family ZABA gives "648" and TOPG
                                    ' gives "683". Every other CAMT combination returns "510".
                                    If IsDanskeBank(eBank) Then
                                        If sInCode2 = "ACCB" Then
                                            If sInCode3 = "ZABA" Then
                                                bbSetPayCode = "648" ' Kortoppgjør DK
                                            ElseIf sInCode3 = "TOPG" Then
                                                bbSetPayCode = "683" ' Bokført saldo DK
                                            Else
                                                bbSetPayCode = "510"
                                            End If
                                        Else
                                            bbSetPayCode = "510"
                                        End If
                                    Else
                                        bbSetPayCode = "510"
                                    End If

                                Case "DERV"
                                    ' NTAVNTAV
                                    If sInCode2 = "NTAV" Then
                                        If sInCode3 = "NTAV" Then
                                            bbSetPayCode = "652"
                                            sType = "I"
                                        End If
                                    End If
                                Case "FORX" ' 17.12.2020 Changed back
                                    ' With family MDOP or MCOP both inner branches return "601"
                                    ' with type "I", whatever the sub-family. For example FORX /
                                    ' MCOP / XYZ gives "601" and "I".
                                    If sInCode2 = "MDOP" Or sInCode2 = "MCOP" Then
                                        If sInCode3 = "NTAV" Then
                                            bbSetPayCode = "601" ' Konverteres i bb_NetterminsKoder_postprocess
                                            sType = "I"
                                        Else
                                            bbSetPayCode = "601" ' Konverteres i bb_NetterminsKoder_postprocess
                                            sType = "I"
                                        End If
                                    Else
                                        'SEB Norge = Miderel Norge
                                        If eBank = BabelFiles.Bank.Miderel_NO Then
                                            bbSetPayCode = "633"
                                        Else
                                            bbSetPayCode = "601" ' Konverteres i bb_NetterminsKoder_postprocess
                                        End If
                                        sType = "I"
                                    End If
                                ' These X-codes are single-level, so sInCode2 and sInCode3 are
                                ' ignored. "XAU", "XBB", "XDD" and "XDP" all give "611".
                                Case "XAP"
                                    bbSetPayCode = "617"
                                Case "XAF"
                                    bbSetPayCode = "618"
                                Case "XAN"
                                    bbSetPayCode = "619"
                                Case "XAU", "XBB", "XDD", "XDP"
                                    bbSetPayCode = "611"
                                Case "XLS"
                                    bbSetPayCode = "601"
                                Case "XBT"
                                    bbSetPayCode = "510"
                                Case "SECU"
                                    ' Only NTAV / NTAV gives "633". Every other family or
                                    ' sub-family under SECU gives "600". All paths set type "D".
                                    If sInCode2 = "NTAV" Then
                                        If sInCode3 = "NTAV" Then
                                            bbSetPayCode = "633"
                                            sType = "D"
                                        Else
                                            ' A numeric 600 is assigned to the String result, and
                                            ' with Option Strict Off it is converted implicitly,
                                            ' so the caller sees "600".
                                            bbSetPayCode = 600
                                            sType = "D"
                                        End If
                                    Else
                                        bbSetPayCode = 600
                                        sType = "D"
                                    End If
                            End Select
                    End Select
                Else
                    ' The debit table uses different family codes from the credit side, for
                    ' example ICDT where credits use RCDT, so the same sub-family can lead to
                    ' another result.
                    Select Case UCase$(sInCode)
                        Case "PMNT"
                            Select Case UCase$(sInCode2)
                                Case "MCRD"
                                    Select Case UCase$(sInCode3)
                                        Case "POSP"
                                            bbSetPayCode = "413" ' Last visa: Kredittkort (Nettbetaling)
                                            sType = "D"
                                    End Select
                                Case "ICDT"
                                    Select Case UCase$(sInCode3)
                                        Case "ATXN"
                                            ' The comparison with "Camt.053" ignores case. A
                                            ' statement message gives type "I", any other message
                                            ' type gives "D", and the code is "150" either way.
                                            If sMessageType = "Camt.053" Then
                                                sType = "I"
                                            Else
                                                sType = "D"
                                            End If
                                            bbSetPayCode = "150" ' Overføringer mellom 01-70 "150"
                                        Case "ACDT"
                                            bbSetPayCode = "250" 'Internasjonal betaling
                                            sType = "M"
                                        Case "XBCT"
                                            bbSetPayCode = "150"
                                            sType = "I"
                                        ' AUTT sets no type, so the caller's sType is kept, or
                                        ' becomes "D" through the default if it was empty.
                                        Case "AUTT"
                                            bbSetPayCode = "150" ' Overføring mellom egne konti
                                        Case "ESCT"
                                            bbSetPayCode = "150" ' SEPA-betaling
                                            sType = "I"
                                        Case "SALA"
                                            bbSetPayCode = "203" ' Lønnsbetaling
                                            sType = "S"
                                        Case "BCHQ"
                                            bbSetPayCode = "608" ' 21.10.2016
                                            sType = "I"
                                        Case "DMCT"
                                            bbSetPayCode = "150" ' Debit mottak, til 601_DebitUtbetalinger
                                            sType = "D" ' 20.09.2017
                                    End Select
                                Case "IDDT"
                                    ' URDD is the only sub-family listed, and it returns "408"
                                    ' without changing sType.
                                    Select Case UCase$(sInCode3)
                                        Case "URDD" ' avtalegiro/ Betalingsoppdrag
                                            bbSetPayCode = "408" ' Betalingsoppdrag
                                    End Select
                                Case "ICCN"
                                    Select Case UCase$(sInCode3)
                                        Case "ICCT" ' Utlands LB
                                            bbSetPayCode = "403" ' ExPrestetExteneElekt
                                    End Select
                                Case "ICHQ"
                                    ' Both cheque sub-families return "150"; only the type
                                    ' differs, "I" for XBCQ and "D" for BCHQ.
                                    Select Case UCase$(sInCode3)
                                        Case "XBCQ"
                                            bbSetPayCode = "150" ' Innbetaling i utlandet
                                            sType = "I"
                                        Case "BCHQ" ' Kommet inn en innbetaling DK, blir => Telegiro
                                            bbSetPayCode = "150" '0150 Telegiro innbetaling fra inlandet
                                            sType = "D" ' 20.09.2017
                                    End Select
                                Case "OTHR"
                                    Select Case UCase$(sInCode3)
                                        Case "OTHR"
                                            bbSetPayCode = "100" ' Telegiro innbetaling fra inlandet
                                    End Select
                                Case "RCDT"
                                    ' Only AUTT is matched under RCDT on the debit side, returning
                                    ' "150" with type "D".
                                    Select Case UCase$(sInCode3)
                                        Case "AUTT" ' Betaling AvtaleGiro 23
                                            bbSetPayCode = "150" '150 Imottatt utbetalingstransaksjon
                                            sType = "D" ' Changed 20.09.2017
                                    End Select


                            End Select
                        Case Else

                            ' Unlike the credit side, an unknown non-PMNT domain on the debit side
                            ' is handled by Case Else here and always returns "150" with type "D".
                            Select Case sInCode
                                Case "FORX" ' 17.12.2020 Changed back
                                    ' Every FORX path on the debit side returns "150" with type
                                    ' "I", whatever the family and sub-family.
                                    If sInCode2 = "MDOP" Or sInCode2 = "MCOP" Then
                                        If sInCode3 = "NTAV" Then
                                            bbSetPayCode = "150" 'Konv. i bb_NetterminsKoder_PostProcess
                                            sType = "I"
                                        Else
                                            bbSetPayCode = "150"
                                            sType = "I"
                                        End If
                                    Else
                                        bbSetPayCode = "150" 'Konv. i bb_NetterminsKoder_PostProcess
                                        sType = "I"
                                    End If
                                Case "XAP"
                                    bbSetPayCode = "409"
                                Case "XAF"
                                    bbSetPayCode = "410"
                                Case "XAN"
                                    bbSetPayCode = "411"
                                ' The X-codes mirror the credit table, with 4xx results in place
                                ' of 6xx: "XAP" gives "409" here and "617" on the credit side.
                                Case "XAU", "XBB", "XDD", "XDP"
                                    bbSetPayCode = "412"
                                Case "XLS"
                                    bbSetPayCode = "150" ' Konv. i bb_NetterminsKoder_PostProcess
                                Case "XBT"
                                    bbSetPayCode = "301"
                                Case "PDT" ' 27.10.2017, for Direkporto
                                    bbSetPayCode = "520" ' Pga sjekk for Dansk tilskudd i STR_EKSPORT
                                Case "XTND"
                                    ' Only Norway sets the result here. For other countries the
                                    ' code stays empty, and the defaults below give "150" as well,
                                    ' with sType kept or defaulted to "D".
                                    If eCountryName = BabelFiles.CountryName.Norway Then
                                        ' Nettbetalinger med annen valuta enn NOK
                                        sType = "D"
                                        bbSetPayCode = "150"
                                    End If
                                Case Else
                                    bbSetPayCode = "150" ' Konv. i bb_NetterminsKoder_PostProcess
                                    sType = "D" ' 20.09.2017
                            End Select
                    End Select
                End If

                ' vb_Utils.RunTime decides whether these checks run at all. The inner blocks
                ' contain no statements, so they do not change the result.
                If Not vb_Utils.RunTime() Then
                    If sType = "" Then
                        ' Debug information
                    End If
                    If bbSetPayCode = "" Then
                        ' Debug information
                    End If
                End If

                ' Set default values if unknown
                If EmptyString(sType) Then
                    ' Must have a value for sType to find correct netterminskode
                    sType = "D"
                End If
                ' These defaults run only on the ISO20022 path. An empty code becomes "601" for
                ' credits and "150" for debits. For example a credit with PMNT / RCDT / ZZZZ and
                ' an empty sType returns "601" with sType "D".
                If EmptyString(bbSetPayCode) Then
                    If bCredits Then
                        bbSetPayCode = "601"
                    Else
                        ' 07.05.2010
                        bbSetPayCode = "150"
                    End If
                End If

                ' added 08.11.2011
            Case Else ' Proprietary, ie. BB.C5
                ' Every format not listed above passes through only "180" and "190" unchanged; any
                ' other code leaves the result empty.
                Select Case sInCode
                    Case "180"
                        bbSetPayCode = "180"
                    Case "190"
                        bbSetPayCode = "190"
                End Select

        End Select

    End Function
End Module
