' Translates a Telepay status code, given as a string, into a Norwegian description for display. A
' single Select Case compares the code against fixed string literals, so matching is exact text
' matching and no numeric conversion happens. Any code not listed gives the generic "Ukjent feil"
' text. The function has no state and can be called in any order.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.IO 'Used by StreamReader
Imports DGVPrinterHelper 'Uses the class DGVPrinter, Helper area linked to DGVPrinterLibrary
Imports ADODB
Imports vb = Microsoft.VisualBasic
Partial Module bb_utils

    ''' <summary>
    ''' The parameter is ByRef but is only read, never assigned, so the caller's variable is left
    ''' unchanged. The return value is never empty, because every branch, including Case Else,
    ''' assigns a non-empty text.
    ''' </summary>
    Public Function TelepayStatusTxts(ByRef sStatusCode As String) As String
        Dim sTxt As String

        ' This assignment is always overwritten, since the Case Else branch catches every code
        ' that is not listed.
        sTxt = ""
        ' The cases compare strings, not numbers, so leading zeros and spaces change the result.
        ' For example, "7" and "07" both miss every case, and " 10" with a leading space falls to
        ' Case Else instead of matching "10".
        Select Case sStatusCode

            Case "-1"
                sTxt = "Bruker har slettet betalingen"
            ' Only codes 0, 1 and 2 accept both the one-digit and the zero-padded two-digit form.
            ' For every other code, the padded variant, such as "010", is not recognised.
            Case "0", "00"
                sTxt = "Filen er avvist, men ingen feil i denne recorden.."
            Case "1", "01"
                sTxt = "Mottaksretur"
            Case "2", "02"
                sTxt = "Avregningsretur"
            ' Codes 23 and 24 have no case and fall to Case Else, like the other gaps in the
            ' numbering, such as 31–33 and 48–69.
            Case "10"
                sTxt = "Feil  i foretaksnummer."
            Case "11"
                sTxt = "Endring/sletting ikke tillatt."
            Case "12"
                sTxt = "Totalsum fakturaer/kreditnotaer må ikke være mindre en 0."
            Case "13"
                sTxt = "Løpenummer finnes ikke eller ugyldig."
            Case "14"
                sTxt = "Transaksjonstype kan ikke endres i BETFOR21."
            Case "15"
                sTxt = "Manglende debet/kredit kode"
            Case "16"
                sTxt = "Blanding av strukturert og ustrukturert meldingsinformasjon ikke mulig"
            Case "17"
                sTxt = "Feil bruk av KID / ugyldig KID"
            Case "18"
                sTxt = "Mottaker krever gyldig KID"
            Case "19"
                sTxt = "Kredit kontonummer ikke gyldig."
            Case "20"
                sTxt = "Debet kontonummer ugyldig."
            Case "21"
                sTxt = "Feil i betalingsdato."
            Case "22"
                sTxt = "Ref.nummer finnes ikke eller ugyldig."
            Case "25"
                sTxt = "Utløpt passord (passord for gammelt)"
            Case "26"
                sTxt = "Operatør sperret."
            Case "27"
                sTxt = "Feil passord."
            Case "28"
                sTxt = "Operatør ikke autorisert."
            Case "29"
                sTxt = "Ugyldig operatørnummer."
            Case "30"
                sTxt = "Ugyldig versjonsnummer i Betfor00."
            Case "34"
                sTxt = "Feil i navn/adresse felt."
            Case "35"
                sTxt = "Feil valutasort"
            Case "36"
                sTxt = "Feil i avtalt kurs/terminkurs"
            Case "37"
                sTxt = "Feil i sjekk kode"
            Case "38"
                sTxt = "Feil i omkostningskode"
            Case "39"
                sTxt = "Feil i varslingsanvisning"
            Case "40"
                sTxt = "Feil i hasteangivelse"
            Case "41"
                sTxt = "Feil i betalingsartkode"
            Case "42"
                sTxt = "Feil i beløp"
            Case "43"
                sTxt = "Betalingsartkode 'Beløpet gjelder' må fylles ut"
            Case "44"
                sTxt = "Feil mottagers landkode."
            Case "45"
                sTxt = "SWIFT-adresse feil utfylt"
            Case "46"
                sTxt = "Bankkode feil utfyllt"
            Case "47"
                sTxt = "Feil i produksjonsdato"
            ' Codes in the 70s describe cancellations of individual payments, while the 80s and
            ' 90s describe file, batch or header structure errors. This grouping matters when
            ' choosing where to add a new code.
            Case "70"
                sTxt = "Kansellert av banken."
            Case "71"
                sTxt = "Kansellert på grunn av manglende dekning."
            Case "72"
                sTxt = "Foreldet uhevet Giro Utbetaling"
            Case "73"
                sTxt = "Mottakers konto er oppgjort"
            Case "74"
                sTxt = "Kansellert on-line av kunde. "
            Case "75"
                sTxt = "Kanselleringsmelding innsendt av kunde"
            Case "80"
                sTxt = "Feil i sekvenskontrollfelt."
            Case "81"
                sTxt = "Feil oppbygd batch."
            Case "82"
                sTxt = "Ugyldig transaksjonskode."
            Case "83"
                sTxt = "Seglfeil."
            Case "84"
                sTxt = "Ny sigillnøkkel mangler"
            Case "85"
                sTxt = "Feil oppbygd oppdrag"
            Case "86"
                sTxt = "BETFOR etterfølges ikke av tilstrekkelig antall records."
            Case "87"
                sTxt = "Mangler/feil i BETFOR99"
            Case "88"
                sTxt = "Mangler/feil i BETFOR00"
            Case "89"
                sTxt = "Summeringsfeil av antall records innenfor en batch (BETFOR99)."
            Case "90"
                sTxt = "Sekvensfeil i AH-sekvens (applikasjonsheader)"
            Case "91"
                sTxt = "Ukjent AH-RUTINE-ID."
            Case "92"
                sTxt = "Feil i AH-TRANS-DATO."
            Case "95"
                sTxt = "Ugyldig divisjon"
            ' This is the only three-digit code besides 110, so callers must not cut codes down to
            ' two characters.
            Case "101"
                sTxt = "Ugyldig klient"
            Case "110"
                sTxt = "Innbetaling er slettet"
            ' Empty strings and any unknown code end up here.
            Case Else
                sTxt = "Ukjent feil"
        End Select


        ' The result is returned by assigning to the function name.
        TelepayStatusTxts = sTxt

    End Function

End Module
