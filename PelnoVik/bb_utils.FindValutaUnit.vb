' Maps a currency code to a unit of 1 or 100 for one of two payment tables, which the caller picks
' by table number. The result comes from one nested Select Case. The outer Select picks the table,
' and the inner one, used only by table 1, compares the code against a fixed list of literal
' currency codes. No state is kept between calls and neither argument is changed, so calls can
' come in any order. A table number other than 1 or 2 matches no branch, and the function returns
' the Short default of 0.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography

Partial Module bb_utils
    ''' <summary>
    ''' The result is assigned to the function name in at most one branch and is returned at End
    ''' Function; when no branch assigns it, the value stays 0. Both parameters are ByRef, but the
    ''' body only reads them, so the caller's variables come back unchanged. Example: ("SEK", 1)
    ''' gives 100, ("SEK", 2) gives 1 and ("SEK", 3) gives 0.
    ''' </summary>
    Function FindValutaUnit(ByRef sValutaCode As String, ByRef iTableNo As Short) As Short
        ' Function which finds the valutaunit for different oversea and national payments
        ' where there is different rules for ValutaCode and Beløp2 in the files

        ' The different tables are :
        ' 1 - Oversea payments
        ' 2 - National payments
        Select Case iTableNo
            ' Within table 1, only SEK, DKK, JPY and any code missing from the list give 100;
            ' every other listed code gives 1.
            Case 1
                ' Oversea payments
                Select Case sValutaCode
                    ' Cases are tried from the top and the first equal one wins. Each code appears
                    ' only once, so the order of the Cases does not change the result.
                    Case "EUR"
                        FindValutaUnit = 1
                    ' SEK and DKK share the value 100 with JPY below, so they get the same unit as
                    ' an unlisted code.
                    Case "SEK"
                        FindValutaUnit = 100
                    Case "DKK"
                        FindValutaUnit = 100
                    Case "USD"
                        FindValutaUnit = 1
                    Case "GBP"
                        FindValutaUnit = 1
                    Case "JPY"
                        FindValutaUnit = 100
                    Case "CAD"
                        FindValutaUnit = 1
                    Case "AUD"
                        FindValutaUnit = 1
                    Case "NZD"
                        FindValutaUnit = 1
                    ' The codes from here on are in rough alphabetical order and all give 1.
                    ' Adding a code with unit 1 means adding a Case in this list, since anything
                    ' not listed falls through to Case Else and gets 100.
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
                    ' Any code not listed above, including an empty string, reaches this branch
                    ' and gets 100. For example, "NOK" is not listed and so returns 100, the same
                    ' as SEK.
                    Case Else
                        FindValutaUnit = 100 ' Unknown currency
                End Select

            ' Table 2 never looks at the currency code, so every code, listed or not, gives 1
            ' here.
            Case 2
                ' National payments
                FindValutaUnit = 1
        End Select

    End Function


End Module
