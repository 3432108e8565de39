' Maps a two-letter country code to a domestic currency code plus a SEPA flag, and separately
' tests whether a currency code belongs to a fixed SEPA set. FindDomesticCurrency returns the
' currency as its result and reports SEPA membership through an optional ByRef flag, so one call
' yields both. IsSEPACurrency keeps its own list rather than reading the country table, so the two
' answers can differ: "GB" gives "GBP" with the flag False, yet IsSEPACurrency("GBP") is True.
Option Strict Off
Option Explicit On
Imports PelnoVik.BbDatabase
Imports PelnoVik.BabelFiles
Imports valdeNia.BabelFiles.FileType

Partial Module bb_utils

    ''' <summary>
    ''' Looks up the code in one Select Case; an unknown code, an empty string or Nothing (which VB
    ''' compares as an empty string) ends in Case Else and gives "XXX" with the flag False. Callers
    ''' that omit the flag argument still get the currency.
    ''' </summary>
    Public Function FindDomesticCurrency(ByVal sCountryCode As String, Optional ByRef bIsSEPACountry As Boolean = False) As String
        Dim sReturnCurrency As String

        ' This value is always overwritten, since Case Else catches every code not listed.
        sReturnCurrency = vbNullString
        ' The flag is reset before the lookup because many branches never assign it; without this
        ' a True passed in by the caller would survive a lookup such as "US".
        bIsSEPACountry = False  'Default - no

        ' Find domestic currency
        ' 24.02.06 - added two variables for IBAN validation
        ' M?ttes ha inn alle landskoder som inkluderes som IBAN-land
        ' 07.09.2016 - Added a few countries NOT using the Euro

        Select Case sCountryCode
            ' Each euro branch returns "EUR" and sets the flag True.
            Case "AT" ' Austria
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "BE" ' Belgia
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "CY" ' Kypros
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "DE" ' Tyskland
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "ES" ' Spania
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "FI" ' Finland
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "FR" ' Frankrike
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "GR" ' Hellas
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "IE" ' Irland
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "IT" ' Italia
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "LU" ' Luxemburg
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "MT" ' Malta
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            ' SEPA membership here is not tied to the euro: Norway returns "NOK" with the flag
            ' True, as do "CH", "DK", "SE" and others below.
            Case "NO" 'Norge
                sReturnCurrency = "NOK"
                bIsSEPACountry = True
            Case "NL" ' Nederland
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "PT" ' Portugal
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "SI" ' Slovenia
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "SK" ' Slovakia
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "LV"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "LT" ' Litauen
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "EE" ' Estland
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            ' Branches that assign no flag, such as this one, rely on the False set before the
            ' Select.
            Case "AU"
                sReturnCurrency = "AUD"
            Case "BG" 'Bulgaria - EUR soon
                sReturnCurrency = "BGN"
                bIsSEPACountry = True
            Case "CA" 'Canada - USD
                ' Canada returns the six-character string "CADUSD", not an ISO code, so callers
                ' must not assume a three-letter result or pass it to IsSEPACurrency expecting
                ' True.
                sReturnCurrency = "CADUSD"
            Case "CH"
                sReturnCurrency = "CHF"
                bIsSEPACountry = True
            Case "CZ"
                sReturnCurrency = "CZK"
                bIsSEPACountry = True
            Case "DK"
                sReturnCurrency = "DKK"
                bIsSEPACountry = True
            ' Setting False here repeats the default; "GG", "JE" and "IM" below do the same.
            Case "GB"
                sReturnCurrency = "GBP"
                bIsSEPACountry = False
            Case "HK"
                sReturnCurrency = "HKD"
            ' "HR" returns "HRK" with the flag True, but IsSEPACurrency("HRK") is False because
            ' "HRK" is not in that list.
            Case "HR"
                sReturnCurrency = "HRK"
                bIsSEPACountry = True
            Case "HU"
                sReturnCurrency = "HUF"
                bIsSEPACountry = True
            Case "IS"
                sReturnCurrency = "ISK"
                bIsSEPACountry = True
            Case "LI"
                sReturnCurrency = "CHF"
                bIsSEPACountry = True
            Case "JP"
                sReturnCurrency = "JPY"
            Case "NZ"
                sReturnCurrency = "NZD"
            Case "PL"
                sReturnCurrency = "PLN"
                bIsSEPACountry = True
            Case "RO"
                sReturnCurrency = "RON"
                bIsSEPACountry = True
            Case "SE"
                sReturnCurrency = "SEK"
                bIsSEPACountry = True
            Case "SG"
                sReturnCurrency = "SGD"
            Case "US"
                sReturnCurrency = "USD"
            Case "AE"
                sReturnCurrency = "AED"
            Case "AN"
                sReturnCurrency = "ANG"
            Case "AR"
                sReturnCurrency = "ARS"
            Case "AW"
                sReturnCurrency = "AWG"
            Case "BB"
                sReturnCurrency = "BBD"
            Case "BL"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "BH"
                sReturnCurrency = "BHD"
            Case "BM"
                sReturnCurrency = "BMD"
            Case "GF"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "GG"
                sReturnCurrency = "GBP"
                bIsSEPACountry = False
            Case "GI"
                ' Gibraltar is the one branch returning "GIP"; the flag is True and IsSEPACurrency
                ' also accepts "GIP".
                sReturnCurrency = "GIP"
                bIsSEPACountry = True
            Case "GP"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "JE"
                sReturnCurrency = "GBP"
                bIsSEPACountry = False
            Case "IM"
                sReturnCurrency = "GBP"
                bIsSEPACountry = False
            Case "MC"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "MF"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "MQ"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "PM"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "YT"
                sReturnCurrency = "EUR"
                bIsSEPACountry = True
            Case "IN"
                'INDIA - No IBAN, but from Nov. 13 we need to create a XML Pain2.001.3 for reports to the Central Bank
                sReturnCurrency = "INR"
                ' India gets a currency but stays non-SEPA, same as the default.
                bIsSEPACountry = False
            Case Else
                ' "XXX" marks an unmatched country; the flag keeps the False set earlier.
                sReturnCurrency = "XXX"
        End Select

        Return sReturnCurrency

    End Function
    ''' <summary>
    ''' Returns True only for an exact match against a fixed list of codes. The argument is ByRef
    ''' but never changed. The list accepts "EEK", "LVL", "LTL" and "BGL", which
    ''' FindDomesticCurrency never returns, and leaves out several codes it does return, for example
    ''' "AUD" and "HRK". Since Or does not short-circuit, every comparison runs on every call.
    ''' </summary>
    Public Function IsSEPACurrency(ByRef sCurrencyCode As String) As Boolean

        If sCurrencyCode = "EUR" Or sCurrencyCode = "NOK" Or sCurrencyCode = "CHF" Or sCurrencyCode = "CZK" Or sCurrencyCode = "DKK" _
            Or sCurrencyCode = "EEK" Or sCurrencyCode = "GBP" Or sCurrencyCode = "HUF" Or sCurrencyCode = "ISK" Or sCurrencyCode = "LVL" _
            Or sCurrencyCode = "LTL" Or sCurrencyCode = "PLN" Or sCurrencyCode = "RON" Or sCurrencyCode = "SEK" Or sCurrencyCode = "GIP" _
            Or sCurrencyCode = "BGL" Or sCurrencyCode = "BGN" Then
            Return True
        Else
            Return False
        End If

    End Function

End Module
