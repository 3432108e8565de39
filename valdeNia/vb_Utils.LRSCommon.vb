Option Compare Text
Option Strict Off
Option Explicit On
Imports Scripting
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Math
Imports System.IO
Imports System.Text

Partial Module vb_Utils
    ''' <summary>
    ''' Returns the text for StringIndex in the chosen language, with %1, %2 and %3 replaced by the
    ''' trimmed sString1 to sString3. The language is decided in this order: language.txt in the
    ''' program folder when it holds one of its four known codes, then the "Language" app setting,
    ''' then the current thread culture.
    ''' </summary>
    Public Function LRSCommon(ByVal StringIndex As Long, Optional ByVal sString1 As String = Nothing, Optional ByVal sString2 As String = Nothing, Optional ByVal sString3 As String = Nothing) As String
        ' Returns a text in the user's language
        ' Every string has four parts in different languages;
        ' A: Norwegian
        ' B: English (used when no other language applies, or the text is missing)
        ' C: Swedish
        ' D: Danish
        Dim sReturnString As String
        ' The four text variables are filled by at most one Case below, and then exactly one of
        ' them is picked by the language flags. They start as "" on every call, so the text from
        ' one call's index never carries over into a later call for another index. A language that
        ' a Case leaves unset therefore stays "" until the fallback step after the language
        ' choice.
        Dim sNorsk As String = ""
        Dim sEngelsk As String = ""
        Dim sSvensk As String = ""
        Dim sDanish As String = ""

        ' The flags are local and start False on every call. The thread culture is read from the
        ' calling thread. So when no language.txt code applies, two threads with different
        ' cultures can receive different languages for the same StringIndex in the same process.
        Dim bNorwegian As Boolean = False
        Dim bSwedish As Boolean = False
        Dim bDanish As Boolean = False

        ' Once set to a non-empty value, language.txt is never read again in this process.
        ' Editing, adding or removing the file takes effect only after a restart. The app setting
        ' and the culture, by contrast, are read again on every call at 45 and 49.
        Static sLanguage As String = ""  ' Only first time, then stay the same

        ' These are Scripting Runtime COM objects. They are created only while sLanguage is still
        ' "", which is the first call and any later call after an empty language.txt. Once
        ' sLanguage holds the file content or the no-file marker, later calls skip the file system
        ' entirely.
        Dim oFs As FileSystemObject
        Dim oTs As Scripting.TextStream

        ' Is the language defined in the configuration ?
        Dim sLanguageString As String
        ' Receives the culture name or the config value, and then possibly a short code derived
        ' from language.txt. CurrentCulture.ToString gives the culture name, such as "nb-NO". The
        ' user-interface culture (CurrentUICulture) is never consulted, so the thread's regional
        ' format culture is what decides when the config and the file do not.
        Dim sCurrentUI As String

        ' The Select Case True further down assigns this variable in every branch, so this
        ' starting value is never what the function returns.
        sReturnString = ""

        ' AppSettings returns Nothing when the key is absent. VB string equality treats Nothing as
        ' "", so a missing key and an empty value both fall through to the culture.
        sLanguageString = System.Configuration.ConfigurationManager.AppSettings("Language")

        ' A value made only of spaces is not "", so it is taken as the language itself. Because it
        ' matches none of the known codes, it yields English rather than the culture. This choice
        ' is made before the file check, so a recognised code in language.txt still replaces
        ' whatever is set here.
        If sLanguageString = "" Then
            ' use systeminformation
            sCurrentUI = Thread.CurrentThread.CurrentCulture.ToString
        Else
            ' The setting is used verbatim. Only "nb-NO", "nn-NO", "da" or "se", in any letter
            ' case, select a non-English text. Any other value, e.g. "sv" or "da-DK", gives
            ' English.
            sCurrentUI = sLanguageString
        End If

        ' New 11.11.2014
        ' If the file language.txt exists in the program folder, the language code in it decides the language
        If sLanguage = "" Then
            ' test if language.txt exists, if so, read the language code from it
            oFs = New Scripting.FileSystemObject
            ' DirectoryPath is the folder of the running executable, not the current working
            ' directory.
            If oFs.FileExists(My.Application.Info.DirectoryPath & "\language.txt") Then
                ' TristateFalse opens the file as ASCII. The whole content is compared at 71-78 as
                ' read, without trimming. A trailing line break, a space or a byte-order mark
                ' saved with the code therefore matches none of the codes, and the config or
                ' culture choice stands.
                oTs = oFs.OpenTextFile(My.Application.Info.DirectoryPath & "\language.txt", IOMode.ForReading, False, Tristate.TristateFalse)
                ' If this returns "", sLanguage stays unset and the file is opened and read again
                ' on the next call.
                If Not oTs.AtEndOfStream Then sLanguage = oTs.ReadAll()
                ' The stream is closed right after the single read, so the file is not held open
                ' between calls. The function has no error handler. If OpenTextFile or ReadAll
                ' raises an error, it passes straight to the caller, sLanguage stays "", and the
                ' next call tries the file again.
                oTs.Close()
                oTs = Nothing
                ' Clearing both references lets the COM objects be released now rather than when
                ' the call ends. On the path where the file is missing, oFs is simply left to go
                ' out of scope when the function returns.
                oFs = Nothing
            Else
                ' This value marks that the folder was checked and no file was found, so the
                ' existence test is not repeated on each call. It must differ from every code
                ' tested at 71-78.
                sLanguage = "no file"
            End If
        End If

        ' The file overrides the config and the culture only when it holds exactly one of these
        ' four codes. Any other content leaves sCurrentUI as set above. Option Compare Text makes
        ' the test ignore letter case, so "41D" works like "41d".
        If sLanguage <> "no file" Then
            ' Each test compares the entire file content, ignoring letter case. For example, a
            ' file holding exactly 414 sets sCurrentUI to "nn-NO" even when the Language setting
            ' is "da", so the file wins over the config. A file whose whole content is the phrase
            ' no file behaves like a missing file, because the outer test skips it.
            If sLanguage = "406" Then
                ' This value equals the Danish flag test below exactly. A file code therefore
                ' gives Danish even on a machine whose culture name is "da-DK", which on its own
                ' would not pass that test.
                sCurrentUI = "da"
            ElseIf sLanguage = "41d" Then
                ' The Swedish flag is keyed to the value "se". When neither the config holds "se"
                ' nor the culture name is "se", this file code is the only way to reach the
                ' Swedish texts. A culture named "sv-SE", for example, does not select Swedish by
                ' itself.
                sCurrentUI = "se"
            ElseIf sLanguage = "414" Then
                ' Mapped to "nn-NO", which 82 treats the same as "nb-NO".
                sCurrentUI = "nn-NO"
            ElseIf sLanguage = "809" Then
                ' "en" matches none of the branches at 82, so it selects English through the Else
                ' branch.
                sCurrentUI = "en"
            End If
        End If

        ' At most one flag is set here. When none is set, the Select at 1003 falls to English.
        If sCurrentUI = "nb-NO" Or sCurrentUI = "nn-NO" Then
            ' Both Norwegian culture names select the same texts. Because of Option Compare Text,
            ' "NB-no" matches as well. A neutral name such as "nb" or "no" matches neither value
            ' and ends in English.
            bNorwegian = True
        ElseIf sCurrentUI = "da" Then
            ' Matches only the bare name "da", in any letter case. A thread culture named "da-DK"
            ' fails this equality test and falls through to English unless language.txt supplies
            ' the Danish code.
            bDanish = True
        ElseIf sCurrentUI = "se" Then
            ' Only "se", in any letter case, sets this flag. The values "sv" and "sv-SE" miss it
            ' and give English.
            bSwedish = True
        Else
            ' bNorwegian is already False. Every value not matched above ends in English.
            bNorwegian = False
        End If

        ' An index without a Case leaves all four texts at the "" they were declared with. That
        ' leads to the "languagestring is missing" text at 1017.
        Select Case StringIndex

            ' Divider entries such as 10000, 20000, 30000, 40000, 41000, 45000 and 50000 are
            ' returned like any other index, as their dashed text.
            Case 10000
                sNorsk = "-------- LRS for vb_Utils --------"
                sEngelsk = "-------- LRS for vb_Utils --------"
                sSvensk = "-------- LRS for vb_Utils --------"
                sDanish = "-------- LRS for vb_Utils --------"

            ' Case 10015 and Case 20046 return the same Norwegian, Swedish and Danish text. They
            ' differ only in English, where 20046 ends with " !". Each caller picks its index
            ' independently, so editing one of them leaves the other unchanged.
            Case 10015
                sNorsk = "PelnoVik avbrytes."
                sEngelsk = "PelnoVik terminates."
                sSvensk = "PelnoVik avbryts."
                sDanish = "PelnoVik afbrydes."

            Case 10016
                sNorsk = "Kontakt din leverandør."
                sEngelsk = "Contact Your dealer."
                sSvensk = "Kontakta din leverantör."
                sDanish = "Kontakt din leverandør."

            Case 15006
                sNorsk = "PelnoVik avsluttes"
                sEngelsk = "PelnoVik terminates"
                sSvensk = "PelnoVik avslutas"
                sDanish = "PelnoVik afsluttes"

            Case 15007
                sNorsk = "Feil i filsti for databasekopi"
                sEngelsk = "Error in filepath for copy of database"
                sSvensk = "Fel i filbana för databasekopi"
                sDanish = "Feil i filsti for databasekopi"

            Case 20000
                sNorsk = "-------- LRS for BB_Utils -------"
                sEngelsk = "-------- LRS for BB_Utils -------"
                sSvensk = "-------- LRS for BB_Utils -------"
                sDanish = "-------- LRS for BB_Utils -------"

            Case 20001
                ' %1 is joined to "koden" or "code" with no space, so the caller passes a prefix.
                ' For example, sString1 "IBAN" and sString2 "NO12" give "The IBANcode, NO12, is
                ' not valid".
                sNorsk = "%1koden, %2, er ikke gyldig"
                sEngelsk = "The %1code, %2, is not valid"
                sSvensk = "%1koden %2 är ogiltig"
                sDanish = "%1koden, %2, er ikke gyldig"

            Case 20002
                sNorsk = "Kun bokstaver og tall er gyldige karakterer."
                sEngelsk = "Only letters and numbers are valid characters."
                sSvensk = "Endast bokstäver och siffror är giltiga tecken."
                sDanish = "Kun bogstaver og tal er gyldige karakterer."

            Case 20003
                sNorsk = "Lengden på feltet må være på enten 8 eller 11 posisjoner."
                sEngelsk = "The length of the field should be either 8 or 11 characters."
                sSvensk = "Fältlängden måste vara antingen 8 eller 11 teckenpositioner."
                sDanish = "Længden på feltet skal være enten 8 eller 11 tegn."

            Case 20004
                sNorsk = "Kun tall er tillatt i koden."
                sEngelsk = "Only numbers are allowed in the code."
                sSvensk = "Endast siffror tillåts i koden."
                sDanish = "Kun tal er tilladt i koden."

            ' %1 is the required length taken from sString1 after trimming. For example, sString1
            ' "11" gives the English text "The length of the code should be exactly 11 digits.".
            ' The same single placeholder is used in all four languages, so one argument serves
            ' every language.
            Case 20005
                sNorsk = "Lengden på koden må være på eksakt %1 posisjoner."
                sEngelsk = "The length of the code should be exactly %1 digits."
                sSvensk = "Kodlängden måste vara exakt %1 teckenpositioner."
                sDanish = "Længden på koden skal være på nøjagtigt %1 tegn."

            ' Many texts start with their own index as a literal prefix, such as "20006: ". That
            ' prefix is part of each language's string, not generated from StringIndex.
            ' Renumbering a Case therefore does not change the number the user sees, and all four
            ' language strings must be edited together.
            Case 20006
                sNorsk = "20006: Koden på 'indbetalingskortet' må være nummerisk."
                sEngelsk = "20006: The code on the 'indbetalingskort' must be numeric."
                ' The Swedish texts here write quoted words as ''word'', with two apostrophes.
                ' Inside a VB string literal only double quotes need doubling, so both apostrophes
                ' appear in the returned text.
                sSvensk = "20006: Koden på ''inbetalningskortet'' måste vara numerisk."
                sDanish = "20006: Koden på 'indbetalingskortet' skal være numerisk."

            Case 20007
                sNorsk = "Oppgitt kode:"
                sEngelsk = "Code stated:"
                sSvensk = "Angiven kod:"
                sDanish = "Angivet kode:"

            Case 20008
                sNorsk = "20008: Lengden på et 'indbetalingskort' med 'kortartskode' %1, er på %2 tall."
                sEngelsk = "20008: The length of a 'indbetalingskort' with 'kortartskode' %1, is %2 digits long."
                sSvensk = "20008: Längden på ett inbetalningskort med ''referensnummer'' %1 är %2 siffror."
                sDanish = "20008: Længden på et 'indbetalingskort' med 'kortartkode' %1, er på %2 tal."

            Case 20009
                ' %1 occurs more than once here; the Replace at 1019 fills in every occurrence.
                sNorsk = "20009: '%1' er ikke gyldig. Modulus-kontrollen gir en feil. Angitt '%1':"
                ' Only the English text breaks the line with vbLf before its second part. The
                ' Norwegian, Swedish and Danish texts return the whole message on a single line.
                sEngelsk = "20009: The '%1' is not valid. The modulus-check reports an error." & vbLf & "'%1' stated:"
                sSvensk = "20009: ''%1'' är ogiltigt. Modulkontrollen genererar ett fel. Angivet ''%1''':"
                sDanish = "20009: '%1' er ikke gyldig. Modulus-kontrollen giver en fejl. Angivet '%1':"

            Case 20010
                sNorsk = "20010: 'Kortartkoden' er ikke implementert i %1. Kortartkode:"
                ' The English text has no %1. A value passed as sString1 therefore shows up only
                ' in the Norwegian, Swedish and Danish versions, while the English one always
                ' reads TBI at that point.
                sEngelsk = "20010: The 'kortartkode' is not implemented in TBI. Kortartkode:"
                sSvensk = "20010: ''Referensnumret'' är inte implementerat i %1. Referensnummer:"
                sDanish = "20010: 'Kortartkoden' er ikke implementeret i %1. Kortartkode:"

            Case 20011
                ' Each instruction step is separated by vbLf, a bare line feed, and %1 receives
                ' the folder where DEBACCLIST.DAT is to be saved. The typographic quote characters
                ' in these texts are returned unchanged, because placeholder replacement is the
                ' only processing applied to the chosen string.
                sNorsk = "Vennligst overfør ny kontofil fra TBI Windows." & vbLf & "Logg på www.zenmetro.no - Velg menyen ‘Administrasjon’ I ZENMETRO Connect." & vbLf & "Velg ’Generelt’ og klikk på linken ’Last ned kontoliste’ " & vbLf & "Lagre filen i %1 med filnavn DEBACCLIST.DAT" & vbLf & "Start deretter PelnoVik på vanlig måte."
                sEngelsk = "Please transfer the accountfile from TBI Windows." & vbLf & "Please logg on to www.ZenmeTro.no - Select the ‘Personal settings’ menu in ZENMETRO Connect." & vbLf & "Choose 'General', and click on the link ‘Download account list'" & vbLf & "Save the file in %1 with filename DEBACCLIST.DAT" & vbLf & "Start PelnoVik as usual."
                ' The Swedish and Danish variants group the steps differently, with the Swedish
                ' one using triple line feeds, and both end with Chr(9), a tab character. Only
                ' placeholders are replaced and the result is never trimmed, so that tab is part
                ' of the returned string.
                sSvensk = "Överför en ny kontofil från ZENMETRO Connect." & vbLf & vbLf & vbLf & "Logga in på www.zenmetro.se - Välj menyn ''Administration'' i ZENMETRO Connect, välj ''Generellt'', klicka på länken för att hämta kontolistan och spara filen i %1 med namnet DEBACCLIST.DAT" & vbLf & vbLf & vbLf & "Starta sedan PelnoVik som vanligt." & Chr(9)
                sDanish = "Overfør ny kontofil fra ZENMETRO Connect." & vbLf & "Log på www.zenmetro.no - Vælg menuen 'Administration' i ZENMETRO Connect, Vælg 'Generelt', Klik på linket 'Download kontoliste', og gem filen i %1 med filnavn DEBACCLIST.DAT" & vbLf & "Start derefter PelnoVik på normal vis." & Chr(9)

            Case 20012
                sNorsk = "20012: Debet kontonummer %1 er ukjent for PelnoVik."
                sEngelsk = "20012: The debitaccount %1 is unknown to PelnoVik."
                sSvensk = "20012: Debetkontonummer %1 är okänt för PelnoVik."
                sDanish = "20012: Debet kontonummer %1 er ukendt for PelnoVik."

            ' %1 is the SWIFT address and %2 the account. The two placeholders appear in that same
            ' order in all four languages, so callers pass the address as sString1 and the account
            ' as sString2 whatever language is active.
            Case 20013
                sNorsk = "20013: SWIFT-adressen %1 registrert på konto: %2 er ugyldig."
                sEngelsk = "20013: The SWIFT-address %1 registered on the account: %2 is not valid."
                sSvensk = "20013: SWIFT-adressen %1 som registrerats för konto: %2 är ogiltigt."
                sDanish = "20013: SWIFT-adressen %1 registreret på konto: %2 er ugyldig."

            Case 20014
                sNorsk = "20014: Det er ikke registrert en SWIFT-adresse på konto: %1."
                sEngelsk = "20014: No SWIFT-address is registered on the account: %1"
                sSvensk = "20014: Det finns ingen registrerad SWIFT-adress för konto: %1."
                sDanish = "20014: Der er ikke registreret en SWIFT-adresse på konto: %1."

            Case 20015
                sNorsk = "20015: Kreditornummeret er ikke gyldig." & vbLf & "Startsifferet er alltid 7, 8 eller 9." & vbLf & "Angitt '%1':"
                sEngelsk = "20015: The creditornumber is not valid." & vbLf & "The startdigit should be either 7, 8 or 9." & vbLf & "'%1' stated:"
                ' Several Swedish and Danish texts end with Chr(9) or vbTab, and this one ends
                ' with a colon, a space and a tab. Because the result is not trimmed, code that
                ' measures or compares the returned text sees a different ending in those two
                ' languages than in Norwegian and English.
                sSvensk = "20015: Kreditnumret är ogiltigt." & vbLf & "Startsiffran är alltid 7, 8 eller 9." & vbLf & "Angivet ''%1'': " & Chr(9)
                sDanish = "20015: Kreditornummeret er ikke gyldigt." & vbLf & "Starttallet er altid 7, 8 eller 9." & vbLf & "Angivet '%1': " & Chr(9)

            Case 20016
                sNorsk = "20016: FIK-koden er ikke gyldig for formatet %1. Oppgitt kode:"
                sEngelsk = "20016: The FIK-code is not valid in the format %1. Code stated:"
                sSvensk = "20016: Gironumret är inte giltig för formatet %1. Angivet nummer:"
                sDanish = "20016: Gironummeret er ikke gyldigt for formatet %1. Angivet kode:"

            Case 20017
                sNorsk = "20017: En uventet feil oppstod under behandling av bilagsnummeret. Bilagsnummer: %1"
                sEngelsk = "20017: An unexpected error occured when adding the voucherno. Voucherno.: %1"
                sSvensk = "20017: Ett oväntat fel uppstod under behandling av verifikationsnumret. Verifikationsnummer: %1"
                sDanish = "20017: Der opstod en uventet fejl under behandling af bilagsnummeret. Bilagsnummer: %1"

            Case 20018
                sNorsk = "20018: PelnoVik forsøker å legge på et bilagsnummer på betalingen," & vbLf & "men det er ikke angitt noe bilagsnummer."
                sEngelsk = "20018: PelnoVik tries to add a vouchernumber to the payment," & vbLf & "but no voucherno is stated."
                sSvensk = "20018: PelnoVik försöker lägga till ett verifikationsnummer för betalningen" & vbLf & "men inget verifikationsnummer har angetts." & Chr(9)
                sDanish = "20018: PelnoVik forsøger at tilføje et bilagsnummer på betalingen," & vbLf & "men der er ikke angivet noget bilagsnummer." & Chr(9)

            Case 20019
                sNorsk = "Vennligst gå inn på Oppsett i PelnoVik, og legg inn korrekte data på klienten."
                sEngelsk = "Please enter Setup in PelnoVik, and add the necessary data on the client."
                sSvensk = "Gå till Vyer i PelnoVik och ange rätt data för klienten."
                sDanish = "Gå ind på Opsætning i PelnoVik, og angiv de korrekte data på klienten."

            Case 20020
                ' %1 appears twice and %2 once. For example, sString1 "Client" and sString2 "6"
                ' give the English "20020: The Client must be minimum 6 numbers long. ", followed
                ' by a line feed and "Client stated:". Both %1 positions receive the same trimmed
                ' sString1.
                sNorsk = "20020: %1-ID må være minimum %2 siffer lang. " & vbLf & "Oppgitt %1-ID:"
                sEngelsk = "20020: The %1 must be minimum %2 numbers long. " & vbLf & "%1 stated:"
                sSvensk = "20020: %1-ID måste vara minst %2 siffror långt." & vbLf & "Angivet %1-ID: " & Chr(9)
                sDanish = "20020: %1-ID må være minimum %2cifre langt." & vbLf & "Angivet %1-ID: " & Chr(9)

            Case 20021
                sNorsk = "20021: %1-ID kan ikke være lenger enn %2 siffer lang." & vbLf & "Oppgitt %1-ID:"
                sEngelsk = "20021: The %1 can't be more than %2 numbers long." & vbLf & "%1 stated:"
                sSvensk = "20021: %1-ID får inte vara över %2 siffror långt." & vbLf & "Angivet %1-ID: " & Chr(9)
                sDanish = "20021: %1-ID kan ikke være længere end %2 cifre langt." & vbLf & "Angivet %1-ID: " & Chr(9)

            Case 20022
                ' Swedish and Danish repeat the Norwegian wording here. No language variable is
                ' left empty, so the fallback to the English text never applies to this index.
                sNorsk = "<Ikke legg på kode>"
                sEngelsk = "<Don't add a standard code>"
                sSvensk = "<Ikke legg på kode>"
                sDanish = "<Ikke legg på kode>"

            Case 20023
                sNorsk = "PelnoVik kan ikke finne filen som inneholder gyldige koder til Norges Bank." & vbLf & "Kontakt din forhandler, eller skriv inn korrekt kode hvis du kjenner den."
                sEngelsk = "PelnoVik can't localize the file containing valid codes to the Central Bank of Norway." & vbLf & "Contact Your dealer, or enter the correct code if You know it."
                sSvensk = "PelnoVik kan inte hitta filen med giltiga koder till Riksbanken." & vbLf & vbLf & "Kontakta din återförsäljare eller ange rätt kod om du känner till den." & Chr(9)
                sDanish = "PelnoVik kan ikke finde den fil, der indeholder gyldige koder til Nationalbanken." & vbLf & "Kontakt din forhandler, eller skriv korrekt kode, hvis du kender den." & Chr(9)

            Case 20024
                sNorsk = "FINNER IKKE FIL"
                sEngelsk = "NO FILE FOUND"
                sSvensk = "HITTAR INTE FIL"
                sDanish = "FIL IKKE FUNDET"

            Case 20025  ' UPDATE SQL
                ' The SQL passed in sString1 goes last, after a blank line and the label "SQL:",
                ' so even a long statement does not run into the first sentence. Swedish and
                ' Danish add a trailing tab after it.
                sNorsk = "Ingen poster oppdatert (Feil dato?)" & vbLf & vbLf & "SQL:" & vbLf & "%1"
                sEngelsk = "No records updated (Wrong date?)" & vbLf & vbLf & "SQL:" & vbLf & "%1"
                sSvensk = "Inga poster har uppdaterats (fel datum?)" & vbLf & vbLf & "SQL:" & vbLf & "%1" & Chr(9)
                sDanish = "Ingen poster opdateret (Forkert dato?)" & vbLf & vbLf & "SQL:" & vbLf & "%1" & Chr(9)

            Case 20026
                ' Norwegian and English use vbCrLf and show the file name through %1. The Swedish
                ' and Danish texts have no placeholder, so in those languages sString1 is dropped
                ' and the message ends after its first sentence.
                sNorsk = "PelnoVik kjenner ikke formatet på filen." & vbCrLf & "Filnavn: %1"
                sEngelsk = "PelnoVik is unable to detect the format of the file." & vbCrLf & "Filename: %1"
                sSvensk = "PelnoVik kan inte identifiera formatet på filen."
                sDanish = "PelnoVik kender ikke formatet på filen."

            Case 20027  ' Frakonto ikke innlagt
                sNorsk = "Legg inn belastningskonto"
                sEngelsk = "Please input fromaccount"
                sSvensk = "Ange debiteringskonto"
                sDanish = "Angiv frakonto"

            Case 20028
                sNorsk = "Feil i kontolengde"
                sEngelsk = "Error in accountlength"
                sSvensk = "Fel i kontolängd"
                sDanish = "Fejl i kontolængde"

            Case 20029
                sNorsk = "Feil i CDV-kontroll"
                sEngelsk = "Error in CDV-control"
                sSvensk = "Fel i CDV-kontroll"
                sDanish = "Fejl i CDV-kontrol"

            Case 20030
                sNorsk = "Legg inn dato (dd.mm.yyyy)"
                sEngelsk = "Enter date (dd.mm.yyyy)"
                sSvensk = "Ange datum (dd.mm.åååå)"
                sDanish = "Angiv dato (dd.mm.yyyy)"

            Case 20031
                sNorsk = "Vennligst prøv igjen!"
                sEngelsk = "Please try again!"
                sSvensk = "Försök igen!"
                sDanish = "Prøv igen!"

            Case 20032
                sNorsk = "Feil i årstall -"
                sEngelsk = "Erroneus year stated -"
                sSvensk = "Fel i årtal -"
                sDanish = "Fejl i årstal -"

            Case 20033
                sNorsk = "Feil i måned -"
                sEngelsk = "Erroneus month stated -"
                sSvensk = "Fel i månad -"
                sDanish = "Fejl i måned -"

            Case 20034
                sNorsk = "Feil i dag -"
                sEngelsk = "Erroneus day stated -"
                sSvensk = "Fel i dag -"
                sDanish = "Fejl i dag -"

            Case 20035
                ' %2 comes before %1 in these texts. Placeholders are replaced by number, not by
                ' position, so the format is still passed as sString1 and the wrong date as
                ' sString2.
                sNorsk = "Feil i dato: %2" & vbLf & "Legg inn dato på formatet %1"
                sEngelsk = "Erroneus date stated: %2" & vbLf & "Use the format %1, when You enter the date."
                sSvensk = "Fel i datum: %2" & vbLf & "Ange datum i formatet %1" & Chr(9)
                sDanish = "Fejl i dato: %2" & vbLf & "Angiv dato på formatet %1" & Chr(9)

            Case 20036
                sNorsk = "Ugyldig dato!"
                sEngelsk = "Erroneus date stated!"
                sSvensk = "Ogiltigt datum!"
                sDanish = "Ugyldig dato!"

            Case 20037
                sNorsk = "Den angitte datoen er utenfor det gyldige tidsrommet."
                sEngelsk = "The date stated is outside the valid span."
                sSvensk = "Det angivna datumet är utanför den giltiga tidsperioden."
                sDanish = "Den angivne dato er uden for det gyldige tidsrum."

            Case 20038
                sNorsk = "Angitt dato: %1"
                sEngelsk = "Date stated: %1"
                sSvensk = "Angivet datum: %1"
                sDanish = "Angivet dato: %1"

            Case 20039
                sNorsk = "20039 - Referencekode må være numerisk."
                sEngelsk = "20039 - The Referencecode must be numeric."
                sSvensk = "20039 - Referenskod måste anges med siffror."
                sDanish = "20039 - Referencekode skal være numerisk."

            Case 20040
                sNorsk = "Fra konto:"
                sEngelsk = "From account:"
                sSvensk = "Från konto:"
                sDanish = "Fra konto:"

            Case 20041
                sNorsk = "Forfallsdato:"
                sEngelsk = "Duedate:"
                sSvensk = "Förfallodatum:"
                sDanish = "Forfaldsdato:"

            Case 20042
                sNorsk = "Til:"
                sEngelsk = "To:"
                sSvensk = "Till:"
                sDanish = "Til:"

            Case 20043
                sNorsk = "Til konto:"
                sEngelsk = "To account:"
                sSvensk = "Till konto:"
                sDanish = "Til konto:"

            Case 20044
                sNorsk = "Beløp:"
                sEngelsk = "Amount:"
                sSvensk = "Belopp:"
                sDanish = "Beløb:"

            Case 20045
                sNorsk = "Betaling til egen konto krever at mottakerkonto er innmeldt i klientoppsettet i PelnoVik."
                sEngelsk = "Payment to own account requires receivers account set in PelnoVik's clientsetup."
                sSvensk = "Betalning till eget konto kräver att mottagarkontot har angetts i klientvyn i PelnoVik."
                sDanish = "Betaling til egen konto kræver, at modtagerkonto er oprettet i klientopsætningen i PelnoVik."

            Case 20046
                sNorsk = "PelnoVik avbrytes."
                sEngelsk = "PelnoVik terminates !"
                sSvensk = "PelnoVik avbryts."
                sDanish = "PelnoVik afbrydes."

            Case 20050
                sNorsk = "20050 - Det er angitt mer enn en konto for kontantrabatt."
                sEngelsk = "20050 - More than one account is marked as dicount account."
                sSvensk = "20050 - Det er angeven flera enn ett konto för kontantrabattering."
                sDanish = "20050 - Det er angitt mer enn en konto for kontantrabatt."

            Case 20051
                sNorsk = "20051 - Det er angitt mer enn en SQL for å validere innbetalingene mot ERP systemet."
                sEngelsk = "20051 - More than one SQL is stated to verify the payments against the ERP-system."
                sSvensk = "20051 - Mer än en SQL anges för att verifiera betalningarna mot ERP-systemet."
                sDanish = "20051 - Flere end en SQL er angivet for at verificere betalingerne mod ERP-systemet."

            Case 20052
                sNorsk = "20052 - Det må angis like mange spørringer for alle tilkoblingene mot ERP-systemet i PelnoVik."
                sEngelsk = "20052 - The same number of SQL's must be stated for all connections in PelnoVik."
                sSvensk = "20052 - Samma antal SQL måste anges för alla anslutningar i PelnoVik."
                sDanish = "20052 - Det samme antal SQL'er skal angives for alle forbindelser i PelnoVik"

            Case 20053
                sNorsk = "Debitors navn: "
                sEngelsk = "Debtor's name: "
                sSvensk = "Gäldenärens namn: "
                sDanish = "Debitors navn: "

            Case 20054
                sNorsk = "Debitors konto: "
                sEngelsk = "Debtor's account: "
                sSvensk = "Gäldenärens konto: "
                sDanish = "Debitors konto: "

            Case 20055
                sNorsk = "Kreditors konto: "
                sEngelsk = "Creditor's account: "
                sSvensk = "Borgenärs konto: "
                sDanish = "Kreditors konto: "

            Case 20056
                sNorsk = "Beløp postering: "
                sEngelsk = "Amount posting: "
                sSvensk = "Belopp bokföring: "
                sDanish = "Beløp postering: "

            Case 25001
                sNorsk = "25001: Kunne ikke koble til ekstern database."
                sEngelsk = "25001: Couldn't connect to external database."
                sSvensk = "25001: Kunde inte ansluta till extern databas."
                sDanish = "25001: Kunne ikke koble til ekstern database."

            Case 25002
                sNorsk = "Påloggingen til databasen rapporterte følgende feil:"
                sEngelsk = "The connection reported the following error:"
                sSvensk = "Inloggningen på databasen genererade följande fel:"
                sDanish = "Pålogningen til databasen rapporterede følgende fejl:"

            Case 25003
                sNorsk = "Feil under oppbygning av påloggingsstreng."
                sEngelsk = "Error during the building of the connectionstring."
                sSvensk = "Fel under konstruktion av inloggningssträng."
                sDanish = "Fejl under opbygning af pålogningsstreng."

            Case 25004
                sNorsk = "Påloggingsstreng:"
                sEngelsk = "Connectionstring:"
                sSvensk = "Inloggningssträng:"
                sDanish = "Pålogningsstreng:"

            Case 25005
                sNorsk = "For å teste/endre påloggingsstreng, gå inn på Firmaopplysninger under Oppsett i PelnoVik."
                sEngelsk = "To test/change the connectionstring, start PelnoVik and select Company under Setup in the menu."
                sSvensk = "Testa/ändra inloggningssträngen i företagsinformationen under Vyer i PelnoVik."
                sDanish = "For at teste/ændre pålogningsstreng, gå ind på Firmaoplysninger under Opsætning i PelnoVik."

            Case 25006
                sNorsk = "Klarer ikke å finne databasenavn i pålogginsstrengen: %1."
                sEngelsk = "PelnoVik is not able to dedect the database name from the connectionstring: %1"
                sSvensk = "Det går inte att hitta databasens namn i inloggningssträngen %1"
                sDanish = "Kan ikke finde databasens navn i påloggingsstrengen: %1"

            Case 25007
                sNorsk = "Kan ikke ta backup av database. Feil rettigheter på katalog %1."
                sEngelsk = "PelnoVik s not able to make a backup. The folder %1, has wrong permissions."
                sSvensk = "Det går inte att skapa säkerhetskopior av databasen. Fel behörigheter på katalogen %1"
                sDanish = "Kan ikke oprette backup af databasen. Forkerte tilladelser på katalog %1"

            Case 30000
                sNorsk = "-------- LRS for vb_Utils --------"
                sEngelsk = "------- LRS for VB_Utils -------"
                sSvensk = "-------- LRS for vb_Utils --------"
                sDanish = "-------- LRS for vb_Utils --------"

            Case 30001
                ' %1 is the offending character. Because sString1 is trimmed before it is
                ' inserted, a space passed as the character becomes empty. In English that gives
                ' "The character, , is not valid in an IBAN-number.".
                sNorsk = "30001: Tegnet, %1, kan ikke benyttes i et IBAN-nummer."
                sEngelsk = "30001: The character, %1, is not valid in an IBAN-number."
                sSvensk = "30001: Tecknet %1 kan inte användas i IBAN-nummer."
                sDanish = "30001: Tegnet, %1, kan ikke benyttes i et IBAN-nummer."

            Case 30002
                ' In an IBAN, the two characters after the country code are the check digits, so
                ' positions 3 and 4 must be digits. This entry only reports that rule; nothing in
                ' this function checks an IBAN.
                sNorsk = "30002: Posisjon 3 og 4 må være nummeriske i et IBAN-nummer."
                sEngelsk = "30002: Position 3 and 4 in an IBAN-number must be numeric."
                sSvensk = "30002: Position 3 och 4 måste vara siffror i ett IBAN-nummer."
                sDanish = "30002: Position 3 og 4 skal være numeriske i et IBAN-nummer."

            Case 30003
                sNorsk = "30003: Validering av IBAN-nummere rapporterer en feil." & vbLf & "Utregningen av kontrollsifferene, stemmer ikke overens med de angitte kontrollsifferene."
                sEngelsk = "30003: The IBAN-validation reports an error." & vbLf & "The calculation of the check-digits, doesn't match the check-digits stated."
                sSvensk = "30003: Ett fel rapporteras under valideringen av IBAN-numret." & vbLf & "De angivna kontrollsiffrorna stämmer inte." & Chr(9)
                sDanish = "30003: Validering af IBAN-nummer rapporterer en fejl." & vbLf & "Udregningen af kontrolcifrene, stemmer ikke overens med de angivne kontrolcifre." & Chr(9)

            Case 30008
                sNorsk = "30008: Feil i innlesningsmodul." & vbLf & "Det må angis mulige desimalskilletegn på beløp."
                sEngelsk = "30008: Error in the import module." & vbLf & "Possible decimal seperators for amount must be stated."
                sSvensk = "30008: Fel i inläsningsmodul." & vbLf & "Antal tillåtna decimaler måste anges för belopp." & Chr(9)
                sDanish = "30008: Fejl i indlæsningsmodul." & vbLf & "Der skal angives mulige decimalskilletegn i beløb." & Chr(9)

            Case 30009  ' Feil i beløp/numerisk format; %1 = verdi som det ikke gikk å formatere
                sNorsk = "30009: Feil i beløp." & vbLf & "Beløpet %1 er ikke gyldig."
                sEngelsk = "30009: Error in amount." & vbLf & "Amount %1 is not valid."
                sSvensk = "30009: Fel i belopp." & vbLf & "Beloppet %1 är ogiltigt." & Chr(9)
                sDanish = "30009: Fejl i beløb." & vbLf & "Beløbet %1 er ikke gyldigt." & Chr(9)

            Case 30011
                sNorsk = "Kan ikke opprette katalogen %1." & vbLf & vbLf & "Feil spesifikajon av katalogen."
                sEngelsk = "Can't create the folder %1." & vbLf & vbLf & "Wrong specification of folder."
                sSvensk = "Kan inte skapa katalogen %1." & vbLf & vbLf & "Fel specifikation av katalogen." & Chr(9)
                sDanish = "Kan ikke oprette kataloget %1." & vbLf & vbLf & "Forkert specifikation for kataloget." & Chr(9)

            Case 30012
                sNorsk = "Katalogen %1 er skrivebeskyttet."
                sEngelsk = "The folder %1 is read-only."
                sSvensk = "Katalogen %1 är skrivskyddad."
                sDanish = "Katalog %1 er skrivebeskyttet."

            Case 30013
                sNorsk = "Legg inn en annen katalog, eller endre rettighetene."
                sEngelsk = "Change the folder, or change the attributes of the folder."
                sSvensk = "Amge en annan katalog eller annan behörighet."
                sDanish = "Angiv et andet katalog, eller ændr rettighederne."

            Case 30014
                sNorsk = "Katalogen %1 finnes ikke."
                sEngelsk = "Folder %1 does not exist."
                sSvensk = "Katalogen %1 finns inte."
                sDanish = "Kataloget %1 findes ikke."

            Case 30015
                sNorsk = "Ønsker du å opprette katalogen?"
                sEngelsk = "Do You want to create the folder?"
                sSvensk = "Vill du skapa katalogen?"
                sDanish = "Vil du oprette kataloget?"

            Case 30016
                sNorsk = "Opprett katalogen, eller endre stien under oppsett."
                sEngelsk = "Create the folder or change the path in setup."
                sSvensk = "Skapa katalogen eller ändra sökväg i inställningen."
                sDanish = "Opret kataloget, eller ændr stien under opsætning."

            Case 30017
                sNorsk = "Stasjon %1 finnes ikke."
                sEngelsk = "The drive %1 does not exist."
                sSvensk = "Station %1 finns inte."
                sDanish = "Drev %1 findes ikke."

            Case 30018
                ' Norwegian and English put a space before the vbLf, while Swedish and Danish end
                ' with a tab instead. Code that splits the result on line feeds gets slightly
                ' different pieces depending on the language.
                sNorsk = "Filen %1 er skrivebeskyttet. " & vbLf & "Kan ikke slette filen."
                sEngelsk = "The file %1 is read-only. " & vbLf & "Can't delete the file."
                sSvensk = "Filen %1 är skrivskyddad." & vbLf & "Kan inte ta bort filen." & Chr(9)
                sDanish = "Filen %1 er skrivebeskyttet." & vbLf & "Kan ikke slette filen." & Chr(9)

            Case 30019
                sNorsk = "Filen %1 kan ikke slettes."
                sEngelsk = "The file %1 can't be deleted."
                sSvensk = "Filen %1 kan inte tas bort."
                sDanish = "Filen %1 kan ikke slettes."

            Case 30020
                sNorsk = "Filen %1 er skrivebeskyttet. Sjekk at bruker har de nødvendige rettigheter."
                sEngelsk = "The file %1 is read-only. Grant the user the appropriate permissions."
                sSvensk = "Filen %1 är skrivskyddad. Kontrollera att användaren har rätt behörighet."
                sDanish = "Filen %1 er skrivebeskyttet. Kontroller, at brugeren har de nødvendige rettigheder."

            Case 30021
                ' %1 appears once, in the first sentence. The advice that follows is separated by
                ' a blank line made of two vbLf characters, and the Swedish and Danish variants
                ' end with a tab.
                sNorsk = "Filen %1 er i bruk av en annen applikasjon, eller av en annen PelnoVik-kjøring." & vbLf & vbLf & "Kontroller om en annen applikasjon har filen åpen, eller forsøk å restarte din PC."
                sEngelsk = "The file %1 is locked by another application, or by another instance of PelnoVik." & vbLf & vbLf & "Check if another application has opened the file, or try to restart Your computer."
                sSvensk = "Filen %1 används i en annan applikation eller i en annan PelnoVik-körning." & vbLf & vbLf & "Kontrollera om filen är öppen i en annan applikation eller prova med att starta om datorn." & Chr(9)
                sDanish = "Filen %1 bruges af en anden applikation, eller af en anden PelnoVik-kørsel." & vbLf & vbLf & "Kontroller om filen er åbnet i en anden applikation, eller prøv at genstarte din PC." & Chr(9)

            Case 30022
                sNorsk = "Det er ikke spesifisert noe filnavn i filstien %1."
                sEngelsk = "No filename specified in the path %1."
                sSvensk = "Du har inte specificerat något filnamn i sökvägen %1."
                sDanish = "Der er ikke specificeret noget filnavn i filstien %1."

            Case 30023
                sNorsk = "En uventet feil oppstod under validering av filstien:" & vbLf & "%1"
                sEngelsk = "An unexpected error occured during the validation" & vbLf & "of the path: %1"
                sSvensk = "Ett oväntat fel uppstod under validering av sökvägen:" & vbLf & "%1" & Chr(9)
                sDanish = "Der opstod en uventet fejl under validering af filstien:" & vbLf & "%1" & Chr(9)

            Case 30024
                sNorsk = "PelnoVik klarer ikke å utlede en gyldig dato fra feltet!" & vbLf & vbLf & "Dato: %1"
                sEngelsk = "PelnoVik can't retrieve a valid date from the field!" & vbLf & vbLf & "Date: %1"
                sSvensk = "PelnoVik kan inte härleda något giltigt datum från fältet!" & vbLf & vbLf & "Datum: %1" & Chr(9)
                sDanish = "PelnoVik kan ikke udlede en gyldig dato fra feltet!" & vbLf & vbLf & "Dato: %1" & Chr(9)

            Case 30025
                sNorsk = "Feil dato!"
                sEngelsk = "Wrong date!"
                sSvensk = "Fel datum!"
                sDanish = "Forkert dato!"

            Case 30026
                sNorsk = "Filen %1 er låst og kan ikke flyttes til backup. Kan den være ibruk av et annet program ?"
                sEngelsk = "The file %1 is locked. Check if it is in use by another program."
                sSvensk = "Filen %1 är låst och kan inte flyttas till en säkerhetskopia. Den kanske används i ett annat program ?"
                sDanish = "Filen %1 er låst og kan ikke flyttes til backup. Kan den være i brug af et andet program ?"

            Case 30027
                sNorsk = "Filen %1 er skrivebeskyttet."
                sEngelsk = "The file %1 is read-only."
                sSvensk = "Filen %1 är skrivskyddad."
                sDanish = "Filen %1 er skrivebeskyttet."

            Case 30028
                sNorsk = "Filen %1 er en UTF-8 fil, skal være ASCII."
                sEngelsk = "The file %1 is a UTF-8 file, should be ASCII."
                sSvensk = "Filen %1 är en UTF-8-fil, måste vara ASCII."
                sDanish = "Filen %1 er skrivebeskyttet."

            Case 30029
                sNorsk = "SQL-en skal oppdatere eksakt 1 rad, denne oppdaterer %1 rad(er)."
                sEngelsk = "The query should affect exactly 1 row, this query updates %1 row(s)."""
                sSvensk = "SQL-en ska uppdatera exakt 1 rad, denna uppdaterar %1 rad(er)."
                sDanish = "SQL-en skal opdatere nøjagtigt 1 række, denne opdaterer %1 rækk(er)."

            Case 30050
                sNorsk = "Rapport nummer %1 er ikke en gyldig rapport i PelnoVik."
                sEngelsk = "Reportnumber %1 is not a valid report in PelnoVik."
                sSvensk = "Rapport nummer %1 är inte en giltig rapport i PelnoVik."
                sDanish = "Rapport nummer %1 er ikke en gyldig rapport i PelnoVik."

            Case 30051
                ' vbNewLine is the carriage-return plus line-feed pair, so the message splits into
                ' three lines: the sentence, the string and the format. For example, sString1
                ' "abc" and sString2 "ddmmyyyy" give English lines ending "String: abc" and
                ' "Format: ddmmyyyy".
                sNorsk = "PelnoVik kan ikke konvertere strengen til en gyldig dato." & vbNewLine & "Streng: %1" & vbNewLine & "Format: %2"
                sEngelsk = "PelnoVik is not able to convert the string to a valid date." & vbNewLine & "String: %1" & vbNewLine & "Format: %2"
                sSvensk = "PelnoVik kan inte konvertera strängen till ett giltigt datum." & vbNewLine & "Sträng: %1" & vbNewLine & "Format: %2"
                sDanish = "PelnoVik kan ikke konvertere streng til en gyldig dato." & vbNewLine & "Streng: %1" & vbNewLine & "Format: %2"

            Case 30052
                sNorsk = "Det er ikke angitt noen påloggingsstreng, kan ikke kjøre rapport: %1."
                sEngelsk = "No connectionstring stated, can't create report: %1"
                sSvensk = "Der är inte specificerad en inloggningssträng, kan inte skapa rapport: %1"
                sDanish = "Der er ikke specificeret pålogningsstreng, kan ikke køre rapport: %1."

            Case 35001
                sNorsk = "35001: Kunne ikke koble til Visma sin database."
                sEngelsk = "35001: Could'nt connect to the Visma database."
                sSvensk = "35001: Kunde inte ansluta Visma till databasen."
                sDanish = "35001: Kunne ikke forbinde til Vismas database."

            Case 35002
                sNorsk = "Påloggingen til databasen rapporterte følgende feil:"
                sEngelsk = "The connection reported the following error:"
                sSvensk = "Inloggningen på databasen genererade följande fel:"
                sDanish = "Pålogning til databasen rapporterede følgende fejl:"

            Case 35003
                sNorsk = "Feil under oppbygning av påloggingsstreng."
                sEngelsk = "Error during the building of the connectionstring."
                sSvensk = "Fel under konstruktion av inloggningssträng."
                sDanish = "Fejl under opbygning af pålogningsstreng."

            Case 35004
                sNorsk = "Påloggingsstreng:"
                sEngelsk = "Connectionstring:"
                sSvensk = "Inloggningssträng:"
                sDanish = "Pålogningsstreng:"

            Case 40000
                sNorsk = "-------- LRS for BB_Setup --------"
                sEngelsk = "------- LRS for BB_Setup -------"
                sSvensk = "-------- LRS for BB_Setup --------"
                sDanish = "-------- LRS for BB_Setup --------"

            Case 40001
                sNorsk = "Komprimer PelnoVik sin database når den er på"
                sEngelsk = "Compress PelnoVik's database at the size of"
                sSvensk = "Komprimera PelnoViks-databasen när den når"
                sDanish = "Komprimer PelnoViks database når den er på"

            Case 41000
                sNorsk = "---- LRS for BB_Setup/EXE ----"
                sEngelsk = "---- LRS for BB_Setup/EXE ----"
                sSvensk = "---- LRS for BB_Setup/EXE ----"
                sDanish = "---- LRS for BB_Setup/EXE ----"

            Case 41001
                sNorsk = "Kundenr."
                sEngelsk = "Customerno."
                sSvensk = "Kundnr."
                sDanish = "Kundenr."

            Case 41002
                sNorsk = "Fakturanr."
                sEngelsk = "Invoiceno."
                sSvensk = "Fakturanr."
                sDanish = "Fakturanr."

            Case 41003
                sNorsk = "Debet"
                sEngelsk = "Debit"
                sSvensk = "Debet"
                sDanish = "Debet"

            Case 41004
                sNorsk = "Kredit"
                sEngelsk = "Credit"
                sSvensk = "Kredit"
                sDanish = "Kredit"

            Case 41005
                sNorsk = "Valuta"
                sEngelsk = "Currency"
                sSvensk = "Valuta"
                sDanish = "Valuta"

            Case 41006
                sNorsk = "Val.kurs"
                sEngelsk = "Exch.rate"
                sSvensk = "Val.kurs"
                sDanish = "Val.kurs"

            Case 41007
                sNorsk = "H.Bok"
                sEngelsk = "GL Account"
                sSvensk = "H.bok"
                sDanish = "H.Bog"

            Case 41008
                sNorsk = "Levnr."
                sEngelsk = "Supplierno."
                sSvensk = "Levnr."
                sDanish = "Leverandør"

            Case 41009
                sNorsk = "Bilagsnr."
                sEngelsk = "Voucherno."
                sSvensk = "Verifikationsnr."
                sDanish = "Bilagsnr."

            Case 41010
                sNorsk = "Fritekst"
                sEngelsk = "Freetext"
                sSvensk = "Fritext"
                sDanish = "Fritekst"

            Case 41011
                sNorsk = "Klientnr."
                sEngelsk = "Clientno."
                sSvensk = "Klientnr."
                sDanish = "Klientnr."

            Case 41012
                sNorsk = "Navn"
                sEngelsk = "Name"
                sSvensk = "Namn"
                sDanish = "Navn"

            Case 41019
                sNorsk = "Validering"
                sEngelsk = "Validation"
                sSvensk = "Validering"
                sDanish = "Validering"

            Case 41020
                sNorsk = "Rabatt"
                sEngelsk = "Discount"
                sSvensk = "Rabatt"
                sDanish = "Rabat"

            Case 41021
                sNorsk = "Beløp:"
                sEngelsk = "Amount:"
                sSvensk = "Belopp:"
                sDanish = "Beløb:"

            Case 41022
                sNorsk = "Kreditnota:"
                sEngelsk = "Creditnote:"
                sSvensk = "Kreditnota:"
                sDanish = "Kreditnota:"

            Case 41023
                sNorsk = "Valutabeløp"
                sEngelsk = "CurrencyAmount"
                sSvensk = "Valutabelopp"
                sDanish = "Valutabeløp"

            Case 41024
                sNorsk = "Valuta2"
                sEngelsk = "Currency2"
                sSvensk = "Valuta2"
                sDanish = "Valuta2"

            Case 41025
                sNorsk = "Tilbakebetalingskonto"
                sEngelsk = "RepaymentAccount"
                sSvensk = "Återbetalningskonto"
                sDanish = "Tilbagebetalingskonto"

            Case 41026
                sNorsk = "Ant. dager søkehistorikk"
                sEngelsk = "No. of days searchhistory"
                sSvensk = "Ant. dagers sökhistorikk"
                sDanish = "Ant. dager søgehistorikk"

            Case 45000
                sNorsk = "---- LRS for valdeNia/EXE ----"
                sEngelsk = "---- LRS for valdeNia/EXE ----"
                sSvensk = "---- LRS for valdeNia/EXE ----"
                sDanish = "---- LRS for valdeNia/EXE ----"

            Case 45001
                ' This is one long instruction string with no placeholder, so any sString
                ' arguments are ignored. Pairs of vbLf separate the paragraphs. The key=value
                ' layout it describes is plain text here; this function does not parse it.
                sNorsk = "45001: Kan ikke finne nødvendig informasjon for å hente betalingsdata fra database." & vbLf & vbLf & "Spsifiser 'importfilen' på denne måten DB=Navn på pålogging;SQL=Navn på SQL for å hente ut data;SQL2=Navn på SQL for å oppdatere data" & vbLf & "Navn på pålogging og SQL kan du sette opp under menypunktet Avstemming' -> 'Avstemmingsregler'."
                sEngelsk = "45001: Can't find necessary information to retrieve data from the database." & vbLf & vbLf & "Specify the 'importfile' like this DB=Name of connection;SQL1=Name of SQL to retrieve data;SQL2=Name of SQL to update data" & vbLf & "The name of the connection and the SQL are stated under the menu 'Matching' -> 'Matching rule'"
                sSvensk = "45001: Kan inte hitta nödvändig information för hämtning av betalningsdata från databasen." & vbLf & vbLf & "Specificera ''importfilen'' så här: DB=Inloggningsnamn;SQL=Namn på SQL för hämtning av data;SQL2=Namn på SQL för uppdatering av data" & vbLf & "Inloggningsnamn och SQL kan ställas in på menyn ''Avstämning'' -> ''Avstämningsregler''." & Chr(9)
                sDanish = "45001: Kan ikke finde nødvendig information for at hente betalingsdata fra database." & vbLf & vbLf & "Specificer 'importfilen' på denne måde DB=Navn på pålogning;SQL=Navn på SQL for at hente data ud;SQL2=Navn på SQL for at opdatere data" & vbLf & "Navn på pålogning og SQL kan du sætte op under menupunktet Afstemning' -> 'Afstemningsregler'." & Chr(9)

            Case 45002
                sNorsk = "Feil: "
                sEngelsk = "Error: "
                sSvensk = "Fel: "
                sDanish = "Fejl: "

            Case 45003
                sNorsk = "45003: Feil under uthenting av klient_ID."
                sEngelsk = "45003: An unexpected error occurred when retrieving the client-id."
                sSvensk = "45003: Ett oväntat fel uppstod vid hämtning av klient-id."
                sDanish = "45003: Der opstod en uventet fejl ved hentning af klient-id."

            Case 45004
                sNorsk = "45004: Feil under uthenting av klientnummer"
                sEngelsk = "45004: An unexpected error occurred when retrieving the client number."
                sSvensk = "45004: Ett oväntat fel uppstod vid hämtning av klientnumret."
                sDanish = "45004: Der opstod en uventet fejl ved hentning af klientnummeret."

            Case 45005
                sNorsk = "45005: Feil under uthenting av kontonummer"
                sEngelsk = "45005: An unexpected error occurred when retrieving the account number."
                sSvensk = "45005: Ett oväntat fel uppstod när du hämtade kontonummeret."
                sDanish = "45005: Der opstod en uventet fejl ved hentning af kontonummeret."

            Case 45006
                ' Uses vbCrLf throughout. %1 is the count of payments, passed as a string and
                ' trimmed before insertion. For example, sString1 " 3" gives "...not correctly
                ' updated: 3".
                sNorsk = "45006: Eksportflagget ble ikke oppdatert korrekt på enkelte betalinger." & vbCrLf & "Dette vil påvirke statusen i databasen." & vbCrLf & vbCrLf & "Antall betalinger som ikke ble korrekt oppdatert: %1"
                sEngelsk = "45006: The export flag was not updated correctly on some payments." & vbCrLf & "This will affect the status in the archive database." & vbCrLf & vbCrLf & "Number of payments not correctly updated: %1"
                sSvensk = "45006: Exportflaggan uppdaterades inte korrekt på vissa betalningar." & vbCrLf & "Detta påverkar statusen i arkivdatabasen." & vbCrLf & vbCrLf & "Antal betalningar som inte uppdaterats korrekt: %1"
                sDanish = "45006: Eksportflagget blev ikke opdateret korrekt på nogle betalinger." & vbCrLf & "Dette vil påvirke status i arkivdatabasen." & vbCrLf & vbCrLf & "Antal betalinger, der ikke blev opdateret korrekt: %1"

            Case 50000
                sNorsk = "--------- LRS for felles forms --------------"
                sEngelsk = "------- LRS for common forms ------"
                sSvensk = "--------- LRS for felles forms --------------"
                sDanish = "--------- LRS for felles forms --------------"

            Case 50001  ' Cancel
                ' The ampersand marks the next letter as the keyboard access key when the text is
                ' shown on a Windows Forms button or menu item. The key therefore differs by
                ' language: A, C, A and A.
                sNorsk = "&Avbryt"
                sEngelsk = "&Cancel"
                sSvensk = "&Avbryt"
                sDanish = "&Afbryd"

            Case 64001  ' Message:
                sNorsk = "Melding:"
                sEngelsk = "Message:"
                sSvensk = "Meddelande:"
                sDanish = "Meddelelse:"

            Case 64002
                sNorsk = "Format:"
                sEngelsk = "Format:"
                sSvensk = "Format:"
                sDanish = "Format:"

            Case 64003
                sNorsk = "Filnavn:"
                sEngelsk = "Filename:"
                sSvensk = "Filnamn:"
                sDanish = "Filnavn:"

            Case 64004
                sNorsk = "Linje:"
                sEngelsk = "Record:"
                sSvensk = "Rad:"
                sDanish = "Linje:"

            Case 64005
                sNorsk = "Kodelinje:"
                sEngelsk = "Line in kode:"
                sSvensk = "Kodlinje:"
                sDanish = "Kodelinje:"

            Case 64006
                sNorsk = "Betaling:"
                sEngelsk = "Payment:"
                sSvensk = "Betalning:"
                sDanish = "Betaling:"

            Case 64007
                ' This label keeps its trailing space in the returned text, because Trim is
                ' applied only to the arguments and never to the result. A caller can append a
                ' value directly after it without adding a separator.
                sNorsk = "Versjon: "
                sEngelsk = "Version: "
                sSvensk = "Version: "
                sDanish = "Versjon: "

            Case 64045
                sNorsk = "Endre melding til mottaker"
                sEngelsk = "Change message to beneficiary"
                sSvensk = "Ändra meddelande till mottagare"
                sDanish = "Ændr meddelelse til modtager"

            Case 64046
                sNorsk = "Tekst som kommer med på betaling:"
                sEngelsk = "Message to beneficiary:"
                sSvensk = "Text som visas på betalning:"
                sDanish = "Tekst som kommer med på betaling:"

            Case 64047
                sNorsk = "Tekst som utelates på betaling:"
                sEngelsk = "Message that will be removed:"
                sSvensk = "Text som utelämnas på betalning:"
                sDanish = "Tekst som udelades på betaling:"

            Case 64048
                sNorsk = "Informasjon om betaling:"
                sEngelsk = "Payment information:"
                sSvensk = "Information om betalning:"
                sDanish = "Information om betaling:"

            Case 64049
                ' %1 is the maximum length. Norwegian and English end after the second sentence,
                ' while Swedish and Danish add vbTab, the same tab character that other texts
                ' write as Chr(9).
                sNorsk = "Melding til mottager er for lang. Maksimal lengde er %1 posisjoner." & vbLf & "Overskytende tekst vil ikke sendes mottaker."
                sEngelsk = "The message to beneficiary is too long. Maximum length is %1 positions." & vbLf & "Additional text will not be sent to beneficiary."
                sSvensk = "Meddelandet till mottagaren är för långt. Maxlängden är %1 tecken." & vbLf & "Överskottstext skickas inte till mottagaren." & vbTab
                sDanish = "Meddelelse til modtager er for lang. Maksimal længde er %1 tegn." & vbLf & "Overskydende tekst vil ikke blive sendt til modtager." & vbTab

            Case 64050
                sNorsk = "Dato angitt: %1"
                sEngelsk = "Date given: %1"
                sSvensk = "Angivet datum: %1"
                sDanish = "Dato angivet: %1"

            Case 64051
                sNorsk = "Legg inn frakonto"
                sEngelsk = "Please input fromaccount"
                sSvensk = "Ange från-konto"
                sDanish = "Angiv frakonto"

            Case 64052
                sNorsk = "Frakonto"
                sEngelsk = "From account"
                sSvensk = "Från konto"
                sDanish = "Fra konto"

            Case 64080
                sNorsk = "Du må angi hele mappe og filnavn, ikke kun filnavnet."
                sEngelsk = "You must state the full path, not only the file name."
                sSvensk = "Du måste ange hela sökvägen, inte bara filnamnet."
                sDanish = "Du skal angive hele søgevägen, ikke kun filnavn."

            Case 64081
                sNorsk = "Feil i oppgitt filsti"
                sEngelsk = "Error in specified file path"
                sSvensk = "Fel i den angivna sökvägen"
                sDanish = "Fejl i den angivne filsti"

            Case 64082
                sNorsk = "Feil ved opprettelse av filmappe "
                sEngelsk = "Error when creating folder "
                sSvensk = "Fel vid skapande av mapp "
                sDanish = "Fejl ved oprettelse af mappe "

            Case 64083
                sNorsk = "Det er ikke angitt noen filsti"
                sEngelsk = "No filepath stated"
                sSvensk = "Ingen filväg angiven"
                sDanish = "Ingen filsti angivet"

            Case 64084
                ' %1 is the payment amount and %2 the invoice sum, both passed as already
                ' formatted strings; this function does no number formatting. For example,
                ' sString1 "100,00" and sString2 "90,00" give the English lines "Amount payment:
                ' 100,00" and "Sum invoices: 90,00".
                sNorsk = "Beløpet på betalingen avviker fra summen av beløp på fakturaene i databasen." & vbCrLf & "Beløp betaling: %1" & vbCrLf & "Sum fakturaer: %2"
                sEngelsk = "The amount on the payment differs from the sum of amounts on the invoices in the database." & vbCrLf & "Amount payment: %1" & vbCrLf & "Sum invoices: %2"
                sSvensk = "Beloppet på betalningen skiljer sig från summan av beloppen på fakturorna i databasen." & vbCrLf & "Belopp betalning: %1" & vbCrLf & "Summa fakturor: %2"
                sDanish = "Beløpet på betalingen er forskellig fra summen af beløbene på fakturaer i databasen." & vbCrLf & "Beløb betaling: %1" & vbCrLf & "Sum fakturaer: %2"

            Case 64085
                sNorsk = "Dersom du fortsetter, brukes de opprinnelige beløp importert inn i PelnoViks database." & vbCrLf & "Vil du avbryte PelnoVik?"
                sEngelsk = "If you continue, the original amount imported into the PelnoViks database will be used." & vbCrLf & "Do you want to cancel PelnoVik?"
                sSvensk = "Om du fortsätter, använda det ursprungliga beloppet som ble importerad till Babylon Bank databas." & vbCrLf & "Vill du avbryta PelnoVik?"
                sDanish = "Hvis du fortsætter, bruges det oprindelige beløb importerert til PelnoViks database." & vbCrLf & "Vil du annulere PelnoVik?"

        End Select

        ' Select the text based on the language
        Select Case True
            ' Select Case True takes the first flag that is True. Only one can be set at 82-89, so
            ' the order of these branches does not change the result.
            Case bDanish
                ' Each branch only copies one of the four texts already filled by the index
                ' lookup. Choosing the language and looking up the text are independent steps, so
                ' adding a Case needs no change here.
                sReturnString = sDanish
            Case bSwedish
                sReturnString = sSvensk
            Case bNorwegian
                sReturnString = sNorsk
            Case Else
                sReturnString = sEngelsk
        End Select
        ' When EmptyString reports the chosen language's text as empty, the English text is used
        ' instead. A Case that sets only sEngelsk therefore still shows a text in every language.
        If EmptyString(sReturnString) Then
            ' For example, with Swedish selected and a Case that fills only sNorsk and sEngelsk,
            ' sSvensk is "" and the English text is returned. The Norwegian text is never used as
            ' a fallback for Danish or Swedish.
            sReturnString = sEngelsk
        End If
        ' Reached only when the English text is also empty, which happens for an index without a
        ' Case. For example, StringIndex 12345 gives "12345 languagestring is missing.". The
        ' placeholder replacement below still runs but changes nothing in this text.
        If EmptyString(sReturnString) Then
            ' The & operator turns the Long into its digits. This message is always English,
            ' whatever language flag is set, and it contains no placeholders.
            sReturnString = StringIndex & " languagestring is missing."
        End If
        ' Trim of an omitted argument (Nothing) gives "", so an unused placeholder is removed
        ' rather than left as "%1". Leading and trailing spaces in the values are dropped.
        ' Replacement runs %1, then %2, then %3 over the already substituted text, so a "%2"
        ' inside sString1 is itself replaced by sString2. Every occurrence of a placeholder is
        ' replaced, not just the first.
        sReturnString = Replace(sReturnString, "%1", Trim(sString1), , , CompareMethod.Text)
        ' A "%1" contained in sString2 or sString3 is left in place, because %1 has already been
        ' processed. For example, the text "%1-%2" with sString1 "A" and sString2 "x%1" becomes
        ' "A-x%1".
        sReturnString = Replace(sReturnString, "%2", Trim(sString2), , , CompareMethod.Text)
        ' In contrast, a "%3" contained in sString1 or sString2 is replaced here by sString3. For
        ' example, the text "%1" with sString1 "a%3" and sString3 "b" becomes "ab".
        sReturnString = Replace(sReturnString, "%3", Trim(sString3), , , CompareMethod.Text)
        ' Assigning to the function name sets the return value, which is handed back when End
        ' Function is reached. Nothing is cached between calls except the language.txt content, so
        ' every call repeats the lookup and the placeholder replacement.
        LRSCommon = sReturnString


    End Function
End Module
