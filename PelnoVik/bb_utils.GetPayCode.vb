' Translates an internal transaction code into the code that a given payment or bank file format
' expects. A single function selects a branch by format name and then maps the incoming code
' through a table for that format. Where the table has no match, it falls back to a default that
' often depends on the pay type. The pay type, country, credit flag and own-account flag steer the
' result only in some branches. In the ISO20022 branch the pay type is also written back to the
' caller; every other branch leaves its arguments unchanged, and an unrecognised format name
' yields an empty string.
Option Strict Off
Option Explicit On

Imports System.ServiceModel
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports vbAPI.BabelFiles
Imports vbAPI.BabelFile
Imports System.Reflection
Imports ADODB
Imports System.Runtime.InteropServices


Partial Module bb_utils

    ''' <summary>
    ''' Returns sPayCode, which starts as "" and is set by at most one branch. Formats with no
    ''' matching Case come back as "". So do incodes missing from the Autogiro and SGFINANS_FAKTURA
    ''' tables, which have no Case Else. sInCode and sFormat are passed ByRef but never assigned;
    ''' sPayType is assigned only in the ISO20022 branch.
    ''' </summary>
    Function bbGetPayCode(ByRef sInCode As String, ByRef sFormat As String, Optional ByRef sPayType As String = "", Optional ByVal bCredits As Boolean = False, Optional ByRef sCountry As String = "", Optional ByVal bToOwnAccount As Boolean = False) As String
        Dim sPayCode As String
        ' Initialising to "" makes unmatched formats and table misses return an empty string
        ' rather than Nothing.
        sPayCode = ""
        Select Case sFormat

            ' TELEPAY and TELEPAY2 share one table that turns three-digit incodes into three-digit
            ' product codes. Many incodes collapse onto the same result: "150", "151", "190" and
            ' "333" all give "602", and "200" and "250" both give "600".
            Case "TELEPAY", "TELEPAY2"
                'sPaycode denotes produkt
                Select Case sInCode
                    Case "101"
                        sPayCode = "030"
                    Case "102"
                        sPayCode = "033"
                    Case "103"
                        sPayCode = "034"
                    Case "104"
                        sPayCode = "035"
                    Case "105"
                        sPayCode = "609"
                    Case "106"
                        sPayCode = "037"
                    Case "108"
                        sPayCode = "608"
                    Case "130"
                        sPayCode = "630"
                    Case "150"
                        sPayCode = "602"
                    Case "151"
                        sPayCode = "602"
                    Case "160"
                        sPayCode = "603"
                    Case "190"
                        sPayCode = "602"
                    Case "250"
                        sPayCode = "600"
                    ' A list of incodes in one Case shares a single result. "301", "331", "332",
                    ' "341", "342" and "344" further down also give "601", so those codes behave
                    ' exactly like this list.
                    Case "304", "311", "315", "371", "373", "375"
                        sPayCode = "601"
                    Case "200"
                        sPayCode = "600"
                    Case "201"
                        sPayCode = "607"
                    Case "202"
                        sPayCode = "607"
                    Case "203"
                        sPayCode = "604"
                    Case "204"
                        sPayCode = "605"
                    Case "205"
                        sPayCode = "606"
                    Case "206"
                        sPayCode = "604"
                    Case "221"
                        sPayCode = "621"
                    Case "222"
                        sPayCode = "622"
                    Case "270"
                        sPayCode = "604"
                    Case "333"
                        sPayCode = "602"
                    Case "334"
                        sPayCode = "602"
                    Case "335"
                        sPayCode = "602"
                    Case "336"
                        sPayCode = "602"
                    Case "337"
                        sPayCode = "603"
                    Case "338"
                        sPayCode = "602"
                    Case "343"
                        sPayCode = "602"
                    Case "345"
                        sPayCode = "602"
                    Case "346"
                        sPayCode = "602"
                    Case "347"
                        sPayCode = "603"
                    Case "348"
                        sPayCode = "604"
                    Case "349"
                        sPayCode = "607"
                    Case "350"
                        sPayCode = "602"
                    Case "351"
                        sPayCode = "602"
                    Case "352"
                        sPayCode = "602"
                    Case "301"
                        sPayCode = "601"
                    Case "331"
                        sPayCode = "601"
                    Case "332"
                        sPayCode = "601"
                    Case "341"
                        sPayCode = "601"
                    Case "342"
                        sPayCode = "601"
                    Case "344"
                        sPayCode = "601"
                    Case "403"
                        sPayCode = "600"
                    ' Unknown incodes are sorted by pay type alone: "M" gives "604", and anything
                    ' else, including an empty pay type, gives "602". For example, incode "999"
                    ' with pay type "M" returns "604".
                    Case Else
                        If sPayType = "M" Then
                            sPayCode = "604"
                        Else
                            sPayCode = "602"
                        End If
                End Select

            ' DIRREM maps to two-digit codes. As in TELEPAY, several incodes share a result; for
            ' example "203", "206" and "270" all give "01".
            Case "DIRREM"

                Select Case sInCode
                    Case "150"
                        sPayCode = "03"
                    Case "151"
                        sPayCode = "03"
                    Case "160"
                        sPayCode = "04"
                    Case "170"
                        sPayCode = "50"
                    Case "203"
                        sPayCode = "01"
                    Case "201"
                        sPayCode = "65"
                    Case "202"
                        sPayCode = "02"
                    Case "204"
                        sPayCode = "02"
                    Case "205"
                        sPayCode = "62"
                    Case "206"
                        sPayCode = "01"
                    Case "250"
                        sPayCode = "02"
                    Case "270"
                        sPayCode = "01"
                    Case "301"
                        sPayCode = "12"
                    Case "302"
                        sPayCode = "16"
                    Case "303"
                        sPayCode = "17"
                    Case "401"
                        sPayCode = "39"
                    ' For unlisted incodes, pay type "M" gives "01" and anything else gives "03",
                    ' the same value that "150" and "151" produce.
                    Case Else
                        If sPayType = "M" Then
                            sPayCode = "01"
                        Else
                            sPayCode = "03"
                        End If
                End Select

            ' Autogiro recognises only "611" and "612". Any other incode leaves sPayCode at "", so
            ' callers get an empty code rather than a default.
            Case "Autogiro"
                Select Case sInCode
                    Case "611"
                        sPayCode = "02"
                    Case "612"
                        sPayCode = "03"
                End Select

            ' OCR keeps the last two digits of "510" to "517", so "513" gives "13". Any other
            ' incode falls back to "10", the same result as "510".
            Case "OCR"

                Select Case sInCode
                    Case "510"
                        sPayCode = "10"
                    Case "511"
                        sPayCode = "11"
                    Case "512"
                        sPayCode = "12"
                    Case "513"
                        sPayCode = "13"
                    Case "514"
                        sPayCode = "14"
                    Case "515"
                        sPayCode = "15"
                    Case "516"
                        sPayCode = "16"
                    Case "517"
                        sPayCode = "17"
                    Case Else
                        sPayCode = "10"
                End Select

            ' OCR_FBO keeps the last digit of "530" to "532". Unlisted incodes default to "0",
            ' just as "530" does.
            Case "OCR_FBO"
                Select Case sInCode
                    Case "530"
                        sPayCode = "0"
                    Case "531"
                        sPayCode = "1"
                    Case "532"
                        sPayCode = "2"
                    Case Else
                        sPayCode = "0"
                End Select

            ' ErhvervsGiro produces three-digit codes, and the existing comments name the variants
            ' each incode covers. "100", "150" and "151" all give "411".
            Case "ErhvervsGiro"
                Select Case sInCode
                    Case "100"
                        '100I / 100M
                        sPayCode = "411"
                    Case "150"
                        '150IK
                        sPayCode = "411"
                    Case "151"
                        '151IK
                        sPayCode = "411"
                    Case "200"
                        ' 200 M/S
                        sPayCode = "605"
                    Case "206"
                        ' 206 H
                        sPayCode = "600"
                    Case "203"
                        ' 203 M/S
                        sPayCode = "605"
                    Case "160"
                        ' 160 I
                        sPayCode = "630"
                    Case "301"
                        sPayCode = "910"
                    Case Else
                        ' Unlike TELEPAY, both "M" and "S" pay types pick "605" here. Any other
                        ' pay type, empty included, gives "411".
                        If sPayType = "M" Or sPayType = "S" Then
                            sPayCode = "605"
                        Else
                            sPayCode = "411"
                        End If
                End Select

            ' CREMUL maps incodes to either three-digit numeric codes or three-letter codes.
            ' Incodes "510" to "517" all give "230", while "518" gives "231". "180", "601" and any
            ' unlisted incode all give "233".
            Case "CREMUL"

                Select Case sInCode
                    Case "180"
                        sPayCode = "233"
                    Case "510"
                        sPayCode = "230"
                    Case "511"
                        sPayCode = "230"
                    Case "512"
                        sPayCode = "230"
                    Case "513"
                        sPayCode = "230"
                    Case "514"
                        sPayCode = "230"
                    Case "515"
                        sPayCode = "230"
                    Case "516"
                        sPayCode = "230"
                    Case "517"
                        sPayCode = "230"
                    Case "518"
                        '518 OCR
                        sPayCode = "231"
                    Case "601"
                        sPayCode = "233"
                    Case "602"
                        '602 AutoGiro
                        sPayCode = "234"
                    ' The three-letter results for "603" to "648" follow ascending incode order.
                    ' "629" interrupts them with the numeric "240", and "611" gives "232" after
                    ' the list.
                    Case "603"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "BKT"
                    Case "604"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "ADV"
                    Case "605"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "BGI"
                    Case "606"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "BKD"
                    Case "607"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "CAS"
                    Case "608"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "CHI"
                    Case "609"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "CHN"
                    Case "610"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "COC"
                    Case "629"
                        sPayCode = "240"
                    Case "630"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "CPP"
                    Case "631"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "CUX"
                    Case "632"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "DIV"
                    Case "633"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "FEX"
                    Case "634"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "GDS"
                    Case "635"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "GVT"
                    Case "636"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "INS"
                    Case "637"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "INT"
                    Case "638"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "LIF"
                    Case "639"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "LOA"
                    Case "640"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "LOR"
                    Case "641"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "PEN"
                    Case "642"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "REN"
                    Case "643"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "SAL"
                    Case "644"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "SCV"
                    Case "645"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "SSB"
                    Case "646"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "TAX"
                    Case "647"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "VAT"
                    Case "648"
                        'PayCode2 is blank when used for conecct
                        sPayCode = "COM"
                    Case "600"
                        'MEPS
                        sPayCode = "ZZZ"
                    Case "611"
                        sPayCode = "232"
                    Case Else
                        sPayCode = "233"
                End Select

            ' PAYMUL gives "" for every incode except "160", so the listed cases and Case Else all
            ' return the same empty string. Only "160" reads the pay type: "I" gives "23" and
            ' anything else gives "21".
            Case "PAYMUL"

                Select Case sInCode
                    Case "101"
                        sPayCode = ""
                    Case "102"
                        sPayCode = ""
                    Case "103"
                        sPayCode = ""
                    Case "104"
                        sPayCode = ""
                    Case "105"
                        sPayCode = ""
                    Case "106"
                        sPayCode = ""
                    Case "108"
                        sPayCode = ""
                    Case "130"
                        sPayCode = ""
                    Case "150"
                        sPayCode = ""
                    Case "151"
                        sPayCode = ""
                    Case "160"
                        If sPayType = "I" Then
                            sPayCode = "23"
                        Else
                            sPayCode = "21"
                        End If
                    Case "250"
                        sPayCode = ""
                    Case "201"
                        sPayCode = ""
                    Case "202"
                        sPayCode = ""
                    Case "203"
                        sPayCode = ""
                    Case "204"
                        sPayCode = ""
                    Case "205"
                        sPayCode = ""
                    Case "206"
                        sPayCode = ""
                    Case "221"
                        sPayCode = ""
                    Case "222"
                        sPayCode = ""
                    Case "270"
                        sPayCode = ""
                    Case "301"
                        sPayCode = ""
                    Case Else
                        sPayCode = ""
                End Select

            ' DTAUS looks only at the first three characters of sInCode, so a longer incode such
            ' as "2031" matches "203" and gives "53000". There is no default: an unlisted prefix
            ' raises error 10025 instead of returning a value.
            Case "DTAUS"
                Select Case Left(sInCode, 3)
                    Case "612"
                        sPayCode = "04000"
                    Case "613"
                        sPayCode = "05000"
                    Case "614"
                        sPayCode = "05005"
                    Case "615"
                        sPayCode = "05006"
                    Case "616"
                        sPayCode = "05015"
                    Case "150"
                        sPayCode = "51000"
                    Case "203"
                        sPayCode = "53000"
                    Case "208"
                        ' Str puts a leading space before positive numbers, and Right keeps only
                        ' the final character, which is the last digit of the current year. In a
                        ' year ending in 7 this yields "54007", so the result for "208" changes
                        ' from year to year.
                        sPayCode = "5400" & Right(Str(Year(Now)), 1)
                    Case "207"
                        sPayCode = "56000"
                    Case Else
                        ' The error is raised with source "vbBabel" and a description from LRS
                        ' built with the offending incode. The function does not return normally
                        ' on this path, so callers must handle the error.
                        Err.Raise(10025, "vbBabel", LRS(10025, sInCode))
                End Select

            ' ShipNet has two parallel tables chosen by pay type. With pay type "I" the results
            ' run from "101" to "112". Otherwise each incode gets the same number less 100; for
            ' example, "201" gives "101" with "I" and "1" without.
            Case "ShipNet"
                If sPayType = "I" Then

                    Select Case sInCode
                        Case "201"
                            sPayCode = "101"
                        Case "203"
                            sPayCode = "102"
                        Case "205"
                            sPayCode = "103"
                        Case "401"
                            sPayCode = "104"
                        Case "175"
                            sPayCode = "105"
                        Case "402"
                            sPayCode = "106"
                        Case "403"
                            sPayCode = "107"
                        Case "101"
                            sPayCode = "108"
                        Case "105"
                            sPayCode = "109"
                        Case "150"
                            sPayCode = "110"
                        Case "151"
                            sPayCode = "110"
                        Case "301"
                            sPayCode = "111"
                        Case "160"
                            sPayCode = "112"
                        Case Else
                            ' This table is reached only with pay type "I", so the "M"/"S" test is
                            ' false here and unlisted incodes resolve to "110".
                            If sPayType = "M" Or sPayType = "S" Then
                                sPayCode = "102"
                            Else
                                sPayCode = "110"
                            End If
                    End Select
                Else
                    Select Case sInCode
                        Case "201"
                            sPayCode = "1"
                        Case "203"
                            sPayCode = "2"
                        Case "205"
                            sPayCode = "3"
                        Case "401"
                            sPayCode = "4"
                        Case "175"
                            sPayCode = "5"
                        Case "402"
                            sPayCode = "6"
                        Case "403"
                            sPayCode = "7"
                        Case "101"
                            sPayCode = "8"
                        Case "105"
                            sPayCode = "9"
                        Case "150"
                            sPayCode = "10"
                        Case "151"
                            sPayCode = "10"
                        Case "301"
                            sPayCode = "11"
                        Case "160"
                            sPayCode = "12"
                        Case Else
                            ' In this table, pay types "M" and "S" give "2" and everything else
                            ' gives "10". These mirror "102" and "110" in the "I" table.
                            If sPayType = "M" Or sPayType = "S" Then
                                sPayCode = "2"
                            Else
                                sPayCode = "10"
                            End If
                    End Select
                End If

            ' PERIODISKABETALNINGAR maps four incodes to two-digit codes. Every other incode goes
            ' to "90", whatever the pay type.
            Case "PERIODISKABETALNINGAR"

                Select Case sInCode

                    Case "201"
                        sPayCode = "20"
                    Case "202"
                        sPayCode = "19"
                    Case "203"
                        sPayCode = "10"
                    Case "205"
                        sPayCode = "60"
                    Case Else
                        sPayCode = "90"
                End Select

            ' SGFINANS_FAKTURA keeps the last digit of "701", "707", "708" and "709". There is no
            ' default, so other incodes return "".
            Case "SGFINANS_FAKTURA"

                Select Case sInCode
                    Case "701"
                        sPayCode = "1"
                    Case "707"
                        sPayCode = "7"
                    Case "708"
                        sPayCode = "8"
                    Case "709"
                        sPayCode = "9"
                End Select


            ' UNITELPC emits codes from the same three-digit set as TELEPAY, using its own incode
            ' table. Its pay-type fallback matches TELEPAY's: "M" gives "604" and everything else
            ' gives "602".
            Case "UNITELPC"

                Select Case sInCode
                    Case "035"
                        sPayCode = "033"
                    Case "161"
                        sPayCode = "034"
                    Case "151"
                        sPayCode = "609" ' Lönebetalning
                    Case "100"
                        sPayCode = "602" ' General B.
                    Case "103", "201"
                        sPayCode = "600" ' Skattsedel
                    Case "099", "156", "157"
                        sPayCode = "604"
                    Case Else
                        If sPayType = "M" Then
                            sPayCode = "604"
                        Else
                            sPayCode = "602"
                        End If
                End Select

            ' Each ISO20022 result is three codes joined by "&", matching the domain, family and
            ' sub-family of an ISO 20022 bank transaction code. bCredits selects between two
            ' separate tables. sInCode is upper-cased before matching.
            Case "ISO20022"
                If bCredits Then
                    Select Case UCase(sInCode)
                        Case "671"
                            sPayCode = "PMNT&MCRD&POSP"
                            ' Several cases also overwrite sPayType, which is ByRef, so the
                            ' caller's pay type changes to match the chosen code. Cases that do
                            ' not assign it keep the caller's value.
                            sPayType = "D"
                        Case "601"
                            sPayCode = "PMNT&RCDT&AUTT"
                            sPayType = "D"
                        Case "610"
                            sPayCode = "PMNT&RCDT&VCOM" ' Kreditkortbetaling
                        Case "672"
                            sPayCode = "PMNT&RCDT&XBCT" 'Koncernkassa
                            sPayType = "I"
                        Case "675"
                            sPayCode = "PMNT&RCDT&DMCT"
                            sPayType = "D"
                        Case "676"
                            sPayCode = "PMNT&RCDT&ACDT" 'AutoGiro, Credit 
                            sPayType = "M"
                        Case "677"
                            sPayCode = "PMNT&RCDT&ATXN" 'BGC, klientkontofaktura
                            sPayType = "M"
                        Case "611"
                            sPayCode = "PMNT&RDDT&PMDD"
                        Case "673"
                            sPayCode = "PMNT&RCCN&ICCT"
                        Case "674"
                            sPayCode = "PMNT&MCOP&OTHR"
                        Case "600"
                            sPayCode = "PMNT&OTHR&OTHR"
                        Case "520"
                            'VBBabel-code, not to be used by users
                            sPayCode = "PDT"
                        Case "629"
                            sPayCode = "PMNT&RCDT&VCOM"
                        Case Else
                            ' For unlisted incodes the pay type is tested first. "I" gives XBCT,
                            ' and "M" or "S" depend on the country. Any other pay type falls
                            ' through to the own-account and country rules below.
                            If sPayType = "I" Then
                                sPayCode = "PMNT&RCDT&XBCT"
                            ElseIf sPayType = "M" Or sPayType = "S" Then
                                ' Only "SE" gives ATXN for pay types "M" and "S". Every other
                                ' country, including an empty one, gives AUTT.
                                Select Case sCountry
                                    Case "SE"
                                        sPayCode = "PMNT&RCDT&ATXN"
                                    Case Else
                                        sPayCode = "PMNT&RCDT&AUTT"
                                End Select
                            Else
                                ' For an own-account transfer, every country except "DK" and "PL"
                                ' gives the ICCT code. Those two countries fall back to AUTT.
                                If bToOwnAccount Then
                                    If sCountry <> "DK" And sCountry <> "PL" Then
                                        sPayCode = "PMNT&RCCN&ICCT"
                                    Else
                                        'Denmark, because of Miderel, Poland because of Miderel
                                        sPayCode = "PMNT&RCDT&AUTT"
                                    End If
                                Else
                                    ' Only "NO" and "SE" give DMCT. The countries in the first
                                    ' Case and any other country all give AUTT, so the first Case
                                    ' produces the same result as Case Else. Example: country
                                    ' "NO", not own account and empty pay type gives
                                    ' "PMNT&RCDT&DMCT", and the pay type is then set to "D" below.
                                    Select Case sCountry
                                        Case "DK", "EE", "FI", "LV", "LT", "PL" 'Denmark, Estland, Finland, Latvia, Lithuania, Poland
                                            sPayCode = "PMNT&RCDT&AUTT"
                                        Case "NO", "SE" 'Norge, Sverige
                                            sPayCode = "PMNT&RCDT&DMCT"
                                        Case Else
                                            sPayCode = "PMNT&RCDT&AUTT"
                                    End Select
                                End If
                            End If
                    End Select

                Else
                    ' This is the non-credit table, and here too some cases rewrite sPayType.
                    ' "200" and "250" set "M", "407" sets "I" and "413" sets "D".
                    Select Case UCase(sInCode)
                        Case "100"
                            sPayCode = "PMNT&OTHR&OTHR"
                        Case "150"
                            sPayCode = "PMNT&ICDT&AUTT"
                        Case "200"
                            sPayCode = "PMNT&ICDT&ATXN"
                            sPayType = "M"
                        Case "250"
                            sPayCode = "PMNT&ICDT&ACDT"
                            sPayType = "M"
                        Case "403"
                            sPayCode = "PMNT&ICCN&ICCT"
                        Case "407"
                            sPayCode = "PMNT&ICDT&XBCT"
                            sPayType = "I"
                        Case "408"
                            sPayCode = "PMNT&IDDT&URDD"
                        Case "413"
                            sPayCode = "PMNT&MCRD&POSP"
                            sPayType = "D"
                        Case "629"
                            sPayCode = "PMNT&ICDT&DMCT"
                        Case Else
                            ' As in the credits table, the pay type is tested before the country.
                            ' "I" gives XBCT, and "M" or "S" give ATXN regardless of country.
                            If sPayType = "I" Then
                                sPayCode = "PMNT&ICDT&XBCT"
                            ElseIf sPayType = "M" Or sPayType = "S" Then
                                sPayCode = "PMNT&ICDT&ATXN"
                            Else
                                ' Own-account transfers give ICCT for "FI", "NO" and "SE" and
                                ' "XLS" for "DK". "EE" gives the ATXN code and also sets pay type
                                ' "M", and every other country gets AUTT. Example: incode "999",
                                ' empty pay type, own account and country "EE" returns
                                ' "PMNT&ICDT&ATXN" and leaves sPayType as "M", so the empty check
                                ' below does not fire.
                                If bToOwnAccount Then
                                    If sCountry = "FI" Or sCountry = "NO" Or sCountry = "SE" Then 'Norway, Sverige, Finland
                                        sPayCode = "PMNT&ICCN&ICCT"
                                    ElseIf sCountry = "DK" Then
                                        'Only Danske Bank, not supported
                                        sPayCode = "XLS"
                                    ElseIf sCountry = "EE" Then
                                        sPayCode = "PMNT&ICDT&ATXN"
                                        sPayType = "M"
                                    Else
                                        sPayCode = "PMNT&RCDT&AUTT"
                                    End If
                                Else
                                    ' "DK" gives "XLS" whether or not the transfer is to an own
                                    ' account. "EE" gives ATXN, and all other countries give AUTT.
                                    Select Case sCountry
                                        Case "DK"
                                            'Only Danske Bank, not supported
                                            sPayCode = "XLS"
                                        Case "EE"
                                            sPayCode = "PMNT&RCDT&ATXN"
                                        Case Else
                                            sPayCode = "PMNT&RCDT&AUTT"
                                    End Select
                                End If
                            End If
                    End Select
                End If
                ' This runs after either table. If an ISO20022 call still has no pay type, because
                ' no case set one and the caller passed none, it hands "D" back to the caller
                ' through the ByRef parameter. Other formats never reach this check.
                If EmptyString(sPayType) Then
                    'ISO abroad
                    'Kontering is to be printed on 02 (2)
                    sPayType = "D"
                End If
        End Select
        ' Assigning the function name sets the return value. No branch exits early, so this line
        ' runs on every path except when DTAUS raises its error.
        bbGetPayCode = sPayCode

    End Function
End Module
