Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Partial Module bb_utils

    ''' <summary>
    ''' Converts a three-letter country code to its two-letter form: a listed code returns its table
    ''' entry, and any other input returns its first two characters. A two-letter input such as "NO"
    ''' comes back unchanged, and a longer unlisted string such as "ABCDE" is cut to "AB". The
    ''' result is not checked against any list of valid codes.
    ''' </summary>
    Public Function CountryCodesFromAlpha3ToAlpha2(ByVal alpha3 As String) As String
        ' Input is matched exactly as passed, with no trimming, so " USA" or "USA " misses every
        ' label and goes to the fallback. Unless Option Compare Text is in effect, the match is
        ' also case-sensitive, so "usa" returns "us", not "US". A Nothing argument matches no
        ' label and goes to the fallback.
        Select Case alpha3

            ' Only the first matching label runs, so adding a label that is already in this list
            ' has no effect. Entries are grouped by country name, not by code, and their order
            ' does not change any result. Entries whose two-letter form equals the first two
            ' letters of the code, such as "ALB" to "AL", give the same result as the fallback.
            ' Entries whose two-letter form differs must stay, or the fallback gives a different
            ' answer.
            Case "AFG" : Return "AF" ' Afghanistan
            Case "ALA" : Return "AX" ' Åland Islands
            Case "ALB" : Return "AL" ' Albania
            Case "DZA" : Return "DZ" ' Algeria
            Case "AND" : Return "AD" ' Andorra
            Case "AGO" : Return "AO" ' Angola
            Case "AIA" : Return "AI" ' Anguilla
            Case "ATA" : Return "AQ" ' Antarctica
            Case "ATG" : Return "AG" ' Antigua and Barbuda
            Case "ARG" : Return "AR" ' Argentina
            Case "ARM" : Return "AM" ' Armenia
            Case "ABW" : Return "AW" ' Aruba
            Case "AUS" : Return "AU" ' Australia
            ' This is one case where the fallback would be wrong: without this entry, "AUT" would
            ' return "AU", which the entry above gives for "AUS".
            Case "AUT" : Return "AT" ' Austria
            Case "AZE" : Return "AZ" ' Azerbaijan
            Case "BHS" : Return "BS" ' Bahamas
            Case "BHR" : Return "BH" ' Bahrain
            Case "BGD" : Return "BD" ' Bangladesh
            Case "BRB" : Return "BB" ' Barbados
            Case "BLR" : Return "BY" ' Belarus
            Case "BEL" : Return "BE" ' Belgium
            Case "BLZ" : Return "BZ" ' Belize
            Case "BEN" : Return "BJ" ' Benin
            Case "BMU" : Return "BM" ' Bermuda
            Case "BTN" : Return "BT" ' Bhutan
            Case "BOL" : Return "BO" ' Bolivia
            Case "BES" : Return "BQ" ' Bonaire, Sint Eustatius and Saba
            Case "BIH" : Return "BA" ' Bosnia And Herzegovina
            Case "BWA" : Return "BW" ' Botswana
            Case "BVT" : Return "BV" ' Bouvet Island
            Case "BRA" : Return "BR" ' Brazil
            Case "IOT" : Return "IO" ' British Indian Ocean Territory
            Case "BRN" : Return "BN" ' Brunei Darussalam
            Case "BGR" : Return "BG" ' Bulgaria
            Case "BFA" : Return "BF" ' Burkina Faso
            Case "BDI" : Return "BI" ' Burundi
            Case "CPV" : Return "CV" ' Cape Verde
            Case "KHM" : Return "KH" ' Cambodia
            Case "CMR" : Return "CM" ' Cameroon
            Case "CAN" : Return "CA" ' Canada
            ' Here the two-letter form shares no leading letter with the code, so only this entry
            ' yields "KY"; the fallback would give "CY", which is the result for "CYP".
            Case "CYM" : Return "KY" ' Cayman Islands
            Case "CAF" : Return "CF" ' Central African Republic
            Case "TCD" : Return "TD" ' Chad
            Case "CHL" : Return "CL" ' Chile
            Case "CHN" : Return "CN" ' China
            Case "CXR" : Return "CX" ' Christmas Island
            Case "CCK" : Return "CC" ' Cocos (Keeling) Islands
            Case "COL" : Return "CO" ' Colombia
            Case "COM" : Return "KM" ' Comoros
            Case "COG" : Return "CG" ' Congo (Brazzaville)
            Case "COD" : Return "CD" ' Congo, Democratic Republic of the
            Case "COK" : Return "CK" ' Cook Islands
            Case "CRI" : Return "CR" ' Costa Rica
            Case "HRV" : Return "HR" ' Croatia (Hrvatska)
            Case "CUB" : Return "CU" ' Cuba
            Case "CUW" : Return "CW" ' Curacao
            Case "CYP" : Return "CY" ' Cyprus
            Case "CZE" : Return "CZ" ' Czech Republic
            Case "DNK" : Return "DK" ' Denmark
            Case "DJI" : Return "DJ" ' Djibouti
            Case "DMA" : Return "DM" ' Dominica
            Case "DOM" : Return "DO" ' Dominican Republic
            Case "ECU" : Return "EC" ' Ecuador
            Case "EGY" : Return "EG" ' Egypt
            Case "SLV" : Return "SV" ' El Salvador
            Case "GNQ" : Return "GQ" ' Equatorial Guinea
            Case "ERI" : Return "ER" ' Eritrea
            Case "EST" : Return "EE" ' Estonia
            Case "ETH" : Return "ET" ' Ethiopia
            Case "FLK" : Return "FK" ' Falkland Islands (Malvinas)
            Case "FRO" : Return "FO" ' Faroe Islands
            Case "FJI" : Return "FJ" ' Fiji
            Case "FIN" : Return "FI" ' Finland
            Case "FRA" : Return "FR" ' France
            Case "GUF" : Return "GF" ' French Guiana
            Case "PYF" : Return "PF" ' French Polynesia
            Case "ATF" : Return "TF" ' French Southern Territories
            Case "GAB" : Return "GA" ' Gabon
            Case "GMB" : Return "GM" ' Gambia
            Case "GEO" : Return "GE" ' Georgia
            Case "DEU" : Return "DE" ' Germany
            Case "GHA" : Return "GH" ' Ghana
            Case "GIB" : Return "GI" ' Gibraltar
            Case "GRC" : Return "GR" ' Greece
            Case "GRL" : Return "GL" ' Greenland
            Case "GRD" : Return "GD" ' Grenada
            Case "GLP" : Return "GP" ' Guadeloupe
            Case "GUM" : Return "GU" ' Guam
            Case "GTM" : Return "GT" ' Guatemala
            Case "GGY" : Return "GG" ' Guernsey
            Case "GIN" : Return "GN" ' Guinea
            Case "GNB" : Return "GW" ' Guinea-Bissau
            Case "GUY" : Return "GY" ' Guyana
            Case "HTI" : Return "HT" ' Haiti
            Case "HMD" : Return "HM" ' Heard and Mc Donald Islands
            Case "VAT" : Return "VA" ' Holy See (Vatican City State)
            Case "HND" : Return "HN" ' Honduras
            Case "HKG" : Return "HK" ' Hong Kong
            Case "HUN" : Return "HU" ' Hungary
            Case "ISL" : Return "IS" ' Iceland
            Case "IND" : Return "IN" ' India
            Case "IDN" : Return "ID" ' Indonesia
            Case "IRN" : Return "IR" ' Iran, Islamic Republic of
            Case "IRQ" : Return "IQ" ' Iraq
            Case "IRL" : Return "IE" ' Ireland
            Case "IMN" : Return "IM" ' Isle of Man
            Case "ISR" : Return "IL" ' Israel
            Case "ITA" : Return "IT" ' Italy
            Case "JAM" : Return "JM" ' Jamaica
            Case "JPN" : Return "JP" ' Japan
            Case "JEY" : Return "JE" ' Jersey
            Case "JOR" : Return "JO" ' Jordan
            Case "KAZ" : Return "KZ" ' Kazakhstan
            Case "KEN" : Return "KE" ' Kenya
            Case "KIR" : Return "KI" ' Kiribati
            Case "PRK" : Return "KP" ' Korea, Democratic Peoples Republic of
            Case "KOR" : Return "KR" ' Korea, Republic of
            Case "KWT" : Return "KW" ' Kuwait
            Case "KGZ" : Return "KG" ' Kyrgyzstan
            Case "LAO" : Return "LA" ' Lao Peoples Democratic Republic
            Case "LVA" : Return "LV" ' Latvia
            Case "LBN" : Return "LB" ' Lebanon
            Case "LSO" : Return "LS" ' Lesotho
            Case "LBR" : Return "LR" ' Liberia
            Case "LBY" : Return "LY" ' Libyan Arab Jamahiriya
            Case "LIE" : Return "LI" ' Liechtenstein
            Case "LTU" : Return "LT" ' Lithuania
            Case "LUX" : Return "LU" ' Luxembourg
            Case "MAC" : Return "MO" ' Macau
            Case "MKD" : Return "MK" ' Macedonia, The Former Yugoslav Republic of
            Case "MDG" : Return "MG" ' Madagascar
            Case "MWI" : Return "MW" ' Malawi
            Case "MYS" : Return "MY" ' Malaysia
            Case "MDV" : Return "MV" ' Maldives
            Case "MLI" : Return "ML" ' Mali
            Case "MLT" : Return "MT" ' Malta
            Case "MHL" : Return "MH" ' Marshall Islands
            Case "MTQ" : Return "MQ" ' Martinique
            Case "MRT" : Return "MR" ' Mauritania
            Case "MUS" : Return "MU" ' Mauritius
            Case "MYT" : Return "YT" ' Mayotte
            Case "MEX" : Return "MX" ' Mexico
            Case "FSM" : Return "FM" ' Micronesia, Federated States of
            Case "CIV" : Return "CI" ' Cote D'Ivoire (Ivory Coast)
            Case "MDA" : Return "MD" ' Moldova, Republic of
            Case "MCO" : Return "MC" ' Monaco
            Case "MNG" : Return "MN" ' Mongolia
            Case "MNE" : Return "ME" ' Montenegro
            Case "MAR" : Return "MA" ' Morocco
            Case "MOZ" : Return "MZ" ' Mozambique
            Case "MMR" : Return "MM" ' Myanmar
            Case "NAM" : Return "NA" ' Namibia
            Case "NRU" : Return "NR" ' Nauru
            Case "NPL" : Return "NP" ' Nepal
            Case "NLD" : Return "NL" ' Netherlands
            Case "NZL" : Return "NZ" ' New Zealand
            Case "NIC" : Return "NI" ' Nicaragua
            Case "NER" : Return "NE" ' Niger
            Case "NGA" : Return "NG" ' Nigeria
            Case "NIU" : Return "NU" ' Niue
            Case "NFK" : Return "NF" ' Norfolk Island
            Case "MNP" : Return "MP" ' Northern Mariana Islands
            Case "NOR" : Return "NO" ' Norway
            Case "OMN" : Return "OM" ' Oman
            Case "PAK" : Return "PK" ' Pakistan
            Case "PLW" : Return "PW" ' Palau
            Case "PSE" : Return "PS" ' Palestinian Territory, Occupied
            Case "PAN" : Return "PA" ' Panama
            Case "PNG" : Return "PG" ' Papua New Guinea
            Case "PRY" : Return "PY" ' Paraguay
            Case "PER" : Return "PE" ' Peru
            Case "PHL" : Return "PH" ' Philippines
            Case "PCN" : Return "PN" ' Pitcairn
            Case "POL" : Return "PL" ' Poland
            Case "PRT" : Return "PT" ' Portugal
            Case "PRI" : Return "PR" ' Puerto Rico
            Case "QAT" : Return "QA" ' Qatar
            Case "ROU" : Return "RO" ' Romania
            Case "RUS" : Return "RU" ' Russian Federation
            Case "RWA" : Return "RW" ' Rwanda
            Case "BLM" : Return "BL" ' Saint Barthélemy
            Case "SHN" : Return "SH" ' Saint Helena
            Case "KNA" : Return "KN" ' Saint Kitts And Nevis
            Case "LCA" : Return "LC" ' Saint Lucia
            Case "MAF" : Return "MF" ' Saint Martin (French Part)
            Case "SPM" : Return "PM" ' Saint Pierre and Miquelon
            Case "VCT" : Return "VC" ' Saint Vincent And The Grenadines
            Case "WSM" : Return "WS" ' Samoa
            Case "SMR" : Return "SM" ' San Marino
            Case "STP" : Return "ST" ' Sao Tome and Principe
            Case "SAU" : Return "SA" ' Saudi Arabia
            Case "SEN" : Return "SN" ' Senegal
            ' Here the letters are reversed: the fallback would give "SR", which is the result for
            ' "SUR".
            Case "SRB" : Return "RS" ' Serbia
            Case "SYC" : Return "SC" ' Seychelles
            Case "SLE" : Return "SL" ' Sierra Leone
            Case "SGP" : Return "SG" ' Singapore
            Case "SXM" : Return "SX" ' Sint Maarten (Dutch part)
            Case "SVK" : Return "SK" ' Slovakia
            Case "SVN" : Return "SI" ' Slovenia
            Case "SLB" : Return "SB" ' Solomon Islands
            Case "SOM" : Return "SO" ' Somalia
            Case "ZAF" : Return "ZA" ' South Africa
            Case "SGS" : Return "GS" ' South Georgia And The South Sandwich Islands
            Case "SSD" : Return "SS" ' South Sudan
            Case "ESP" : Return "ES" ' Spain
            Case "LKA" : Return "LK" ' Sri Lanka
            Case "SDN" : Return "SD" ' Sudan
            Case "SUR" : Return "SR" ' Suriname
            Case "SJM" : Return "SJ" ' Svalbard And Jan Mayen Islands
            Case "SWE" : Return "SE" ' Sweden
            Case "SWZ" : Return "SZ" ' Eswatini
            Case "CHE" : Return "CH" ' Switzerland
            Case "SYR" : Return "SY" ' Syrian Arab Republic
            Case "TWN" : Return "TW" ' Taiwan
            Case "TJK" : Return "TJ" ' Tajikistan
            Case "TZA" : Return "TZ" ' Tanzania, United Republic of
            Case "THA" : Return "TH" ' Thailand
            Case "TLS" : Return "TL" ' Timor-Leste
            Case "TGO" : Return "TG" ' Togo
            Case "TKL" : Return "TK" ' Tokelau
            Case "TON" : Return "TO" ' Tonga
            Case "TTO" : Return "TT" ' Trinidad and Tobago
            Case "TUN" : Return "TN" ' Tunisia
            Case "TUR" : Return "TR" ' Turkey
            Case "TKM" : Return "TM" ' Turkmenistan
            Case "TCA" : Return "TC" ' Turks and Caicos Islands
            Case "TUV" : Return "TV" ' Tuvalu
            Case "UGA" : Return "UG" ' Uganda
            Case "UKR" : Return "UA" ' Ukraine
            Case "ARE" : Return "AE" ' United Arab Emirates
            Case "GBR" : Return "GB" ' United Kingdom
            Case "USA" : Return "US" ' United States
            Case "URY" : Return "UY" ' Uruguay
            Case "UZB" : Return "UZ" ' Uzbekistan
            Case "VUT" : Return "VU" ' Vanuatu
            Case "VEN" : Return "VE" ' Venezuela
            Case "VNM" : Return "VN" ' Viet Nam
            Case "WLF" : Return "WF" ' Wallis And Futuna Islands
            Case "ESH" : Return "EH" ' Western Sahara
            Case "YEM" : Return "YE" ' Yemen
            Case "ZMB" : Return "ZM" ' Zambia
            Case "ZWE" : Return "ZW" ' Zimbabwe
            Case Else
                ' Left never returns more than two characters. Input shorter than two characters
                ' is returned whole, and Nothing gives an empty string, so callers cannot rely on
                ' a two-character result.
                Return Left(alpha3, 2)
        End Select
    End Function

End Module
