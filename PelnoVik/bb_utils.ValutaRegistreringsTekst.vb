' Turns a payment-purpose code into its descriptive text, choosing a Norwegian or Swedish table
' from the country code. The function keeps no state and calls nothing else, so the result depends
' only on the two arguments. A Norwegian code not in its table, or any country other than "NO" or
' "SE", gives an empty string. A Swedish code not in its table gives the goods export/import text
' instead, so the Swedish branch never returns an empty string.
Option Strict Off
Option Explicit On

Imports valdeNia.DataLayer
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography

Partial Module bb_utils

    ''' <summary>
    ''' Codes are compared as whole strings, not numbers, so "014" or " 14" does not match "14" and
    ''' gives no text. Callers must pass the code exactly as listed.
    ''' </summary>
    Function ValutaRegistreringsTekst(sCode As String, sCountryCode As String) As String
        Dim sReturnstring As String

        ' Starting from an empty string means every path that matches nothing returns "" rather
        ' than Nothing. This holds for an unknown country and for an unlisted Norwegian code.
        sReturnstring = ""
        ' With the VB string = operator, a Nothing country code compares like "", so it matches
        ' neither "NO" nor "SE" and the function returns "".
        If sCountryCode = "NO" Then

            ' The Norwegian table has no Case Else, so a code outside the listed two-character
            ' values, such as "15" or "101", leaves the result empty.
            Select Case sCode

                Case "14"
                    sReturnstring = "Kjøp/salg av varer"
                Case "26"
                    sReturnstring = "Leie"
                Case "29"
                    sReturnstring = "Annet kjøp/salg av tjenester"
                Case "31"
                    sReturnstring = "Renter"
                Case "35"
                    ' This entry returns a longer text that adds a scope note after the short
                    ' label. Callers showing it in narrow fields get the full sentence.
                    sReturnstring = "Utbytte.Omfatter utbytte på all eier-/egenkapital. Omfatter også driftstilskudd til utenlandske konsernselskaper"
                Case "38"
                    sReturnstring = "Annen kapitalavkastning"
                Case "41"
                    sReturnstring = "Kjøp/salg av fast eiendom og aktiverte rettigheter i utlandet"
                Case "43"
                    sReturnstring = "Direkteinvestering i aksjer mm."
                Case "45"
                    sReturnstring = "Direkteinvestering i annen kapital"
                Case "51"
                    sReturnstring = "Porteføljeinvestering i aksjer og verdipapirfondsandeler"
                Case "52"
                    sReturnstring = "Porteføljeinvestering i obligasjoner og sertifikater"
                Case "53"
                    sReturnstring = "Porteføljeinvestering i derivater"
                Case "71"
                    sReturnstring = "Livsforsikring/pensjon"
                Case "79"
                    sReturnstring = "Andre finansinvesteringer"
                Case "81"
                    sReturnstring = "Lønn"
                Case "82"
                    sReturnstring = "Arv, gave med mere"

            End Select

        ElseIf sCountryCode = "SE" Then

            ' Swedish codes are three-character strings. Most returned texts end with a trailing
            ' space, so callers comparing or joining these strings see that space. The cases are
            ' not in numeric order (701 comes before 401), but each value appears once, so order
            ' does not change the result.
            Select Case sCode

                ' Code "101" returns "Varuexport/import " with a trailing space. The Case Else
                ' fallback returns the same words without it, so the two cannot be compared as
                ' equal strings.
                Case "101"
                    sReturnstring = "Varuexport/import "
                Case "122"
                    sReturnstring = "Vara som ej passerat sv gräns, köp av varor i utlandet i avsikt att vidareförsälja dessa. "
                Case "473"
                    sReturnstring = "Provision vid varuförmedling "
                Case "701"
                    sReturnstring = "Finansiell leasing "
                Case "401"
                    sReturnstring = "Operationell leasing "
                Case "130"
                    sReturnstring = "Importfrakt "
                Case "131"
                    sReturnstring = "Exportfrakt "
                Case "140"
                    sReturnstring = "Fartygsfrakt "
                Case "141"
                    sReturnstring = "Flygfrakt "
                Case "142"
                    sReturnstring = "Järnvägsfrakt "
                Case "143"
                    sReturnstring = "Vägfrakt "
                Case "150"
                    sReturnstring = "Övriga transportmedel "
                Case "160"
                    sReturnstring = "Fartyg "
                Case "161"
                    sReturnstring = "Flygplan "
                Case "162"
                    sReturnstring = "Landfordon "
                Case "163"
                    sReturnstring = "Bunkring och proviantering "
                Case "173"
                    sReturnstring = "Lagrings-, speditions- och transiteringskostnader mm "
                Case "200"
                    sReturnstring = "Båt "
                Case "201"
                    sReturnstring = "Flyg "
                Case "202"
                    sReturnstring = "Tåg och buss "
                Case "221"
                    sReturnstring = "Kontokortsbetalningar "
                Case "223"
                    sReturnstring = "Övriga reseutgifter "
                Case "300"
                    sReturnstring = "Fraktförsäkring vid varuimport/export "
                Case "301"
                    sReturnstring = "Övrigt fraktförsäkring "
                Case "302"
                    sReturnstring = "Liv- och pensionsförsäkring "
                Case "303"
                    sReturnstring = "Övrig direktförsäkring "
                Case "310"
                    sReturnstring = "Återförsäkring "
                Case "321"
                    sReturnstring = "Tjänster i samband med försäkringar "
                Case "331"
                    sReturnstring = "Andra finansiella förmedlingstjänster "
                Case "402"
                    sReturnstring = "Postbefordran, kurirtjänster "
                Case "403"
                    sReturnstring = "Telekommunikation, överföring via tele-,datanät och satellit inkl radio och TV-sändning "
                Case "410"
                    sReturnstring = "Datatjänster "
                Case "411"
                    sReturnstring = "Informationstjänster "
                Case "412"
                    ' Codes "412" and "413" return only a location phrase, with no subject. The
                    ' text alone does not say what took place abroad or in Sweden.
                    sReturnstring = "I utlandet "
                Case "413"
                    sReturnstring = "I Sverige "
                Case "423"
                    sReturnstring = "Ersättning/royalty i samband med upplåtelse av rättigheter "
                Case "723"
                    sReturnstring = "Överlåtelse – köp/försäljning – av rättigheter "
                Case "470"
                    sReturnstring = "Löner och ersättning till egna anställda "
                Case "430"
                    sReturnstring = "Juridiska tjänster "
                Case "431"
                    sReturnstring = "Bokföring, revision, administration "
                Case "440"
                    sReturnstring = "Reklam och marknadsundersökning "
                Case "441"
                    sReturnstring = "Forskning och utveckling "
                Case "442"
                    sReturnstring = "Arkitekt-, ingenjörs- och andra tekniska tjänster "
                Case "450"
                    sReturnstring = "Jord- och skogsbruk "
                Case "451"
                    sReturnstring = "Mineral, olja och gas "
                Case "452"
                    sReturnstring = "Miljötjänster "
                Case "460"
                    sReturnstring = "Produktion av film, ljudinspeln, radio- och TVprogram m.m. "
                Case "461"
                    sReturnstring = "Övrig kultur, rekreation "
                Case "462"
                    sReturnstring = "Övriga tjänster "
                Case "510"
                    sReturnstring = "U-länder "
                Case "520"
                    sReturnstring = "Europeiska Unionen "
                Case "540"
                    sReturnstring = "Övrig intl organisation "
                Case "550"
                    sReturnstring = "Arbetsinkomst intjänad utanför hemlandet "
                Case "551"
                    sReturnstring = "Emigration/immigration "
                Case "552"
                    sReturnstring = "Mervärdesskatt "
                Case "553"
                    sReturnstring = "Arv "
                Case "560"
                    sReturnstring = "Övriga transfereringar "
                Case "600"
                    sReturnstring = "Aktier, andelar mm "
                Case "601"
                    ' The same text is returned for more than one code, for example "601" and
                    ' "603". The code cannot be recovered from the text.
                    sReturnstring = "Lånetransaktion inom koncern "
                Case "801"
                    sReturnstring = "Ränta på lån inom koncern "
                Case "900"
                    sReturnstring = "Utdelning till utl ägare "
                Case "602"
                    sReturnstring = "Aktier, andelar, aktieägartillskott mm. "
                Case "603"
                    sReturnstring = "Lånetransaktion inom koncern "
                Case "803"
                    sReturnstring = "Ränta på lån inom koncern "
                Case "902"
                    sReturnstring = "Utdelning från direktinvesteringsföretag i utlandet"
                Case "620"
                    ' "620", "622", "631" and "633" all return "Köp och försäljning ", and
                    ' "910"/"912" both return "Utdelning ". Any reverse lookup from text to code
                    ' would be ambiguous.
                    sReturnstring = "Köp och försäljning "
                Case "910"
                    sReturnstring = "Utdelning "
                Case "622"
                    sReturnstring = "Köp och försäljning "
                Case "912"
                    sReturnstring = "Utdelning "
                Case "631"
                    sReturnstring = "Köp och försäljning "
                Case "831"
                    ' "831", "833", "881" and "883" all return the same "Ränta " text.
                    sReturnstring = "Ränta "
                Case "633"
                    sReturnstring = "Köp och försäljning "
                Case "833"
                    sReturnstring = "Ränta "
                Case "670"
                    sReturnstring = "Optionspremier och marginalbetalningar för finansiella derivat samt realiserade värdet av derivatkontrakt vid lösen/förfall "
                Case "681"
                    sReturnstring = "Upplåning/amortering "
                Case "881"
                    sReturnstring = "Ränta "
                Case "683"
                    sReturnstring = "Upplåning/amortering "
                Case "883"
                    sReturnstring = "Ränta "
                Case "710"
                    sReturnstring = "Bostad i Sverige "
                Case "712"
                    sReturnstring = "Bostad i utlandet "
                Case "751"
                    ' This text keeps a space inside "mot parts" and a trailing ". ", and is
                    ' returned exactly as written.
                    sReturnstring = "Svenskt företags konto för utländsk mot parts räkning. "
                Case "793"
                    sReturnstring = "Övriga kapitaltransaktioner "
                Case "893"
                    sReturnstring = "Övrig ränta "
                Case "940"
                    ' Unlike most Swedish entries, this one has no trailing space. It joins two
                    ' descriptions in a single string with no separator beyond a space.
                    sReturnstring = "Växling i utlandet av belopp som först förts ut, och efter växling åter tagits hem Nettning, betalning av nettobelopp efter kvittning"

                ' Any Swedish code not listed above, including "" or Nothing, lands here. For
                ' example, "999" with "SE" returns "Varuexport/import". An unknown Swedish code is
                ' therefore indistinguishable from a real goods export/import entry, except for
                ' the missing trailing space.
                Case Else
                    sReturnstring = "Varuexport/import"

            End Select

        End If

        ' The value returned is one of the literals above or the initial "". It is never Nothing,
        ' so callers can use string members on it without a null check.
        Return sReturnstring

    End Function

End Module
