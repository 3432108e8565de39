' Looks up a numeric unit, either 1 or 100, for a three-letter currency code within a numbered
' table, so callers can scale amounts by it. Table 1 gives a value per code, table 2 gives 1 for
' every code, and any other table number leaves the result at 0. Option Compare Text makes the
' string cases below match without regard to letter case, so "sek" and "SEK" give the same result.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.Compatibility

Partial Module bb_utils
    ''' <summary>
    ''' Both arguments are passed ByRef but are only read, never assigned, so the caller's variables
    ''' come back unchanged. The result is a Short, and it keeps its default of 0 when no case
    ''' assigns it, which happens when iTableNo is anything other than 1 or 2 (for example 0 or 3).
    ''' </summary>
    Public Function FindValutaUnit(ByRef sValutaCode As String, ByRef iTableNo As Short) As Short

        ' The table number alone chooses the rule. The currency code is only consulted for table
        ' 1.
        Select Case iTableNo
            ' Default Currencies
            Case 1

                ' Each code is compared as text, so a lower-case or mixed-case code reaches the
                ' same case as its upper-case form. Only the first matching case runs.
                Select Case sValutaCode
                    ' In table 1 the value is either 1 or 100. EUR and most of the listed codes
                    ' give 1, while SEK, DKK and JPY give 100, the same value an unlisted code
                    ' gets.
                    Case "EUR"
                        FindValutaUnit = 1
                    ' SEK is listed with 100, which equals the Case Else value, so deleting this
                    ' case would not change its result. Deleting a code listed with 1 would change
                    ' its result to 100.
                    Case "SEK"
                        FindValutaUnit = 100
                    ' DKK, like SEK, is listed with the same 100 that it would get from Case Else.
                    Case "DKK"
                        FindValutaUnit = 100
                    Case "USD"
                        FindValutaUnit = 1
                    Case "GBP"
                        FindValutaUnit = 1
                    ' JPY gives 100, unlike USD or GBP, so a JPY amount scaled by this unit
                    ' differs by a factor of 100 from one in a unit-1 currency.
                    Case "JPY"
                        FindValutaUnit = 100
                    Case "CAD"
                        FindValutaUnit = 1
                    Case "AUD"
                        FindValutaUnit = 1
                    Case "NZD"
                        FindValutaUnit = 1
                    Case "AED"
                        FindValutaUnit = 1
                    Case "ANG"
                        FindValutaUnit = 1
                    Case "ARS"
                        FindValutaUnit = 1
                    Case "AWG"
                        FindValutaUnit = 1
                    Case "BBD"
                        FindValutaUnit = 1
                    Case "BHD"
                        FindValutaUnit = 1
                    Case "BMD"
                        FindValutaUnit = 1
                    Case "BND"
                        FindValutaUnit = 1
                    Case "BOB"
                        FindValutaUnit = 1
                    Case "BOV"
                        FindValutaUnit = 1
                    Case "BRL"
                        FindValutaUnit = 1
                    Case "BSD"
                        FindValutaUnit = 1
                    Case "BWP"
                        FindValutaUnit = 1
                    Case "BZD"
                        FindValutaUnit = 1
                    Case "CUP"
                        FindValutaUnit = 1
                    Case "CYP"
                        FindValutaUnit = 1
                    Case "DOP"
                        FindValutaUnit = 1
                    Case "EGP"
                        FindValutaUnit = 1
                    Case "ETB"
                        FindValutaUnit = 1
                    Case "FJD"
                        FindValutaUnit = 1
                    Case "FKP"
                        FindValutaUnit = 1
                    Case "GIP"
                        FindValutaUnit = 1
                    Case "GTQ"
                        FindValutaUnit = 1
                    Case "HKD"
                        FindValutaUnit = 1
                    Case "HNL"
                        FindValutaUnit = 1
                    Case "HTG"
                        FindValutaUnit = 1
                    Case "INR"
                        FindValutaUnit = 1
                    Case "IQD"
                        FindValutaUnit = 1
                    Case "ILS"
                        FindValutaUnit = 1
                    Case "JMD"
                        FindValutaUnit = 1
                    Case "JOD"
                        FindValutaUnit = 1
                    Case "KPW"
                        FindValutaUnit = 1
                    Case "KWD"
                        FindValutaUnit = 1
                    Case "KYD"
                        FindValutaUnit = 1
                    Case "LRD"
                        FindValutaUnit = 1
                    Case "LSL"
                        FindValutaUnit = 1
                    Case "LTL"
                        FindValutaUnit = 1
                    Case "LVL"
                        FindValutaUnit = 1
                    Case "LYD"
                        FindValutaUnit = 1
                    Case "MDL"
                        FindValutaUnit = 1
                    Case "MMK"
                        FindValutaUnit = 1
                    Case "MOP"
                        FindValutaUnit = 1
                    Case "MTL"
                        FindValutaUnit = 1
                    Case "MWK"
                        FindValutaUnit = 1
                    Case "MYR"
                        FindValutaUnit = 1
                    Case "NAD"
                        FindValutaUnit = 1
                    Case "NIO"
                        FindValutaUnit = 1
                    Case "OMR"
                        FindValutaUnit = 1
                    Case "PAB"
                        FindValutaUnit = 1
                    Case "PEN"
                        FindValutaUnit = 1
                    Case "PGK"
                        FindValutaUnit = 1
                    Case "PKR"
                        FindValutaUnit = 1
                    Case "QAR"
                        FindValutaUnit = 1
                    Case "SAR"
                        FindValutaUnit = 1
                    Case "SBD"
                        FindValutaUnit = 1
                    Case "SCR"
                        FindValutaUnit = 1
                    Case "SDD"
                        FindValutaUnit = 1
                    Case "SGD"
                        FindValutaUnit = 1
                    Case "SHP"
                        FindValutaUnit = 1
                    Case "SVC"
                        FindValutaUnit = 1
                    Case "SZL"
                        FindValutaUnit = 1
                    Case "TND"
                        FindValutaUnit = 1
                    Case "TOP"
                        FindValutaUnit = 1
                    Case "TTD"
                        FindValutaUnit = 1
                    Case "UYU"
                        FindValutaUnit = 1
                    Case "UZS"
                        FindValutaUnit = 1
                    Case "VUV"
                        FindValutaUnit = 1
                    Case "WST"
                        FindValutaUnit = 1
                    Case "XCD"
                        FindValutaUnit = 1
                    Case "YER"
                        FindValutaUnit = 1
                    Case "ZAR"
                        FindValutaUnit = 1
                    Case "ZWD"
                        FindValutaUnit = 1
                    ' Any code not listed above gets 100. For example, "CHF" returns 100 while
                    ' "usd" returns 1, and a misspelt code such as "EUK" also returns 100 rather
                    ' than signalling an error.
                    Case Else
                        FindValutaUnit = 100
                End Select

                ' Swedish and Norwegian banks interpretes Unit as factor for Amount
            Case 2

                ' Table 2 ignores the currency code entirely. "JPY" therefore returns 1 here,
                ' although table 1 gives it 100.
                FindValutaUnit = 1

        End Select

    End Function

End Module
