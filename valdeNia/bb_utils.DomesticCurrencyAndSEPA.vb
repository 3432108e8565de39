Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module bb_utils

    ''' <summary>
    ''' The SEPA flag set here comes from its own table, separate from IsSEPACountry. For example,
    ''' BL, MF, PM and YT set it True here but get False there, and AD gets "XXX" here but True
    ''' there. Change both when adding a country.
    ''' </summary>
    Public Function FindDomesticCurrency(ByVal sCountryCode As String, Optional ByRef bIsSEPACountry As Boolean = False) As String
        ' When sending Foreign Payments from Bank.
        ' ****************************************************
        ' Purpose of Function: Find the domestic currency for a
        '  given country
        ' SEPACountries are defined as the PaymentDomain SEPA
        ' of the Western banking world.
        ' These are common in Euro, mostly, but others are possible
        ' Returns: "XXX" if no domestic currency is found
        ' **********************************************************************************
        Dim sCurrencyCode As String

        ' Every branch of the Select assigns a code, so this initial value is never returned.
        sCurrencyCode = vbNullString
        ' The flag is ByRef, so the caller's earlier value is cleared first. Cases that never set
        ' it, such as AU or JP, therefore report False.
        bIsSEPACountry = False

        ' Option Compare Text makes this match case-insensitive, so "de" and "De" behave like
        ' "DE". An empty or Nothing code matches no case and falls to Case Else.
        Select Case sCountryCode
            Case "AT" ' Austria
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "BE" ' Belgia
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "CY"
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "DE" ' Germany
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "ES" ' Spain
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "FI" ' Finland
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "FR" ' France
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "GR" ' Greece
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "IE" ' Ireland
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "IT" ' Italy
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "LU" 'Luxemburg
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "MT"
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "NO"
                sCurrencyCode = "NOK"
                bIsSEPACountry = True
            Case "NL"
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "PT"
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "SI"
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "SK"
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "LV"  ' Latvia
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "LT"
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "EE"
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "AU" ' Australia
                sCurrencyCode = "AUD"
            Case "BG" ' Bulgaria
                sCurrencyCode = "BGN"
                bIsSEPACountry = True
            Case "CA" ' Canada
                ' This value is two three-letter codes joined together, so an equality test
                ' against "CAD" or "USD" alone does not match it.
                sCurrencyCode = "CADUSD"
            Case "CH" ' Switzerland
                sCurrencyCode = "CHF"
                bIsSEPACountry = True
            Case "CZ"
                sCurrencyCode = "CZK"
                bIsSEPACountry = True
            Case "DK"
                sCurrencyCode = "DKK"
                bIsSEPACountry = True
            Case "GB" ' UK
                sCurrencyCode = "GBP"
                ' This only repeats the reset at the top. A True here would change routing for GB.
                bIsSEPACountry = False
            Case "HK" ' Honkong
                sCurrencyCode = "HKD"
            Case "HR"
                sCurrencyCode = "HRK"
                bIsSEPACountry = True
            Case "HU"
                sCurrencyCode = "HUF"
                bIsSEPACountry = True
            Case "IS" ' Iceland
                sCurrencyCode = "ISK"
                bIsSEPACountry = True
            Case "LI" ' Lichtenstein
                sCurrencyCode = "CHF"
                bIsSEPACountry = True
            Case "JP" ' Japan
                sCurrencyCode = "JPY"
            Case "NZ" ' New Szealand
                sCurrencyCode = "NZD"
            Case "PL"
                sCurrencyCode = "PLN"
                bIsSEPACountry = True
            Case "RO" ' Romania
                sCurrencyCode = "RON"
                bIsSEPACountry = True
            Case "SE" ' Sweden
                sCurrencyCode = "SEK"
                bIsSEPACountry = True
            Case "SG" ' Singapore
                sCurrencyCode = "SGD"
            Case "US" 'USA
                sCurrencyCode = "USD"
            Case "AE"
                sCurrencyCode = "AED"
            Case "AN"
                sCurrencyCode = "ANG"
            Case "AR" ' Argentina
                sCurrencyCode = "ARS"
            Case "AW" ' Aruba
                sCurrencyCode = "AWG"
            Case "BB" ' Barbados
                sCurrencyCode = "BBD"
            Case "BL" ' Saint Barthélemy
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "BH" ' Bahrein
                sCurrencyCode = "BHD"
            Case "BM" ' Bermuda
                sCurrencyCode = "BMD"
            Case "GF" ' French Guiana
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "GG" ' Guernsey, Isle of
                sCurrencyCode = "GBP"
                bIsSEPACountry = False
            Case "GI" ' Gibraltar
                sCurrencyCode = "GIP"
                bIsSEPACountry = True
            Case "GP" ' Guadaloupe
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "JE" ' Jersey, Isle of
                sCurrencyCode = "GBP"
                bIsSEPACountry = False
            Case "IM" ' Isle of Man
                sCurrencyCode = "GBP"
                bIsSEPACountry = False
            Case "MC" ' Monaco
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "MF" ' Saint Martin
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "MQ" ' Martinique
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "PM" ' Saint-Pierre and Miquelon
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "YT" ' Mayotte
                sCurrencyCode = "EUR"
                bIsSEPACountry = True
            Case "IN" ' India
                sCurrencyCode = "INR"
                bIsSEPACountry = False
            ' Every code not listed, including an empty one, returns "XXX" rather than an empty
            ' string, so callers can test for that one value.
            Case Else
                ' DO NOT return any valid domestic currency. We'll then force the
                '  payer to open an account in some foreign country
                sCurrencyCode = "XXX"
        End Select

        ' The result is always a listed code or "XXX", never empty.
        FindDomesticCurrency = sCurrencyCode

    End Function
    ''' <summary>
    ''' The argument is only read, even though it is passed ByRef. Because of Option Compare Text,
    ''' "eur" matches too. Or evaluates every test, which has no side effect since each is a plain
    ''' comparison.
    ''' </summary>
    Public Function IsSEPACurrency(ByRef sCurrencyCode As String) As Boolean
        ' Is the currency one of the commonly accepted SEPA currencies

        If sCurrencyCode = "EUR" Or _
            sCurrencyCode = "NOK" Or _
            sCurrencyCode = "CHF" Or _
            sCurrencyCode = "CZK" Or _
            sCurrencyCode = "DKK" Or _
            sCurrencyCode = "EEK" Or _
            sCurrencyCode = "GBP" Or _
            sCurrencyCode = "HUF" Or _
            sCurrencyCode = "ISK" Or _
            sCurrencyCode = "LVL" Or _
            sCurrencyCode = "LTL" Or _
            sCurrencyCode = "PLN" Or _
            sCurrencyCode = "RON" Or _
            sCurrencyCode = "SEK" Or _
            sCurrencyCode = "GIP" Or _
            sCurrencyCode = "BGL" Or _
            sCurrencyCode = "BGN" Then
            ' GBP is accepted here even though GB, GG, JE and IM are False in both country
            ' functions, so a currency check and a country check can disagree.
            IsSEPACurrency = True
        Else
            IsSEPACurrency = False

        End If

    End Function
    ''' <summary>
    ''' The list here is kept apart from the flags in FindDomesticCurrency, so the two can give
    ''' different answers for the same code.
    ''' </summary>
    Public Function IsSEPACountry(ByVal sCountryCode As String) As Boolean

        Dim bReturnValue As Boolean

        bReturnValue = False
        ' Comparison is case-insensitive under Option Compare Text. Codes not listed, including
        ' empty, keep the False set above.
        Select Case sCountryCode
            Case "AD" 'andorra
                bReturnValue = True
            Case "AT" 'Austria
                bReturnValue = True
            Case "BA" 'Bosnia and Herzegovina
                bReturnValue = True
            Case "BE" 'Belgium
                bReturnValue = True
            Case "BG" 'Bulgaria
                bReturnValue = True
            Case "CH" 'Switzerland
                bReturnValue = True
            Case "CY" 'Cyprus
                bReturnValue = True
            Case "CZ" 'Czech
                bReturnValue = True
            Case "DE" 'Deutschland
                bReturnValue = True
            Case "DK" 'Denmark
                bReturnValue = True
            Case "EE" 'Eesti
                bReturnValue = True
            Case "ES" 'Spania
                bReturnValue = True
            Case "FI" 'Finnland
                bReturnValue = True
            Case "FR" 'Frankrike
                bReturnValue = True
            Case "FO" 'Færøyene
                bReturnValue = True
            Case "GB" 'Storbritannia
                ' Listing GB with False gives the same result as leaving it out. It records that
                ' the country was considered and kept outside.
                bReturnValue = False
            Case "GF" 'French Guyane
                bReturnValue = True
            Case "GG" 'Guernsey (Island of)
                'Not in EU, but share EU suppliers
                'Handles GBP as UK
                bReturnValue = False
            Case "GI" 'Gibraltar
                bReturnValue = True
            Case "GL" 'Grønland
                bReturnValue = True
            Case "GP" 'Guadeloupe
                bReturnValue = True
            Case "GR" 'Hellas
                bReturnValue = True
            Case "HU" 'Hungary
                bReturnValue = True
            Case "IE" 'Ireland
                bReturnValue = True
            Case "IM" 'Isle of Man
                bReturnValue = False
            Case "IS" 'Island,
                bReturnValue = True
            Case "IT" 'Italia
                bReturnValue = True
            Case "HR" 'Kroatia
                bReturnValue = True
            Case "JE" 'Jersey (Island of)
                'Not part of EU, but share EU suppliers
                'Handles GBP as UK
                bReturnValue = False
            Case "LU" 'Luxembourg
                bReturnValue = True
            Case "LI" 'Liechtenstein
                bReturnValue = True
            Case "LV" 'Latvia
                bReturnValue = True
            Case "LT" 'Lithuania
                bReturnValue = True
            Case "MC" 'Monaco
                bReturnValue = True
            Case "ME"
                bReturnValue = True
            Case "MK" 'Macedonia
                bReturnValue = True
            Case "MT" 'Malta
                bReturnValue = True
            Case "MU" 'Mauritius
                ' MU is False, the same as any unlisted code.
                bReturnValue = False
            Case "MQ" 'Martinique
                bReturnValue = True
            Case "NL" 'Nederland
                bReturnValue = True
            Case "NO" 'Norge
                bReturnValue = True
            Case "PL" 'Polen
                bReturnValue = True
            Case "PT" 'Portugal
                bReturnValue = True

            Case "RO" 'Romania
                bReturnValue = True
            Case "RE" 'Réunion
                bReturnValue = True
            Case "SI" 'Slovenia
                bReturnValue = True
            Case "SK" 'Slovakia
                bReturnValue = True
            Case "SE" 'Swedn
                bReturnValue = True
            Case "TN" 'Tunisia
                bReturnValue = True
        End Select

        Return bReturnValue

    End Function

End Module
