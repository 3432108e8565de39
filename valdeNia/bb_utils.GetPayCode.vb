' Translates an incoming payment code into the code that a chosen output format expects. The
' format name picks a lookup table, and the incoming code picks the entry within it. Each branch
' of the outer Select writes one result into sNewCode, which is returned at the end. An
' unrecognised format, or a code with no entry in the Autogiro or SGFINANS_FAKTURA tables, leaves
' the result empty. Several tables fall back on the pay type ("M", "S" or "I") when the code is
' unknown, and the ISO20022 branch also uses the credit flag, the country and the own-account
' flag, and writes back to the caller's pay type through ByRef; Option Compare Text makes every
' string match here ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module bb_utils

	'''<summary>
	''' This function will suggest a payment code depending on told format and payment code
	''' </summary>
	''' <param name="sInCode">The payment code</param>
	''' <param name="sFormat">The format</param>
	''' <param name="sPayType">Payment type</param>
	''' <returns>The suggested value, both thein IDEA setup and the correspnding sending bank</returns>
	'''  <remarks>
	''' </remarks>
    Public Function bbGetPayCode(ByRef sInCode As String, ByRef sFormat As String, Optional ByRef sPayType As String = "", Optional ByVal bCredits As Boolean = False, Optional ByRef sCountry As String = "", Optional bToOwnAccount As Boolean = False) As String
        ' DTAUS
        ' DTAUS is German, but most of the DTAUS handling is included in clsDtaus
        '
        ' Country is used for ID: ISO20022 and other "internal" payment codes

        Dim sNewCode As String = ""


        ' The format name picks the table, and matching ignores case because of Option Compare
        ' Text, so "telepay" or "Dtaus" select the same branch. A format with no Case falls
        ' straight through, and the function returns the empty string it started with. bCredits,
        ' sCountry and bToOwnAccount are read only in the ISO20022 branch.
        Select Case sFormat

            ' TELEPAY and TELEPAY2 share one table. Codes 101 to 104 and 106 give results from 030
            ' to 037, and most other codes give three-digit values in the 600 range; code 105, for
            ' example, gives 609.
            Case "TELEPAY", "TELEPAY2"

                ' Select Case takes the first Case whose list holds the code, and each code
                ' appears only once in this table, so the order of the Cases does not change the
                ' result. Codes are compared as whole strings, so "0101", or "101" with a trailing
                ' space, does not match "101" and lands in Case Else.
                Select Case sInCode

                    Case "101" 'DirectPayment
                        sNewCode = "030"
                    Case "102" 'DirectDebit
                        sNewCode = "033"
                    Case "103" 'CashConcetrtion
                        sNewCode = "034"
                    Case "104" 'Depositpayments
                        sNewCode = "035"
                    Case "105" 'BulkPayments
                        sNewCode = "609"
                    Case "106" 'Reserved
                        sNewCode = "037"
                    Case "108" 'TelepayPlus

                        sNewCode = "608"
                    Case "130" 'GiroTerminals
                        sNewCode = "630"
                    Case "150" 'InternationalCredit

                        sNewCode = "602"
                    Case "151" 'TeleGiro
                        sNewCode = "602"
                    Case "160" ' Overf¢rselskkonto, NDC
                        sNewCode = "603"
                    Case "190" 'International Housebanking
                        sNewCode = "602"
                    Case "250" ' Ucbulk
                        sNewCode = "600"
                    ' Several unrelated input codes collapse onto the same output, so the mapping
                    ' cannot be reversed. Codes 304, 311, 315, 371, 373 and 375 all give 601, as
                    ' do 301, 331, 332, 341, 342 and 344 further down.
                    Case "304", "311", "315", "371", "373", "375"

                        sNewCode = "601"
                    Case "200" ' Telepay standard
                        sNewCode = "600"
                    Case "201" ' Bills of exchange
                        sNewCode = "607"
                    Case "202" ' Deposit of Bills of exchange
                        sNewCode = "607"
                    Case "203" ' Customers - (no form)
                        sNewCode = "604"
                    Case "204" ' Taxes/VAT/SSB
                        sNewCode = "605"
                    Case "205" ' levfakt.
                        sNewCode = "606"
                    Case "206" ' Customers - (with form)
                        sNewCode = "604"
                    Case "221" 'Morgenlevering
                        sNewCode = "621"
                    Case "222" 'Morgenlevering
                        sNewCode = "622"
                    Case "270" ' Telegiro  Medlemsavdeling (Konto devord)
                        sNewCode = "604"
                    Case "333", "334", "335", "336"

                        sNewCode = "602"
                    Case "337"
                        sNewCode = "603"
                    Case "338"
                        sNewCode = "602"
                    Case "343", "345", "346"
                        sNewCode = "602"
                    Case "347"
                        sNewCode = "603"
                    Case "348"
                        sNewCode = "604"
                    Case "349"
                        sNewCode = "607"
                    Case "350", "351", "352"
                        sNewCode = "602"
                    Case "301", "331", "332", "341", "342", "344"
                        sNewCode = "601"
                    Case "403" ' Kreditsaldo til KTO-innehaver i Utlandetkredit i Utlandet 
                        sNewCode = "600"
                    ' Unlisted codes fall back on the pay type. "M", in either case, gives 604,
                    ' and any other pay type, empty included, gives 602. For example, code 999
                    ' with pay type "m" returns 604.
                    Case Else
                        If sPayType = "M" Then
                            sNewCode = "604"
                        Else
                            sNewCode = "602"
                        End If
                End Select

            ' DIRREM yields two-digit codes, and several inputs share a result. Codes 150 and 151
            ' both give 03, 203, 206 and 270 all give 01, and 202, 204 and 250 all give 02.
            Case "DIRREM"

                Select Case sInCode
                    Case "150" 'Telegiro subscription
                        sNewCode = "03"
                    Case "151" 'TeleGiro Payment
                        sNewCode = "03"
                    Case "160" ' Giro Distributionsservice
                        sNewCode = "04"
                    Case "170"
                        sNewCode = "50"
                    Case "203" ' Customers - (no form)
                        sNewCode = "01"
                    Case "201" ' Bills of exchange
                        sNewCode = "65"
                    Case "202" ' Deposit Of Bill of exchange
                        sNewCode = "02"
                    Case "204" ' Taxes/VAT/SSB
                        sNewCode = "02"
                    Case "205" ' levfakt.
                        sNewCode = "62"
                    Case "206" ' Kunder-
                        sNewCode = "01"
                    Case "250" ' Ucbulk
                        sNewCode = "02"
                    Case "270" ' Telegiro  Medlemsavdeling (Konto devord)
                        sNewCode = "01"
                    Case "301" 'Giro Akonto
                        sNewCode = "12"
                    Case "302" 'Salary Clients
                        sNewCode = "16"
                    Case "303" 'Forsikringpolice
                        sNewCode = "17"
                    Case "401" 'Kreditsaldo
                        sNewCode = "39"
                    ' Unknown codes give 01 for pay type "M" and 03 otherwise. These are the same
                    ' values returned for 203 and for 151, so the result alone cannot show that
                    ' the code was unlisted.
                    Case Else
                        If sPayType = "M" Then
                            sNewCode = "01"
                        Else
                            sNewCode = "03"
                        End If
                End Select

            ' Autogiro knows only 611 and 612 and has no Case Else, so any other code returns an
            ' empty string rather than raising an error.
            Case "Autogiro"

                Select Case sInCode

                    Case "611"
                        sNewCode = "02" ' Giro m/melding
                    Case "612"
                        sNewCode = "03" ' Giro u/melding

                End Select

            ' OCR keeps the last two digits of codes 510 to 517, so 514 gives 14. Any other code,
            ' empty included, gives 10, the same result as 510.
            Case "OCR"
                Select Case sInCode
                    Case "510"
                        sNewCode = "10"
                    Case "511"
                        sNewCode = "11"
                    Case "512"
                        sNewCode = "12"
                    Case "513"
                        sNewCode = "13"
                    Case "514"
                        sNewCode = "14"
                    Case "515"
                        sNewCode = "15"
                    Case "516"
                        sNewCode = "16"
                    Case "517"
                        sNewCode = "17"
                    Case Else
                        sNewCode = "10"
                End Select

            ' OCR_FBO returns a single digit, which is the last digit of codes 530 to 532 (531
            ' gives 1). Every other code gives 0.
            Case "OCR_FBO"
                Select Case sInCode
                    Case "530"
                        sNewCode = "0"
                    Case "531"
                        sNewCode = "1"
                    Case "532"
                        sNewCode = "2"
                    Case Else
                        sNewCode = "0"
                End Select

            ' ErhvervsGiro returns three-digit codes. Codes 100, 150 and 151 share 411, and codes
            ' 200 and 203 share 605.
            Case "ErhvervsGiro"

                Select Case sInCode

                    Case "100", "150", "151" 'Leveringsaftale (Telegiro/Giro/Erhversvagt)
                        sNewCode = "411"
                    Case "200" 'Check
                        sNewCode = "605"
                    Case "206" 'Faktura(Tetracard)
                        sNewCode = "600"
                    Case "203" 'Faktura med Giroblankett
                        sNewCode = "605"
                    Case "160" ' Giroudb. Til kreditor 
                        sNewCode = "630"
                    Case "301" 'Giro Akonto sSalgsservice
                        sNewCode = "910"
                    ' Here both "M" and "S" pay types fall back to 605, while every other pay
                    ' type, empty included, gets 411. The TELEPAY table, by contrast, tests only
                    ' for "M".
                    Case Else
                        If sPayType = "M" Or sPayType = "S" Then
                            sNewCode = "605"
                        Else
                            sNewCode = "411"
                        End If
                End Select

            Case "CREMUL"

                Select Case sInCode

                    ' CREMUL maps numeric codes either to three-digit codes or to three-letter
                    ' codes. The whole range 510 to 517 collapses to 230, while 518 gives 231.
                    Case "180"
                        sNewCode = "233"
                    Case "510"
                        sNewCode = "230"
                    Case "511"
                        sNewCode = "230"
                    Case "512"
                        sNewCode = "230"
                    Case "513"
                        sNewCode = "230"
                    Case "514"
                        sNewCode = "230"
                    Case "515"
                        sNewCode = "230"
                    Case "516"
                        sNewCode = "230"
                    Case "517"
                        sNewCode = "230"
                    Case "518"
                        sNewCode = "231"
                    Case "601"
                        sNewCode = "233"
                    Case "602"
                        sNewCode = "234"
                    ' Codes 603 to 610 and 630 to 648, plus 600, return three-letter codes, while
                    ' 629 and 611 return digits. A caller therefore cannot assume a numeric result
                    ' from this table.
                    Case "603"
                        sNewCode = "BKT"
                    Case "604"
                        sNewCode = "ADV"
                    Case "605"
                        sNewCode = "BGI"
                    Case "606"
                        sNewCode = "BKD"
                    Case "607"
                        sNewCode = "CAS"
                    Case "608"
                        sNewCode = "CHI"
                    Case "609"
                        sNewCode = "CHN"
                    Case "610"
                        sNewCode = "COC"
                    Case "629"
                        sNewCode = "240"

                    Case "630" 'Cash Pooling Payment
                        sNewCode = "CPP"
                    Case "631"
                        sNewCode = "CUX"
                    Case "632"
                        sNewCode = "DIV"
                    Case "633"
                        sNewCode = "FEX"
                    Case "634"
                        sNewCode = "GDS"
                    Case "635"
                        sNewCode = "GVT"
                    Case "636"
                        sNewCode = "INS"
                    Case "637"
                        sNewCode = "INT"
                    Case "638"
                        sNewCode = "LIF"
                    Case "639"
                        sNewCode = "LOA"
                    Case "640"
                        sNewCode = "LOR"
                    Case "641"
                        sNewCode = "PEN"
                    Case "642"
                        sNewCode = "REN"
                    Case "643"
                        sNewCode = "SAL"
                    Case "644"
                        sNewCode = "SCV"
                    Case "645"
                        sNewCode = "SSB"
                    Case "646"
                        sNewCode = "TAX"
                    Case "647"
                        sNewCode = "VAT"
                    Case "648"
                        sNewCode = "COM"
                    Case "600"
                        sNewCode = "ZZZ"
                    Case "611"
                        sNewCode = "232"
                    ' Any unlisted code gives 233, the same value as 180 and 601, so the result
                    ' alone cannot tell an unknown code apart from those two.
                    Case Else
                        sNewCode = "233"

                End Select
            ' PAYMUL returns an empty string for every code except 160, so a caller that tests for
            ' an empty result will treat all other codes the same way.
            Case "PAYMUL"

                Select Case sInCode

                    Case "101" 'DirectPayment
                        sNewCode = ""
                    Case "102" 'DirectDebit
                        sNewCode = ""
                    Case "103" 'CashConcetrtion
                        sNewCode = ""
                    Case "104" 'Depositpayments
                        sNewCode = ""
                    Case "105" 'BulkPayments
                        sNewCode = ""
                    Case "106" 'Reserved
                        sNewCode = ""
                    Case "108" 'TelepayPlus
                        sNewCode = ""
                    Case "130" 'GiroTerminals
                        sNewCode = ""
                    Case "150" 'InternationalCredit
                        sNewCode = ""
                    Case "151" 'TeleGiro
                        sNewCode = ""
                    ' Code 160 is the only code whose result depends on the pay type. "I" gives
                    ' 23, and anything else, empty included, gives 21.
                    Case "160" ' Overf¢rselskkonto, NDC

                        If sPayType = "I" Then
                            sNewCode = "23"
                        Else
                            sNewCode = "21"
                        End If
                    Case "250" ' Ucbulk
                        sNewCode = ""
                    Case "201" ' Bills of exchange
                        sNewCode = ""
                    Case "202" ' Deposit of Bills of exchange
                        sNewCode = ""
                    Case "203" ' Customers - (no form)
                        sNewCode = ""
                    Case "204" ' Taxes/VAT/SSB
                        sNewCode = ""
                    Case "205" ' levfakt.
                        sNewCode = ""
                    Case "206" ' Customers - (with form)
                        sNewCode = ""
                    Case "221" 'Morgenlevering
                        sNewCode = ""
                    Case "222" 'Morgenlevering
                        sNewCode = ""
                    Case "270" ' Telegiro  Medlemsavdeling (Konto devord)
                        sNewCode = ""
                    Case "301" 'Giro Akonto
                        sNewCode = ""
                    Case Else
                        sNewCode = ""

                End Select

                'DTAUS
            Case "DTAUS"

                ' DTAUS looks only at the first three characters, so "61299" is handled as 612. A
                ' code shorter than three characters is compared whole, matches no Case, and
                ' raises the error below. Every successful result has five characters.
                Select Case Left(sInCode, 3)

                    Case "612" ' Kto auf fremden Namen
                        sNewCode = "04000"
                    Case "613" 'Sammellastschrift
                        sNewCode = "05000"
                    Case "614" 'Sammelgutschrift
                        sNewCode = "05005"
                    Case "615" ' Beg. AWV fr Auslandszahlung
                        sNewCode = "05006"
                    Case "616" 'LZB-Abschlussbuchung
                        sNewCode = "05015"
                    Case "150" ' HBCI, EDIFACT
                        sNewCode = "51000"
                    Case "203" ' Max. 5.000 EURO
                        sNewCode = "53000"
                    ' Code 208 appends the last digit of the current year to 5400. Str puts a
                    ' leading space before a positive number, but Right takes only the final
                    ' digit, so a year ending in 7 gives 54007. The result therefore changes with
                    ' the clock.
                    Case "208"
                        sNewCode = "5400" & Right(Str(Year(Now)), 1)
                    Case "207" ' EDIFACT Clerdatel
                        sNewCode = "56000"
                    Case Else
                        ' Any other three-character prefix stops the conversion with error 10025.
                        ' The message gets the input code.
                        Err.Raise(10025, "vbBabel", LRS(10025, sInCode))
                End Select

            ' ShipNet has two parallel tables chosen by pay type. The "I" table returns 101 to
            ' 112, and the other table returns the same positions as 1 to 12, so each of its
            ' results is the "I" result minus 100. For example, code 205 gives 103 with pay type
            ' "I" and 3 otherwise.
            Case "ShipNet"

                If sPayType = "I" Then

                    Select Case sInCode

                        Case "201"
                            sNewCode = "101"
                        Case "203"
                            sNewCode = "102"
                        Case "205"
                            sNewCode = "103"
                        Case "401"
                            sNewCode = "104"
                        Case "175"
                            sNewCode = "105"
                        Case "402"
                            sNewCode = "106"
                        Case "403"
                            sNewCode = "107"
                        Case "101"
                            sNewCode = "108"
                        Case "105"
                            sNewCode = "109"
                        Case "150", "151"
                            sNewCode = "110"
                        Case "301"
                            sNewCode = "111"
                        Case "160"
                            sNewCode = "112"
                        ' This branch is entered only with pay type "I", so the "M"/"S" test does
                        ' not hold here. Unlisted codes therefore get 110, the value also used for
                        ' 150 and 151.
                        Case Else
                            If sPayType = "M" Or sPayType = "S" Then
                                sNewCode = "102"
                            Else
                                sNewCode = "110"
                            End If
                    End Select

                Else

                    Select Case sInCode

                        Case "201"
                            sNewCode = "1"
                        Case "203"
                            sNewCode = "2"
                        Case "205"
                            sNewCode = "3"
                        Case "401"
                            sNewCode = "4"
                        Case "175"
                            sNewCode = "5"
                        Case "402"
                            sNewCode = "6"
                        Case "403"
                            sNewCode = "7"
                        Case "101"
                            sNewCode = "8"
                        Case "105"
                            sNewCode = "9"
                        Case "150", "151"
                            sNewCode = "10"
                        Case "301"
                            sNewCode = "11"
                        Case "160"
                            sNewCode = "12"
                        ' Unlisted codes give 2 for pay types "M" and "S", the same as for 203.
                        ' Any other pay type, empty included, gives 10, the same as for 150 and
                        ' 151.
                        Case Else
                            If sPayType = "M" Or sPayType = "S" Then
                                sNewCode = "2"
                            Else
                                sNewCode = "10"
                            End If
                    End Select

                End If

            ' PERIODISKABETALNINGAR maps four codes to two-digit values. Every other code, empty
            ' included, gives 90.
            Case "PERIODISKABETALNINGAR"
                Select Case sInCode
                    Case "201"
                        sNewCode = "20"
                    Case "202"
                        sNewCode = "19"
                    Case "203"
                        sNewCode = "10"
                    Case "205"
                        sNewCode = "60"
                    Case Else
                        sNewCode = "90"
                End Select

            ' SGFINANS_FAKTURA maps 701, 707, 708 and 709 to their last digit. It has no Case
            ' Else, so any other code returns an empty string.
            Case "SGFINANS_FAKTURA"
                Select Case sInCode
                    Case "701" '"SWEFAKTURA"
                        sNewCode = "1"
                    Case "707" '"KREDITFAKTURA"
                        sNewCode = "7"
                    Case "708" '"SNABBFAKTURA"
                        sNewCode = "8"
                    Case "709" '"BILLS OF EXCHANGE"
                        sNewCode = "9"
                End Select

            ' UNITELPC uses three-character codes with leading zeros, so "035" and "099" match
            ' only when the caller passes the zero. A code given as "35" falls to Case Else.
            Case "UNITELPC"
                Select Case sInCode
                    Case "035" 'WinPay
                        sNewCode = "033"
                    Case "161" 'Outowing Foreign Payments (Non ISM)
                        sNewCode = "034"
                    Case "151" 'BGMAX
                        sNewCode = "609"
                    Case "100" 'Standard Payment
                        sNewCode = "602"
                    Case "103", "201" 'Cash Giro, TeleGiro
                        sNewCode = "600"
                    Case "099", "156", "157" 'In/Out Zero Balancing, In/Out Cash Pooling
                        sNewCode = "604"
                    ' Same fallback as TELEPAY: "M" gives 604, and anything else gives 602.
                    Case Else
                        If sPayType = "M" Then
                            sNewCode = "604"
                        Else
                            sNewCode = "602"
                        End If
                End Select
            ' ISO20022 results are bank transaction codes written as domain, family and sub-family
            ' joined by "&", for example PMNT&RCDT&AUTT. The bare values PDT and XLS are the
            ' exceptions. Unlike the other formats, this branch also rewrites the caller's pay
            ' type through ByRef and depends on the country and the own-account flag.
            Case "ISO20022"

                ' bCredits selects the incoming table, whose results mostly use the received
                ' families (RCDT, RDDT, RCCN). Otherwise the outgoing table is used, whose listed
                ' codes mostly use the issued families (ICDT, IDDT, ICCN).
                If bCredits Then
                    ' UCase makes no difference to these numeric codes, since Option Compare Text
                    ' already ignores case. Some codes also set sPayType, which overrides what the
                    ' caller passed and is what the caller sees after return: 671, 601 and 675
                    ' force D, 672 forces I, and 676 and 677 force M.
                    Select Case UCase(sInCode)
                        Case "671"
                            sNewCode = "PMNT&MCRD&POSP"
                            sPayType = "D"
                        Case "601"
                            sNewCode = "PMNT&RCDT&AUTT"
                            sPayType = "D"
                        Case "610"
                            sNewCode = "PMNT&RCDT&VCOM"
                        Case "672"
                            sNewCode = "PMNT&RCDT&XBCT"
                            sPayType = "I"
                        Case "675"
                            sNewCode = "PMNT&RCDT&DMCT"
                            sPayType = "D"
                        Case "676"
                            sNewCode = "PMNT&RCDT&ACDT"
                            sPayType = "M"
                        Case "677"
                            sNewCode = "PMNT&RCDT&ATXN"
                            sPayType = "M"
                        Case "611"
                            sNewCode = "PMNT&RDDT&PMDD"
                        Case "673"
                            sNewCode = "PMNT&RCCN&ICCT"
                        Case "674"
                            sNewCode = "PMNT&MCOP&OTHR"
                        Case "600"
                            sNewCode = "PMNT&OTHR&OTHR"
                        Case "520"
                            sNewCode = "PDT"
                        Case "629"
                            sNewCode = "PMNT&RCDT&VCOM"
                        ' Unlisted incoming codes are classified by the pay type as it was passed
                        ' in. "I" gives XBCT, while "M" or "S" gives ATXN in SE and AUTT
                        ' elsewhere. All other pay types, empty included, go by the own-account
                        ' flag and the country.
                        Case Else
                            If sPayType = "I" Then
                                sNewCode = "PMNT&RCDT&XBCT"
                            ElseIf sPayType = "M" Or sPayType = "S" Then
                                Select Case sCountry
                                    Case "SE"
                                        sNewCode = "PMNT&RCDT&ATXN"
                                    Case Else
                                        sNewCode = "PMNT&RCDT&AUTT"
                                End Select
                            Else
                                ' For own-account transfers, every country except DK and PL gets
                                ' PMNT&RCCN&ICCT, and DK and PL get PMNT&RCDT&AUTT. For example,
                                ' an own-account transfer in NO gives PMNT&RCCN&ICCT.
                                If bToOwnAccount Then
                                    If sCountry <> "DK" And sCountry <> "PL" Then
                                        ' Ignore CBI for Denmark and Poland
                                        sNewCode = "PMNT&RCCN&ICCT"
                                    Else
                                        sNewCode = "PMNT&RCDT&AUTT"
                                    End If
                                Else
                                    ' The first Case gives the same AUTT value as Case Else, so
                                    ' among transfers to other accounts only NO and SE differ,
                                    ' getting DMCT. Country matching ignores case, so "se" counts
                                    ' the same as "SE".
                                    Select Case sCountry
                                        Case "DK", "EE", "FI", "LV", "LT", "PL" ' Denmark, EE resp LV resp FI, LT resp LV Estonia, Finland,Latvia, Lithuania and Poland
                                            sNewCode = "PMNT&RCDT&AUTT"
                                        Case "NO", "SE" ' Norway / Sweden
                                            sNewCode = "PMNT&RCDT&DMCT"
                                        Case Else
                                            sNewCode = "PMNT&RCDT&AUTT"
                                    End Select

                                End If

                            End If

                    End Select
                Else
                    ' This is the outgoing table. Code 200 and code 250 set the pay type to M, 407
                    ' sets it to I, and 413 sets it to D. Other listed codes leave the pay type as
                    ' passed, and an empty one is defaulted below.
                    Select Case UCase(sInCode)
                        Case "100"
                            sNewCode = "PMNT&OTHR&OTHR"
                        Case "150"
                            sNewCode = "PMNT&ICDT&AUTT"
                        Case "200"
                            sNewCode = "PMNT&ICDT&ATXN"
                            sPayType = "M"
                        Case "250"
                            sNewCode = "PMNT&ICDT&ACDT"
                            sPayType = "M"
                        Case "403"
                            sNewCode = "PMNT&ICCN&ICCT"
                        Case "407"
                            sNewCode = "PMNT&ICDT&XBCT"
                            sPayType = "I"
                        Case "408"
                            sNewCode = "PMNT&IDDT&URDD"
                        Case "413"
                            sNewCode = "PMNT&MCRD&POSP"
                            sPayType = "D"
                        Case "629"
                            sNewCode = "PMNT&ICDT&DMCT"

                        ' For unlisted outgoing codes, pay type "I" gives ICDT&XBCT, and "M" or
                        ' "S" gives ICDT&ATXN. Other pay types, empty included, go by the
                        ' own-account flag and the country.
                        Case Else
                            If sPayType = "I" Then
                                sNewCode = "PMNT&ICDT&XBCT"
                            ElseIf sPayType = "M" Or sPayType = "S" Then
                                sNewCode = "PMNT&ICDT&ATXN"
                            Else
                                ' For own-account transfers, FI, NO and SE give ICCN&ICCT, and DK
                                ' gives the bare XLS. EE gives ICDT&ATXN and also switches the pay
                                ' type to M. All other countries give PMNT&RCDT&AUTT.
                                If bToOwnAccount Then
                                    If sCountry = "FI" Or sCountry = "NO" Or sCountry = "SE" Then
                                        sNewCode = "PMNT&ICCN&ICCT"
                                    ElseIf sCountry = "DK" Then
                                        sNewCode = "XLS"
                                    ElseIf sCountry = "EE" Then
                                        sNewCode = "PMNT&ICDT&ATXN"
                                        sPayType = "M"
                                    Else
                                        sNewCode = "PMNT&RCDT&AUTT"
                                    End If
                                Else
                                    ' For transfers to other accounts, DK gives XLS, just as it
                                    ' does for own-account transfers. EE gives RCDT&ATXN, and
                                    ' every other country, empty included, gives RCDT&AUTT.
                                    Select Case sCountry
                                        Case "DK"
                                            sNewCode = "XLS"
                                        Case "EE"
                                            sNewCode = "PMNT&RCDT&ATXN"
                                        Case Else
                                            sNewCode = "PMNT&RCDT&AUTT"
                                    End Select

                                End If

                            End If


                    End Select
                End If

                ' After either table, a pay type that vb_Utils.EmptyString reports as empty
                ' becomes D. This step runs after the fallbacks, so those fallbacks saw the empty
                ' value and took their last branch. No other format changes the pay type.
                If vb_Utils.EmptyString(sPayType) Then
                    sPayType = "D"
                End If
        End Select

        ' Returns the value chosen above. For an unknown format, or an unlisted code in a table
        ' without Case Else, this is the initial empty string. sInCode and sFormat are passed
        ' ByRef but are not changed here.
        bbGetPayCode = sNewCode

    End Function

End Module
