' Turns payment-file status codes into readable Swedish or Norwegian message texts, with one
' lookup function per return format: Bankgirot, Telepay (BETFOR records) and the format handled by
' LevBetStatusTxts. Each function is a single Select Case over exact code strings that returns the
' chosen text, with no shared state and no required call order. Option Compare Text makes the Case
' string tests use text comparison instead of binary comparison. The functions differ in which
' zero-padded forms they accept and in what they return for an unknown code, so one code string
' can give different texts depending on which function the caller picks.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module bb_utils

    ''' <summary>
    ''' Declared at module level, so a single instance is shared by all code in bb_utils across its
    ''' partial parts.
    ''' </summary>
    Private oCertificate As System.Security.Cryptography.X509Certificates.X509Certificate2

    ''' <summary>
    ''' Codes must arrive as four-digit, zero-padded strings such as "0013"; "13" matches no Case.
    ''' The parameter is ByRef, but the function never assigns it, so the caller's variable keeps
    ''' its value.
    ''' </summary>
    Public Function BankgirotStatusTxts(ByRef sStatusCode As String) As String
        ' Starts empty and there is no Case Else below, so any code not listed (for example "0099"
        ' or "13") comes back as an empty string rather than an error text.
        Dim sString As String = ""

        Select Case sStatusCode
            ' "0000" does not mean success here: it gives a text pointing the reader to the
            ' preceding record, so the real reason sits on another record.
            Case "0000"
                sString = "Se føregående post"
            Case "0013"
                sString = "Mottagarens bankkonto är felaktigt."
            Case "0014"
                sString = "Valutakoden är felaktig. Angiven valuta är ej tillåten."
            Case "0015"
                sString = "Beloppet är inte numeriskt. Beloppet innehåller annat än siffror."
            Case "0025"
                sString = "Bankgironumret är avregistrerat."
            ' Compare LevBetStatusTxts, where "0025" gives an amount-too-large text instead of
            ' this deregistered-bankgiro text; the code's meaning depends on the file format.
            Case "0035"
                sString = "Bankgironumret saknar mottagarkonto. Kontot är avslutat hos banken."
            Case "0038"
                sString = "Mottagarens bankkonto är inte numeriskt."
            Case "0040"
                sString = "Bankgironummer saknar avsändarkonto."
            Case "0041"
                sString = "Betalningsuppdraget har kommit in för sent."
            Case "0042"
                sString = "Mottagarens bankgironummer är felaktigt."
            Case "0043"
                sString = "Mottagarens clearingnummer är felaktigt."
            Case "0044"
                sString = "Mottagarens bankgironummer är inte numeriskt."
            Case "0046"
                sString = "Bankkonto saknas för kontoinsättning."
            Case "0050"
                sString = "Mottagarposten innehåller inget bankgironummer eller utbetalarnummer."
            Case "0051"
                sString = "Utbetalningsnumret är felaktigt."
            Case "0052"
                sString = "Felaktig valuta för kontantutbetalning."
            Case "0055"
                sString = "Betalning godkänd, övertalig(a) informationspost(er) avvisas."
            Case "0056"
                sString = "Avdrag/kredifaktura går ej att skicka till bankgironummer som tillhör Skatteverket."
            Case "0057"
                sString = "Avdragsdag felaktig. Avdragsdagen saknas eller är fel."
            Case "0058"
                sString = "Första bevakningsdag felaktig."
            Case "0059"
                sString = "Sista bevakningsdag felaktig."
            Case "0064"
                sString = "Orimligt datum. Datum finns ej i kalendern."
            Case "0082"
                sString = "Stoppad vid täckningskontroll."
            Case "0110"
                sString = "Mottagarens namn och/eller adress saknas."
            Case "0124"
                sString = "Fel i OCR-numret; felaktig längd."
            Case "0126"
                sString = "Kontoinsättning till bank som ej är ansluten till Bankgirot."
            Case "0130"
                sString = "Fel i OCR-numret; felaktig checksiffra. OCR-referensnumret är fel."
            Case "0148"
                sString = "Avtal saknas för angiven valuta."
            Case "0152"
                sString = "Avdragspost avvisad, sista betalningsdag passerad."
            Case "0153"
                sString = "Ursprungligt belopp. Sista bevakningsdag är uppnådd."
            Case "0155"
                sString = "Betalning avvisad pga att avdragsbeloppet är större än betalning eller olika kontonummer/adresser."
            Case "0156"
                sString = "Avdragsbelopp är större än betalning eller olika kontonr/adresser."
            Case "0302"
                sString = "Obligatorisk transkod saknas. Giltiga transaktionskoder saknas."
            Case "0303"
                sString = "Posterna inkom i fel ordning."
        End Select

        ' The result is the matched text, or the empty initial value when no Case matched.
        Return sString

    End Function
    ''' <summary>
    ''' Telepay codes are plain numeric strings without a fixed width. Only "0", "1" and "2" also
    ''' accept a two-digit padded form, so "5" and "05" both fall through to the unknown-code text.
    ''' </summary>
    Public Function TelepayStatusTxts(ByRef sStatusCode As String) As String
        ' Every path below assigns sString, because Case Else supplies a default, so this initial
        ' value is never returned.
        Dim sString As String = ""

        ' Cases are checked in order and the first match wins, and each value appears once, so
        ' reordering the Cases does not change any result.
        Select Case sStatusCode
            ' "-1" is not a bank code: per its own comment, the system sets it when a payment was
            ' removed on the user's side.
            Case "-1"
                sString = "Bruker har slettet betalingen" '-- Statuskode satt av systemet til å indikere leverandør har gjort
            ' A code of zero marks a record that is itself fine but sits in a rejected file; "0"
            ' and "00" give the same text.
            Case "0", "00"
                sString = "Filen er avvist, men ingen feil i denne recorden.."
            ' "1" and "2" name the return type (receipt return and settlement return) rather than
            ' an error.
            Case "1", "01"
                sString = "Mottaksretur"
            Case "2", "02"
                sString = "Avregningsretur"
            ' Codes 10 to 47 are record-level content errors; the numbering has gaps (23, 24, 31
            ' to 33), and those values get the unknown-code text.
            Case "10"
                sString = "Feil  i foretaksnummer."
            Case "11"
                sString = "Endring/sletting ikke tillatt."
            Case "12"
                sString = "Totalsum fakturaer/kreditnotaer må ikke være mindre en 0."
            Case "13"
                sString = "Løpenummer finnes ikke eller ugyldig."
            Case "14"
                sString = "Transaksjonstype kan ikke endres i BETFOR21."
            Case "15"
                sString = "Manglende debet/kredit kode"
            Case "16"
                sString = "Blanding av strukturert og ustrukturert meldingsinformasjon ikke mulig"
            Case "17"
                sString = "Feil bruk av KID / ugyldig KID"
            Case "18"
                sString = "Mottaker krever gyldig KID"
            Case "19"
                sString = "Kredit kontonummer ikke gyldig."
            Case "20"
                sString = "Debet kontonummer ugyldig."
            Case "21"
                sString = "Feil i betalingsdato."

            Case "22"
                sString = "Ref.nummer finnes ikke eller ugyldig."
            Case "25"
                sString = "Utløpt passord (passord for gammelt)"
            Case "26"
                sString = "Operatør sperret."
            Case "27"
                sString = "Feil passord."
            Case "28"
                sString = "Operatør ikke autorisert."
            Case "29"
                sString = "Ugyldig operatørnummer."
            Case "30"
                sString = "Ugyldig versjonsnummer i Betfor00."
            Case "34"
                sString = "Feil i navn/adresse felt."
            Case "35"
                sString = "Feil valutasort"
            Case "36"
                sString = "Feil i avtalt kurs/terminkurs"
            Case "37"
                sString = "Feil i sjekk kode"
            Case "38"
                sString = "Feil i omkostningskode"
            Case "39"
                sString = "Feil i varslingsanvisning"
            Case "40"
                sString = "Feil i hasteangivelse"
            Case "41"
                sString = "Feil i betalingsartkode"
            Case "42"
                sString = "Feil i beløp"
            Case "43"
                sString = "Betalingsartkode 'Beløpet gjelder' må fylles ut"
            Case "44"
                sString = "Feil mottagers landkode."
            Case "45"
                sString = "SWIFT-adresse feil utfylt"
            Case "46"
                sString = "Bankkode feil utfyllt"
            Case "47"
                sString = "Feil i produksjonsdato"
            ' "70" opens the cancellation group that runs to "75", and "80" onward are service
            ' status codes, as the inline markers note.
            Case "70"
                sString = "Kansellert av banken."
                '-- Kanselleringskoder
            Case "71"
                sString = "Kansellert på grunn av manglende dekning."
            Case "72"
                sString = "Foreldet uhevet Giro Utbetaling"
            Case "73"
                sString = "Mottakers konto er oppgjort"
            Case "74"
                sString = "Kansellert on-line av kunde. "
            Case "75"
                sString = "Kanselleringsmelding innsendt av kunde"
                '-- SERVICESTATUSKODER
            Case "80"
                sString = "Feil i sekvenskontrollfelt."
            Case "81"
                sString = "Feil oppbygd batch."
            Case "82"
                sString = "Ugyldig transaksjonskode."
            Case "83"
                sString = "Seglfeil."
            Case "84"
                sString = "Ny sigillnøkkel mangler"

            Case "85"
                sString = "Feil oppbygd oppdrag"
            Case "86"
                sString = "BETFOR etterfølges ikke av tilstrekkelig antall records."
            Case "87"
                sString = "Mangler/feil i BETFOR99"
            Case "88"
                sString = "Mangler/feil i BETFOR00"
            Case "89"
                sString = "Summeringsfeil av antall records innenfor en batch (BETFOR99)."
            Case "90"
                sString = "Sekvensfeil i AH-sekvens (applikasjonsheader)"
            Case "91"
                sString = "Ukjent AH-RUTINE-ID."
            Case "92"
                sString = "Feil i AH-TRANS-DATO."
            Case "95"
                sString = "Ugyldig divisjon"
            ' Three-digit codes such as "101" and "110" need no padding, because matching is on
            ' the exact string given.
            Case "101"
                sString = "Ugyldig klient"
            Case "110"
                sString = "Innbetaling er slettet"
            ' Any unlisted code, including an empty string, maps to "Ukjent feil" (unknown error)
            ' rather than an empty result.
            Case Else
                sString = "Ukjent feil"
        End Select

        Return sString

    End Function
    ''' <summary>
    ''' Unlike the other two functions, this one takes its code ByVal and always returns a non-empty
    ''' text. Codes are four-digit zero-padded strings, except zero, which is accepted at any width
    ''' from one to four digits.
    ''' </summary>
    Public Function LevBetStatusTxts(ByVal sStatusCode As String) As String
        ' Left without an initial value because every Case, including Case Else, assigns it before
        ' the Return.
        Dim sString As String

        Select Case sStatusCode
            ' A zero code in one to four digits maps to the same Norwegian "record fine, file
            ' rejected" text used by TelepayStatusTxts, not the "see preceding record" text that
            ' BankgirotStatusTxts gives for "0000".
            Case "0", "00", "000", "0000"
                sString = "Filen er avvist, men ingen feil i denne recorden.."
            ' This Case comes before "0013", but because each value appears only once, the order
            ' does not change any result.
            Case "0025"
                sString = "Betalningen innehåller ett för stort belopp"
            Case "0013"
                sString = "Mottagarens bankkonto är felaktigt."
            Case "0014"
                sString = "Valutakoden är felaktig eller mottagarens bank kan inte hantera valutan"
            Case "0015"
                sString = "Beloppet är inte numeriskt."
            Case "0018"
                sString = "Beloppet är noll"

            Case "0035"
                sString = "Bankgironumret saknar mottagarkonto."

            Case "0038"
                sString = "Mottagarens bankkonto är inte numeriskt."
            Case "0041"
                sString = "Betalningsuppdraget har kommit in för sent."
            Case "0042"
                sString = "Mottagarens bankgironummer är felaktigt."
            Case "0043"
                sString = "Mottagarens clearingnummer är felaktigt."
            Case "0044"
                sString = "Mottagarens bankgironummer är inte numeriskt."
            Case "0046"
                sString = "Bankkonto saknas för kontoinsättning."

            Case "0050"
                sString = "Mottagare saknas."
            Case "0051"
                sString = "Utbetalningsnumret är felaktigt."

            Case "0052"
                sString = "Felaktig valuta för kontantutbetalning."
            Case "0055"
                sString = "Betalning godkänd, övertalig(a) informationspost(er) avvisas."
            Case "0056"
                sString = "Avdrag/kredifaktura går ej att skicka till bankgironummer som tillhör Skatteverket."
            Case "0057"
                sString = "Avdragsdag felaktig."
            Case "0058"
                sString = "Första bevakningsdag felaktig."
            Case "0059"
                sString = "Sista bevakningsdag felaktig."
            Case "0064"
                sString = "Orimligt datum."
            ' Codes such as "0081", "0111", "0113", "0147" and "0149" concern PlusGiro and appear
            ' only in this function, not in BankgirotStatusTxts.
            Case "0081"
                sString = "Mottgrens pgnr saknas i Bankgirots register."
            Case "0082"
                sString = "Stoppad vid täckningskontroll. Kontakta din bank."
            Case "0110"
                sString = "Mottagarens namn och/eller adress saknas."
            Case "0111"
                sString = "Mottagarens PGnr är inte numerisk."
            Case "0113"
                sString = "Felaktig PlusGirobetalning."
            Case "0124"
                sString = "Fel i OCR-numret; felaktig längd."
            Case "0126"
                sString = "Kontoinsättning till bank som ej är ansluten till Bankgirot."
            Case "0130"
                sString = "Fel i OCR-numret; felaktig checksiffra."
            Case "0147"
                sString = "Felaktig valuta för PlusGirobetalning."
            Case "0148"
                sString = "Avtal saknas för angiven valuta."
            Case "0149"
                sString = "Avsändande bank saknar avtal för PlusGirokonto"
            Case "0152"
                sString = "Avdragspost avvisad, sista betalningsdag passerad."
            Case "0153"
                sString = "Ursprungligt belopp. Sista bevakningsdag är uppnådd."
            Case "0155"
                ' The same "0155" code gives a longer deduction-related text in
                ' BankgirotStatusTxts, so callers get different wording per format.
                sString = "Betalning avvisad, pga efterkommande post."
            Case "0156"
                sString = "Avdragsbelopp är större än betalning eller olika kontonr/adresser."
            Case "0302"
                sString = "Obligatorisk transkod saknas."
            Case "0303"
                sString = "Posterna inkom i fel ordning."
            ' The unknown-code text here is spelled "Ukjend fel", which differs from the Telepay
            ' default "Ukjent feil", so callers that compare against a fixed default text must
            ' check for each one separately.
            Case Else
                sString = "Ukjend fel"

        End Select

        ' The result is never empty: either a listed text or the unknown-code text.
        Return sString

    End Function

End Module
