Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia
Imports System.Threading

Partial Module vb_Utils

#Region "LRS"
    ''' <summary>
    ''' Returns the text for message number StringIndex in the selected language, with %1..%3 filled
    ''' from the optional arguments. The language is chosen in this order: a code in language.txt,
    ''' then the Language app setting, then the current thread culture. The number is matched
    ''' exactly against the cases below.
    ''' </summary>
    Function LRSCommon(ByVal StringIndex As Long, Optional ByVal sString1 As String = Nothing, Optional ByVal sString2 As String = Nothing, Optional ByVal sString3 As String = Nothing) As String
        ' Holds the language name that decides which text comes back. It is filled first from the
        ' Language setting or the thread culture, and may then be replaced by one of the four
        ' fixed names that the language.txt codes map to. It is read only by the name test that
        ' sets the language flags.
        Dim sString As String
        ' The four text variables below each receive this number's text in one language inside the
        ' Select Case. Only one of them is returned. The English one is also the fallback when the
        ' chosen language's text is empty, so it has a role the other three do not.
        Dim sNorskString As String
        Dim sEngelskString As String
        Dim sSvenskString As String
        Dim sDanskString As String
        ' This value is kept between calls for the life of the process. When language.txt holds
        ' text, it is read only once. A missing file is cached as "no file" and is never looked
        ' for again. So adding, removing or editing the file takes effect only after a restart.
        ' The Language setting and the culture are read again on every call.
        Static sLanguageString As String = ""
        ' The raw Language app setting, read again on every call. It is copied whole into sString
        ' and compared exactly against the accepted names, so a value such as "da " with a
        ' trailing space matches nothing and gives English.
        Dim sAlternativeLanguage As String
        ' At most one of these three flags is set by the name test. When none is set, the final
        ' choice falls through to English, so English needs no flag of its own.
        Dim bNorwegian As Boolean
        Dim bDanish As Boolean
        Dim bSwedish As Boolean
        ' Scripting.FileSystemObject and TextStream come from the Windows Script Runtime COM
        ' library. They are used only to test for and read language.txt, and only on calls where
        ' the cached file value is still empty.
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream


        ' Every text starts as "" rather than Nothing. A number without a Case, or a Case that
        ' sets nothing, then reaches the fallbacks below with empty text.
        sNorskString = ""
        sEngelskString = ""
        sSvenskString = ""
        sDanskString = ""
        ' Locals other than the Static one start fresh on each call, so these assignments only
        ' make the starting state explicit. The name test further down is the only place a flag is
        ' turned True.
        bNorwegian = False
        bDanish = False
        bSwedish = False

        ' The result is built in steps: first the chosen language's text, then the English
        ' fallback, then the missing-text message, and last the placeholder substitution. The
        ' If/Else chain below assigns it in every path, so this starting value is always
        ' overwritten.
        LRSCommon = ""

        ' AppSettings returns Nothing when the key is absent, and VB string comparison treats
        ' Nothing as "". So an absent key and an empty value both fall back to the culture.
        sAlternativeLanguage = System.Configuration.ConfigurationManager.AppSettings("Language")
        If sAlternativeLanguage = "" Then
            ' CultureInfo.ToString gives the culture name, for example "nb-NO". The invariant
            ' culture gives an empty name, which matches no language and so gives English.
            sString = Thread.CurrentThread.CurrentCulture.ToString
        Else
            ' The setting wins over the culture. A recognised code in language.txt, checked below,
            ' overrides it in turn.
            sString = sAlternativeLanguage
        End If

        ' FileExists, OpenTextFile and ReadAll run with no error handler here. An error from any
        ' of them therefore goes to the caller, and the cache keeps its empty value, so the next
        ' call tries the file again.
        If sLanguageString = "" Then
            ' The FileSystemObject is created only on this path. On the found-file branch it is
            ' released after the read. On the missing-file branch it simply goes out of scope when
            ' the call returns.
            oFs = New Scripting.FileSystemObject
            ' The file is looked for in the application's own folder, not in the current working
            ' folder.
            If oFs.FileExists(My.Application.Info.DirectoryPath & "\language.txt") Then
                'OK - Read from file
                oFile = oFs.OpenTextFile(My.Application.Info.DirectoryPath & "\language.txt")
                ' The whole file content is compared below, so the file must hold exactly one of
                ' the four codes. A trailing line break, a space or any other text matches none of
                ' them and leaves the setting or culture in force. If the file gives back an empty
                ' string, the cache stays "" and the file is opened again on every call.
                If Not oFile.AtEndOfStream Then
                    ' ReadAll takes all remaining text of the file as one string in one call. That
                    ' exact string becomes the cached value and is tested against the four codes
                    ' on every later call for the rest of the process.
                    sLanguageString = oFile.ReadAll
                End If
                ' The stream is closed right after the read, so the file is not held open between
                ' calls.
                oFile.Close()
                ' Setting both references to Nothing drops this call's hold on the COM objects.
                ' The cached string keeps no link to the file itself.
                oFile = Nothing
                oFs = Nothing
            Else
                'Not OK - reply with some empty stuff.
                sLanguageString = "no file"
            End If
        End If
        ' A recognised code in language.txt overrides both the Language setting and the system
        ' culture. When the file is missing, or holds any other text, sString keeps the value
        ' chosen above.
        If sLanguageString <> "no file" Then
            ' Each code is turned into a name the test below accepts. Norwegian is mapped to
            ' "nn-NO", one of the two Norwegian names recognised there.
            If sLanguageString = "406" Then
                'Danish
                sString = "da"
            ElseIf sLanguageString = "41d" Then
                'Swedish
                sString = "se"
            ElseIf sLanguageString = "414" Then
                'Norwegian
                sString = "nn-NO"
            ElseIf sLanguageString = "809" Then
                'English
                sString = "en"
            End If
        End If

        ' Only these exact names select a language. A culture such as "da-DK" or "sv-SE" equals
        ' none of them and ends in English. So does a setting of "sv" or "nb": Swedish needs "se",
        ' and Norwegian needs "nb-NO" or "nn-NO".
        If sString = "nb-NO" Or sString = "nn-NO" Then
            ' Both Norwegian culture names select the same Norwegian text. Each number has only
            ' one Norwegian variant, so users with nb-NO or nn-NO see the same wording. The 414
            ' code from language.txt also arrives here, as nn-NO.
            bNorwegian = True
        ElseIf sString = "da" Then
            ' For Danish and Swedish, only the bare names "da" and "se" are accepted. These are
            ' the same names the language.txt codes are mapped to above, so a file code always
            ' reaches one of these branches.
            bDanish = True
        ElseIf sString = "se" Then
            bSwedish = True
        Else
            ' When no name matched, this leaves bNorwegian False, as it already was. All three
            ' flags stay False, and the English branch is taken at the end.
            bNorwegian = False
        End If

        ' Numbers are grouped in blocks (10000, 20000, 30000, 35000, 40000, 41000, 45000, 50000,
        ' 64001 onward), most opened by a header entry. A number not listed here leaves all four
        ' texts empty, so it ends in the missing-text message. Select Case takes the first
        ' matching Case, so if a number were listed twice the second entry would never be reached.
        Select Case StringIndex

            '******* GENERAL ********
            Case 10000
                ' Header entries like this mark where a block starts. They have the same text in
                ' every language, apart from a few Norwegian ones at 50000, and contain no
                ' placeholders.
                sNorskString = "-------- LRS for vb_Utils --------"
                ' Header entries take no arguments. Calling with 10000 simply returns this marker
                ' line, whatever language is selected.
                sEngelskString = "-------- LRS for vb_Utils --------"
                sSvenskString = "-------- LRS for vb_Utils --------"
                sDanskString = "-------- LRS for vb_Utils --------"

            ' 10015 has the same Norwegian, Swedish and Danish text as 20046. Only the English
            ' differs: it ends in a period here and in " !" at 20046. They are separate Cases, so
            ' editing one leaves the other unchanged.
            Case 10015
                sNorskString = "PelnoVik avbrytes."
                sEngelskString = "PelnoVik terminates."
                sSvenskString = "PelnoVik avbryts."
                sDanskString = "PelnoVik afbrydes."

            ' 10016 has no placeholders, so any arguments passed with it are dropped. The
            ' Norwegian and Danish texts are identical literals, each kept separately.
            Case 10016
                sNorskString = "Kontakt din leverandør."
                sEngelskString = "Contact Your dealer."
                sSvenskString = "Kontakta din leverantör."
                sDanskString = "Kontakt din leverandør."

            ' 15006 ends without a period in all four languages. The text is returned exactly as
            ' written, because only the arguments are trimmed, never the text itself.
            Case 15006
                sNorskString = "PelnoVik avsluttes"
                sEngelskString = "PelnoVik terminates"
                sSvenskString = "PelnoVik avslutas"
                sDanskString = "PelnoVik afsluttes"

            ' The Danish text of 15007 is the same literal as the Norwegian one. Because it is not
            ' empty, Danish users see it as it stands. The English fallback applies only when the
            ' chosen text is empty.
            Case 15007
                sNorskString = "Feil i filsti for databasekopi"
                sEngelskString = "Error in filepath for copy of database"
                sSvenskString = "Fel i filbana för databasekopi"
                sDanskString = "Feil i filsti for databasekopi"

            ' Second block header. This block runs on through 25007, and the 25000 numbers have no
            ' header entry of their own.
            Case 20000
                sNorskString = "-------- LRS for BB_Utils -------"
                sEngelskString = "-------- LRS for BB_Utils -------"
                sSvenskString = "-------- LRS for BB_Utils -------"
                sDanskString = "-------- LRS for BB_Utils -------"

            Case 20001
                ' %1 is joined to the word with no space, and arguments are trimmed before
                ' insertion. A caller therefore cannot add a separating space through sString1: "X
                ' " gives "The Xcode, ...". %2 is the rejected code.
                sNorskString = "%1koden, %2, er ikke gyldig"
                sEngelskString = "The %1code, %2, is not valid"
                ' The Swedish text of 20001 has no commas around %2, unlike the other three. The
                ' rejected code therefore runs straight into the surrounding words.
                sSvenskString = "%1koden %2 är ogiltig"
                sDanskString = "%1koden, %2, er ikke gyldig"
            ' 20002 is a plain sentence with no placeholders. It, 20003 and 20004 take no
            ' arguments, so anything passed with them is discarded.
            Case 20002
                sNorskString = "Kun bokstaver og tall er gyldige karakterer."
                sEngelskString = "Only letters and numbers are valid characters."
                sSvenskString = "Endast bokstäver och siffror är giltiga tecken."
                sDanskString = "Kun bogstaver og tal er gyldige karakterer."

            ' The lengths 8 and 11 in 20003 are literal text, not placeholders. If the accepted
            ' lengths change elsewhere, all four literals must be edited by hand.
            Case 20003
                sNorskString = "Lengden på feltet må være på enten 8 eller 11 posisjoner."
                sEngelskString = "The length of the field should be either 8 or 11 characters."
                sSvenskString = "Fältlängden måste vara antingen 8 eller 11 teckenpositioner."
                sDanskString = "Længden på feltet skal være enten 8 eller 11 tegn."

            ' 20004 and 20039 both say a code must be numeric. They are separate numbers with
            ' different wording, so callers get different texts depending on which one they ask
            ' for.
            Case 20004
                sNorskString = "Kun tall er tillatt i koden."
                sEngelskString = "Only numbers are allowed in the code."
                sSvenskString = "Endast siffror tillåts i koden."
                sDanskString = "Kun tal er tilladt i koden."

            ' 20005 takes the required length as %1. The English says digits while the others say
            ' positions or characters, but all four receive the same argument, inserted as passed.
            Case 20005
                sNorskString = "Lengden på koden må være på eksakt %1 posisjoner."
                sEngelskString = "The length of the code should be exactly %1 digits."
                sSvenskString = "Kodlängden måste vara exakt %1 teckenpositioner."
                sDanskString = "Længden på koden skal være på nøjagtigt %1 tegn."

            ' Numbered messages like 20006 carry their number as literal text at the start. The
            ' prefix is not taken from StringIndex, so moving a text to a new Case also means
            ' editing its prefix in all four languages.
            Case 20006
                sNorskString = "20006: Koden på 'indbetalingskortet' må være nummerisk."
                sEngelskString = "20006: The code on the 'indbetalingskort' must be numeric."
                ' In a VB string literal only a doubled double quote is an escape. Each '' here
                ' therefore reaches the user as two apostrophe characters.
                sSvenskString = "20006: Koden på ''inbetalningskortet'' måste vara numerisk."
                sDanskString = "20006: Koden på 'indbetalingskortet' skal være numerisk."

            ' 20007 is a label ending in a colon with no trailing space. A caller appending the
            ' code value after it must supply any separator itself.
            Case 20007
                sNorskString = "Oppgitt kode:"
                sEngelskString = "Code stated:"
                sSvenskString = "Angiven kod:"
                sDanskString = "Angivet kode:"


            Case 20008
                ' %1 is the code value and %2 the expected length, in the same order in all four
                ' texts.
                sNorskString = "20008: Lengden på et 'indbetalingskort' med 'kortartskode' %1, er på %2 tall."
                sEngelskString = "20008: The length of a 'indbetalingskort' with 'kortartskode' %1, is %2 digits long."
                sSvenskString = "20008: Längden på ett inbetalningskort med ''referensnummer'' %1 är %2 siffror."
                sDanskString = "20008: Længden på et 'indbetalingskort' med 'kortartkode' %1, er på %2 tal."

            Case 20009
                ' %1 appears twice, and both are filled with sString1. Only the English text puts
                ' a line break before the second part.
                sNorskString = "20009: '%1' er ikke gyldig. Modulus-kontrollen gir en feil. Angitt '%1':"
                sEngelskString = "20009: The '%1' is not valid. The modulus-check reports an error." & vbLf & "'%1' stated:"
                sSvenskString = "20009: ''%1'' är ogiltigt. Modulkontrollen genererar ett fel. Angivet ''%1''':"
                sDanskString = "20009: '%1' er ikke gyldig. Modulus-kontrollen giver en fejl. Angivet '%1':"

            Case 20010
                ' The English text below has no %1 and names TBI directly. sString1 therefore
                ' appears only in the Norwegian, Swedish and Danish texts.
                sNorskString = "20010: 'Kortartkoden' er ikke implementert i %1. Kortartkode:"
                sEngelskString = "20010: The 'kortartkode' is not implemented in TBI. Kortartkode:"
                sSvenskString = "20010: ''Referensnumret'' är inte implementerat i %1. Referensnummer:"
                sDanskString = "20010: 'Kortartkoden' er ikke implementeret i %1. Kortartkode:"

            Case 20011
                ' %1 is the folder. The file name DEBACCLIST.DAT is fixed in every language, so
                ' only the folder comes from the caller.
                sNorskString = "Vennligst overfør ny kontofil fra TBI Windows." & vbLf & _
                "Logg på www.zenmetro.no - Velg menyen ‘Administrasjon’ I ZENMETRO Connect." & vbLf & _
                "Velg ’Generelt’ og klikk på linken ’Last ned kontoliste’ " & vbLf & _
                "Lagre filen i %1 med filnavn DEBACCLIST.DAT" & vbLf & _
                "Start deretter PelnoVik på vanlig måte."
                ' Each line of 20011 is joined with vbLf, and the statement spans several source
                ' lines through the _ continuation. Adding a line means adding both a
                ' concatenation and a continuation, or the statement no longer compiles.
                sEngelskString = "Please transfer the accountfile from TBI Windows." & vbLf & _
                "Please logg on to www.ZenmeTro.no - Select the ‘Personal settings’ menu in ZENMETRO Connect." & vbLf & _
                "Choose 'General', and click on the link ‘Download account list'" & vbLf & _
                "Save the file in %1 with filename DEBACCLIST.DAT" & vbLf & _
                "Start PelnoVik as usual."
                ' The Swedish and Danish texts of 20011 run several steps into one line, where
                ' Norwegian and English give each its own line. The Swedish one puts three vbLf in
                ' a row before and after that line. Both end with a vbTab that is returned to the
                ' caller as part of the text.
                sSvenskString = "Överför en ny kontofil från ZENMETRO Connect." & vbLf & vbLf & vbLf & _
                "Logga in på www.zenmetro.se - Välj menyn ''Administration'' i ZENMETRO Connect, " & _
                "välj ''Generellt'', klicka på länken för att hämta kontolistan " & _
                "och spara filen i %1 med namnet DEBACCLIST.DAT" & vbLf & vbLf & vbLf & _
                "Starta sedan PelnoVik som vanligt." & vbTab
                sDanskString = "Overfør ny kontofil fra ZENMETRO Connect." & vbLf & _
                "Log på www.zenmetro.no - Vælg menuen 'Administration' i ZENMETRO Connect, " & _
                "Vælg 'Generelt', Klik på linket 'Download kontoliste', " & _
                "og gem filen i %1 med filnavn DEBACCLIST.DAT" & vbLf & _
                "Start derefter PelnoVik på normal vis." & vbTab

            ' %1 is the debit account. Like every argument it is trimmed, so leading zeros survive
            ' but surrounding spaces do not. For example, " 0123 " goes in as "0123".
            Case 20012
                sNorskString = "20012: Debet kontonummer %1 er ukjent for PelnoVik."
                sEngelskString = "20012: The debitaccount %1 is unknown to PelnoVik."
                sSvenskString = "20012: Debetkontonummer %1 är okänt för PelnoVik."
                sDanskString = "20012: Debet kontonummer %1 er ukendt for PelnoVik."

            Case 20013
                ' %1 is the SWIFT address and %2 the account, in the same order in all four texts.
                sNorskString = "20013: SWIFT-adressen %1 registrert på konto: %2 er ugyldig."
                sEngelskString = "20013: The SWIFT-address %1 registered on the account: %2 is not valid."
                sSvenskString = "20013: SWIFT-adressen %1 som registrerats för konto: %2 är ogiltigt."
                sDanskString = "20013: SWIFT-adressen %1 registreret på konto: %2 er ugyldig."

            ' The English text of 20014 ends right after %1 with no period, while the other three
            ' end with one.
            Case 20014
                sNorskString = "20014: Det er ikke registrert en SWIFT-adresse på konto: %1."
                sEngelskString = "20014: No SWIFT-address is registered on the account: %1"
                sSvenskString = "20014: Det finns ingen registrerad SWIFT-adress för konto: %1."
                sDanskString = "20014: Der er ikke registreret en SWIFT-adresse på konto: %1."

            ' Three lines are joined with vbLf. The digits 7, 8 and 9 are fixed text, and %1 is
            ' the number that was entered. The Swedish and Danish texts end with a space and a
            ' vbTab after the closing colon.
            Case 20015
                sNorskString = "20015: Kreditornummeret er ikke gyldig." & vbLf & "Startsifferet er alltid 7, 8 eller 9." & vbLf & "Angitt '%1':"
                sEngelskString = "20015: The creditornumber is not valid." & vbLf & "The startdigit should be either 7, 8 or 9." & vbLf & "'%1' stated:"
                sSvenskString = "20015: Kreditnumret är ogiltigt." & vbLf & "Startsiffran är alltid 7, 8 eller 9." & vbLf & "Angivet ''%1'': " & vbTab
                sDanskString = "20015: Kreditornummeret er ikke gyldigt." & vbLf & "Starttallet er altid 7, 8 eller 9." & vbLf & "Angivet '%1': " & vbTab

            ' In 20016, %1 names the format that rejected the code. The text ends in a colon, so
            ' the caller can follow it with the code itself.
            Case 20016
                sNorskString = "20016: FIK-koden er ikke gyldig for formatet %1. Oppgitt kode:"
                sEngelskString = "20016: The FIK-code is not valid in the format %1. Code stated:"
                sSvenskString = "20016: Gironumret är inte giltig för formatet %1. Angivet nummer:"
                sDanskString = "20016: Gironummeret er ikke gyldigt for formatet %1. Angivet kode:"

            ' %1 is the voucher number. With no argument, the placeholder becomes "" and the text
            ' ends as "Bilagsnummer: ", with the space after the colon left in place.
            Case 20017
                sNorskString = "20017: En uventet feil oppstod under behandling av bilagsnummeret. Bilagsnummer: %1"
                sEngelskString = "20017: An unexpected error occured when adding the voucherno. Voucherno.: %1"
                sSvenskString = "20017: Ett oväntat fel uppstod under behandling av verifikationsnumret. Verifikationsnummer: %1"
                sDanskString = "20017: Der opstod en uventet fejl under behandling af bilagsnummeret. Bilagsnummer: %1"

            ' 20018 takes no arguments. Its two lines are joined with vbLf, and the Swedish and
            ' Danish texts end with a tab.
            Case 20018
                sNorskString = "20018: PelnoVik forsøker å legge på et bilagsnummer på betalingen," & vbLf & "men det er ikke angitt noe bilagsnummer."
                sEngelskString = "20018: PelnoVik tries to add a vouchernumber to the payment," & vbLf & "but no voucherno is stated."
                sSvenskString = "20018: PelnoVik försöker lägga till ett verifikationsnummer för betalningen" & vbLf & "men inget verifikationsnummer har angetts." & vbTab
                sDanskString = "20018: PelnoVik forsøger at tilføje et bilagsnummer på betalingen," & vbLf & "men der er ikke angivet noget bilagsnummer." & vbTab

            ' 20019 has no number prefix and no placeholders, so any arguments are ignored. The
            ' text is returned unchanged.
            Case 20019
                sNorskString = "Vennligst gå inn på Oppsett i PelnoVik, og legg inn korrekte data på klienten."
                sEngelskString = "Please enter Setup in PelnoVik, and add the necessary data on the client."
                sSvenskString = "Gå till Vyer i PelnoVik och ange rätt data för klienten."
                sDanskString = "Gå ind på Opsætning i PelnoVik, og angiv de korrekte data på klienten."

            Case 20020
                ' %1 names the ID twice, in the rule and in the prompt, and %2 is the minimum
                ' length. The Danish text has no space before "cifre", so a 6 gives "6cifre".
                sNorskString = "20020: %1-ID må være minimum %2 siffer lang. " & vbLf & "Oppgitt %1-ID:"
                sEngelskString = "20020: The %1 must be minimum %2 numbers long. " & vbLf & "%1 stated:"
                sSvenskString = "20020: %1-ID måste vara minst %2 siffror långt." & vbLf & "Angivet %1-ID: " & vbTab
                sDanskString = "20020: %1-ID må være minimum %2cifre langt." & vbLf & "Angivet %1-ID: " & vbTab

            Case 20021
                ' Same layout as 20020: %1 appears twice, and %2 is the maximum length.
                sNorskString = "20021: %1-ID kan ikke være lenger enn %2 siffer lang." & vbLf & "Oppgitt %1-ID:"
                sEngelskString = "20021: The %1 can't be more than %2 numbers long." & vbLf & "%1 stated:"
                sSvenskString = "20021: %1-ID får inte vara över %2 siffror långt." & vbLf & "Angivet %1-ID: " & vbTab
                sDanskString = "20021: %1-ID kan ikke være længere end %2 cifre langt." & vbLf & "Angivet %1-ID: " & vbTab

            ' The Swedish and Danish texts of 20022 are the same literal as the Norwegian one, so
            ' Swedish and Danish users see the Norwegian wording. The angle brackets are part of
            ' the returned text.
            Case 20022
                sNorskString = "<Ikke legg på kode>"
                sEngelskString = "<Don't add a standard code>"
                sSvenskString = "<Ikke legg på kode>"
                sDanskString = "<Ikke legg på kode>"

            ' The line break in 20023 is vbLf in all four texts. The Swedish text has two in a
            ' row, which gives an empty line. The Swedish and Danish texts end with a tab.
            Case 20023
                sNorskString = "PelnoVik kan ikke finne filen som inneholder gyldige koder til Norges Bank." & _
                                 vbLf & "Kontakt din forhandler, eller skriv inn korrekt kode hvis du kjenner den."
                sEngelskString = "PelnoVik can't localize the file containing valid codes to the Central Bank of Norway." & vbLf & _
                                "Contact Your dealer, or enter the correct code if You know it."
                sSvenskString = "PelnoVik kan inte hitta filen med giltiga koder till Riksbanken." & vbLf & vbLf & _
                    "Kontakta din återförsäljare eller ange rätt kod om du känner till den." & vbTab
                sDanskString = "PelnoVik kan ikke finde den fil, der indeholder gyldige koder til Nationalbanken." & vbLf & _
                    "Kontakt din forhandler, eller skriv korrekt kode, hvis du kender den." & vbTab

            ' 20024 is written in capitals in every language and has no placeholder.
            Case 20024
                sNorskString = "FINNER IKKE FIL"
                sEngelskString = "NO FILE FOUND"
                sSvenskString = "HITTAR INTE FIL"
                sDanskString = "FIL IKKE FUNDET"


                '******* SKAPEXPORT
            Case 20025
                sNorskString = "Ingen poster oppdatert (Feil dato?)" & vbLf & vbLf & "SQL:" & vbLf & "%1"
                sEngelskString = "No records updated (Wrong date?)" & vbLf & vbLf & "SQL:" & vbLf & "%1"
                sSvenskString = "Inga poster har uppdaterats (fel datum?)" & vbLf & vbLf & "SQL:" & vbLf & "%1" & vbTab
                sDanskString = "Ingen poster opdateret (Forkert dato?)" & vbLf & vbLf & "SQL:" & vbLf & "%1" & vbTab

            Case 20026
                ' Only the Norwegian and English texts carry %1. The Swedish and Danish texts end
                ' without it, so the file name is dropped for those languages.
                sNorskString = "PelnoVik kjenner ikke formatet på filen." & vbCrLf & "Filnavn: %1"
                sEngelskString = "PelnoVik is unable to detect the format of the file." & vbCrLf & "Filename: %1"
                sSvenskString = "PelnoVik kan inte identifiera formatet på filen."
                sDanskString = "PelnoVik kender ikke formatet på filen."

            ' 20027 has the same English text as 64051. The Norwegian and Swedish texts differ
            ' between the two numbers, so the two are not interchangeable for those users.
            Case 20027
                sNorskString = "Legg inn belastningskonto"
                sEngelskString = "Please input fromaccount"
                sSvenskString = "Ange debiteringskonto"
                sDanskString = "Angiv frakonto"

            ' 20028 and 20029 are short headings with no number prefix, no placeholders and no
            ' final period.
            Case 20028
                sNorskString = "Feil i kontolengde"
                sEngelskString = "Error in accountlength"
                sSvenskString = "Fel i kontolängd"
                sDanskString = "Fejl i kontolængde"

            Case 20029
                sNorskString = "Feil i CDV-kontroll"
                sEngelskString = "Error in CDV-control"
                sSvenskString = "Fel i CDV-kontroll"
                sDanskString = "Fejl i CDV-kontrol"

            ' The date pattern in 20030 is fixed text, not taken from any culture setting. The
            ' Swedish version writes the year part as åååå.
            Case 20030
                sNorskString = "Legg inn dato (dd.mm.yyyy)"
                sEngelskString = "Enter date (dd.mm.yyyy)"
                sSvenskString = "Ange datum (dd.mm.åååå)"
                sDanskString = "Angiv dato (dd.mm.yyyy)"

            ' 20031 is a short prompt with no number prefix and no arguments, returned as written.
            Case 20031
                sNorskString = "Vennligst prøv igjen!"
                sEngelskString = "Please try again!"
                sSvenskString = "Försök igen!"
                sDanskString = "Prøv igen!"

            ' 20032 to 20034 each end with a space and a hyphen. The wrong value is not a
            ' placeholder here, so a caller must append it after the returned text.
            Case 20032
                sNorskString = "Feil i årstall -"
                sEngelskString = "Erroneus year stated -"
                sSvenskString = "Fel i årtal -"
                sDanskString = "Fejl i årstal -"

            Case 20033
                sNorskString = "Feil i måned -"
                sEngelskString = "Erroneus month stated -"
                sSvenskString = "Fel i månad -"
                sDanskString = "Fejl i måned -"

            ' The day message ends in the same " -" form as the year and month messages, so the
            ' three can be finished the same way by the caller.
            Case 20034
                sNorskString = "Feil i dag -"
                sEngelskString = "Erroneus day stated -"
                sSvenskString = "Fel i dag -"
                sDanskString = "Fejl i dag -"

            Case 20035
                ' Placeholders are filled by number, not by where they appear. Here sString2, the
                ' date that was entered, comes first, and sString1, the format, follows the line
                ' break.
                sNorskString = "Feil i dato: %2" & vbLf & "Legg inn dato på formatet %1"
                sEngelskString = "Erroneus date stated: %2" & vbLf & "Use the format %1, when You enter the date."
                sSvenskString = "Fel i datum: %2" & vbLf & "Ange datum i formatet %1" & vbTab
                sDanskString = "Fejl i dato: %2" & vbLf & "Angiv dato på formatet %1" & vbTab

            ' 20036 is a short exclamation with no placeholder. The date itself is shown by other
            ' numbers, such as 20038.
            Case 20036
                sNorskString = "Ugyldig dato!"
                sEngelskString = "Erroneus date stated!"
                sSvenskString = "Ogiltigt datum!"
                sDanskString = "Ugyldig dato!"

            ' 20037 states no range. The limits of the valid span are neither part of the text nor
            ' passed as arguments.
            Case 20037
                sNorskString = "Den angitte datoen er utenfor det gyldige tidsrommet."
                sEngelskString = "The date stated is outside the valid span."
                sSvenskString = "Det angivna datumet är utanför den giltiga tidsperioden."
                sDanskString = "Den angivne dato er uden for det gyldige tidsrum."

            ' 20038 places the date as %1, exactly as the caller formatted it. 64050 is a similar
            ' label that uses the same Swedish text but different wording in the other three
            ' languages.
            Case 20038
                sNorskString = "Angitt dato: %1"
                sEngelskString = "Date stated: %1"
                sSvenskString = "Angivet datum: %1"
                sDanskString = "Angivet dato: %1"

            ' 20039 uses a hyphen after its number, where many numbered texts in this block use a
            ' colon.
            Case 20039
                sNorskString = "20039 - Referencekode må være numerisk."
                sEngelskString = "20039 - The Referencecode must be numeric."
                sSvenskString = "20039 - Referenskod måste anges med siffror."
                sDanskString = "20039 - Referencekode skal være numerisk."

            ' 20040 to 20044 are field labels ending in a colon with no trailing space. 20044 has
            ' exactly the same four texts as 41021.
            Case 20040
                sNorskString = "Fra konto:"
                sEngelskString = "From account:"
                sSvenskString = "Från konto:"
                sDanskString = "Fra konto:"

            Case 20041
                ' 20041 and 20042 have no trailing space, unlike 20053 to 20056, so any spacing
                ' before an appended value is the caller's to add.
                sNorskString = "Forfallsdato:"
                sEngelskString = "Duedate:"
                sSvenskString = "Förfallodatum:"
                sDanskString = "Forfaldsdato:"

            Case 20042
                sNorskString = "Til:"
                sEngelskString = "To:"
                sSvenskString = "Till:"
                sDanskString = "Til:"

            Case 20043
                sNorskString = "Til konto:"
                sEngelskString = "To account:"
                sSvenskString = "Till konto:"
                sDanskString = "Til konto:"

            Case 20044
                sNorskString = "Beløp:"
                sEngelskString = "Amount:"
                sSvenskString = "Belopp:"
                sDanskString = "Beløb:"

            ' 20045 has no placeholder. The account it speaks of is not passed in.
            Case 20045
                sNorskString = "Betaling til egen konto krever at mottakerkonto er innmeldt i klientoppsettet i PelnoVik."
                sEngelskString = "Payment to own account requires receivers account set in PelnoVik's clientsetup."
                sSvenskString = "Betalning till eget konto kräver att mottagarkontot har angetts i klientvyn i PelnoVik."
                sDanskString = "Betaling til egen konto kræver, at modtagerkonto er oprettet i klientopsætningen i PelnoVik."

            ' No Cases exist between 20046 and 20050, so 20047 to 20049 return the missing-text
            ' message.
            Case 20046
                sNorskString = "PelnoVik avbrytes."
                sEngelskString = "PelnoVik terminates !"
                sSvenskString = "PelnoVik avbryts."
                sDanskString = "PelnoVik afbrydes."

            ' The Danish text of 20050 is the same literal as the Norwegian one.
            Case 20050
                sNorskString = "20050 - Det er angitt mer enn en konto for kontantrabatt."
                sEngelskString = "20050 - More than one account is marked as dicount account."
                sSvenskString = "20050 - Det er angeven flera enn ett konto för kontantrabattering."
                sDanskString = "20050 - Det er angitt mer enn en konto for kontantrabatt."

            ' 20051 and 20052 put their number before a hyphen as literal text. The counts they
            ' speak of are not passed as arguments.
            Case 20051
                sNorskString = "20051 - Det er angitt mer enn en SQL for å validere innbetalingene mot ERP systemet."
                sEngelskString = "20051 - More than one SQL is stated to verify the payments against the ERP-system."
                sSvenskString = "20051 - Mer än en SQL anges för att verifiera betalningarna mot ERP-systemet."
                sDanskString = "20051 - Flere end en SQL er angivet for at verificere betalingerne mod ERP-systemet."

            ' The Danish text of 20052 ends without a period, unlike the other three.
            Case 20052
                sNorskString = "20052 - Det må angis like mange spørringer for alle tilkoblingene mot ERP-systemet i PelnoVik."
                sEngelskString = "20052 - The same number of SQL's must be stated for all connections in PelnoVik."
                sSvenskString = "20052 - Samma antal SQL måste anges för alla anslutningar i PelnoVik."
                sDanskString = "20052 - Det samme antal SQL'er skal angives for alle forbindelser i PelnoVik"

            ' 20053 to 20056 end with a space inside the literal. Only arguments are trimmed,
            ' never the text, so that space stays and a caller can append a value directly after
            ' it.
            Case 20053
                sNorskString = "Debitors navn: "
                sEngelskString = "Debtor's name: "
                sSvenskString = "Gäldenärens namn: "
                sDanskString = "Debitors navn: "

            Case 20054
                sNorskString = "Debitors konto: "
                sEngelskString = "Debtor's account: "
                sSvenskString = "Gäldenärens konto: "
                sDanskString = "Debitors konto: "

            Case 20055
                sNorskString = "Kreditors konto: "
                sEngelskString = "Creditor's account: "
                sSvenskString = "Borgenärs konto: "
                sDanskString = "Kreditors konto: "

            ' The Danish text of 20056 is the Norwegian literal unchanged.
            Case 20056
                sNorskString = "Beløp postering: "
                sEngelskString = "Amount posting: "
                sSvenskString = "Belopp bokföring: "
                sDanskString = "Beløp postering: "


            ' 25001 sits in the 20000 block with no header entry of its own. Its number prefix is
            ' literal text, like those of the 20000 messages.
            Case 25001
                ' Database
                sNorskString = "25001: Kunne ikke koble til ekstern database."
                sEngelskString = "25001: Couldn't connect to external database."
                sSvenskString = "25001: Kunde inte ansluta till extern databas."
                sDanskString = "25001: Kunne ikke koble til ekstern database."

            ' 25002 ends with a colon, so the error text reported by the connection can follow it.
            Case 25002
                ' Database
                sNorskString = "Påloggingen til databasen rapporterte følgende feil:"
                sEngelskString = "The connection reported the following error:"
                sSvenskString = "Inloggningen på databasen genererade följande fel:"
                sDanskString = "Pålogningen til databasen rapporterede følgende fejl:"

            ' 25003 has no placeholder. The connection string it refers to is shown through 25004,
            ' which is a label only.
            Case 25003
                ' Database
                sNorskString = "Feil under oppbygning av påloggingsstreng."
                sEngelskString = "Error during the building of the connectionstring."
                sSvenskString = "Fel under konstruktion av inloggningssträng."
                sDanskString = "Fejl under opbygning af pålogningsstreng."

            ' 25004 is a label for the connection string. The string itself is not a placeholder
            ' here, so any value passed is dropped.
            Case 25004
                ' Database
                sNorskString = "Påloggingsstreng:"
                sEngelskString = "Connectionstring:"
                sSvenskString = "Inloggningssträng:"
                sDanskString = "Pålogningsstreng:"

            ' 25005 points to where the connection string can be tested or changed. Its menu names
            ' are fixed text in each language.
            Case 25005
                'Prompt
                sNorskString = "For å teste/endre påloggingsstreng, gå inn på Firmaopplysninger under Oppsett i PelnoVik."
                sEngelskString = "To test/change the connectionstring, start PelnoVik and select Company under Setup in the menu."
                sSvenskString = "Testa/ändra inloggningssträngen i företagsinformationen under Vyer i PelnoVik."
                sDanskString = "For at teste/ændre pålogningsstreng, gå ind på Firmaoplysninger under Opsætning i PelnoVik."
            ' %1 is the connection string the name could not be read from. It is inserted whole,
            ' with only its surrounding spaces trimmed. The Norwegian text puts a period after it
            ' and the English text does not.
            Case 25006
                ' Database
                sNorskString = "Klarer ikke å finne databasenavn i pålogginsstrengen: %1."
                sEngelskString = "PelnoVik is not able to dedect the database name from the connectionstring: %1"
                sSvenskString = "Det går inte att hitta databasens namn i inloggningssträngen %1"
                sDanskString = "Kan ikke finde databasens navn i påloggingsstrengen: %1"
            ' 25007 takes the folder as %1. In the English text a comma follows it.
            Case 25007
                ' Database
                sNorskString = "Kan ikke ta backup av database. Feil rettigheter på katalog %1."
                sEngelskString = "PelnoVik s not able to make a backup. The folder %1, has wrong permissions."
                sSvenskString = "Det går inte att skapa säkerhetskopior av databasen. Fel behörigheter på katalogen %1"
                sDanskString = "Kan ikke oprette backup af databasen. Forkerte tilladelser på katalog %1"

                '******* IMPORTERROR  **********************
            Case 30000
                ' The English text of the 30000 header has a different dash count and
                ' capitalisation from the other three. It is still only a block marker and takes
                ' no arguments.
                sNorskString = "-------- LRS for vb_Utils --------"
                sEngelskString = "------- LRS for VB_Utils -------"
                sSvenskString = "-------- LRS for vb_Utils --------"
                sDanskString = "-------- LRS for vb_Utils --------"

            ' The offending character goes in as %1. Because each argument is trimmed, a single
            ' space passed as sString1 becomes "". The English text then reads "The character, ,
            ' is not valid in an IBAN-number."
            Case 30001
                ' IBAN
                sNorskString = "30001: Tegnet, %1, kan ikke benyttes i et IBAN-nummer."
                sEngelskString = "30001: The character, %1, is not valid in an IBAN-number."
                sSvenskString = "30001: Tecknet %1 kan inte användas i IBAN-nummer."
                sDanskString = "30001: Tegnet, %1, kan ikke benyttes i et IBAN-nummer."

            ' 30002 names positions 3 and 4 as fixed text and takes no arguments.
            Case 30002
                ' IBAN
                sNorskString = "30002: Posisjon 3 og 4 må være nummeriske i et IBAN-nummer."
                sEngelskString = "30002: Position 3 and 4 in an IBAN-number must be numeric."
                sSvenskString = "30002: Position 3 och 4 måste vara siffror i ett IBAN-nummer."
                sDanskString = "30002: Position 3 og 4 skal være numeriske i et IBAN-nummer."

            ' The two lines of 30003 are joined with vbLf. The Swedish and Danish texts add a
            ' trailing tab.
            Case 30003
                ' IBAN
                sNorskString = "30003: Validering av IBAN-nummere rapporterer en feil." & vbLf & "Utregningen av kontrollsifferene, stemmer ikke overens med de angitte kontrollsifferene."
                sEngelskString = "30003: The IBAN-validation reports an error." & vbLf & "The calculation of the check-digits, doesn't match the check-digits stated."
                sSvenskString = "30003: Ett fel rapporteras under valideringen av IBAN-numret." & vbLf & "De angivna kontrollsiffrorna stämmer inte." & vbTab
                sDanskString = "30003: Validering af IBAN-nummer rapporterer en fejl." & vbLf & "Udregningen af kontrolcifrene, stemmer ikke overens med de angivne kontrolcifre." & vbTab

            ' 30004 to 30007 have no Case, so those numbers return the missing-text message.
            Case 30008
                ' Beloep
                sNorskString = "30008: Feil i innlesningsmodul." & vbLf & "Det må angis mulige desimalskilletegn på beløp."
                sEngelskString = "30008: Error in the import module." & vbLf & "Possible decimal seperators for amount must be stated."
                sSvenskString = "30008: Fel i inläsningsmodul." & vbLf & "Antal tillåtna decimaler måste anges för belopp." & vbTab
                sDanskString = "30008: Fejl i indlæsningsmodul." & vbLf & "Der skal angives mulige decimalskilletegn i beløb." & vbTab

            ' %1 is the amount as the caller passed it. No number formatting is done, so "1
            ' 000,50" keeps its inner space, while outer spaces are trimmed.
            Case 30009
                ' Beloeb
                sNorskString = "30009: Feil i beløp." & vbLf & "Beløpet %1 er ikke gyldig."
                sEngelskString = "30009: Error in amount." & vbLf & "Amount %1 is not valid."
                sSvenskString = "30009: Fel i belopp." & vbLf & "Beloppet %1 är ogiltigt." & vbTab
                sDanskString = "30009: Fejl i beløb." & vbLf & "Beløbet %1 er ikke gyldigt." & vbTab

            ' 30010 has no Case. 30011 places the folder as %1, then two vbLf, which leave an
            ' empty line before the second sentence.
            Case 30011
                sNorskString = "Kan ikke opprette katalogen %1." & vbLf & vbLf & "Feil spesifikajon av katalogen."
                sEngelskString = "Can't create the folder %1." & vbLf & vbLf & "Wrong specification of folder."
                sSvenskString = "Kan inte skapa katalogen %1." & vbLf & vbLf & "Fel specifikation av katalogen." & vbTab
                sDanskString = "Kan ikke oprette kataloget %1." & vbLf & vbLf & "Forkert specifikation for kataloget." & vbTab

            ' 30012, 30014 and 30017 each take a single path part as %1: a folder, a folder and a
            ' drive.
            Case 30012
                sNorskString = "Katalogen %1 er skrivebeskyttet."
                sEngelskString = "The folder %1 is read-only."
                sSvenskString = "Katalogen %1 är skrivskyddad."
                sDanskString = "Katalog %1 er skrivebeskyttet."

            ' 30013 has no placeholder and names no folder, so it can be shown on its own.
            Case 30013
                sNorskString = "Legg inn en annen katalog, eller endre rettighetene."
                sEngelskString = "Change the folder, or change the attributes of the folder."
                sSvenskString = "Amge en annan katalog eller annan behörighet."
                sDanskString = "Angiv et andet katalog, eller ændr rettighederne."

            ' %1 is the missing folder. With no argument, the English text becomes "Folder  does
            ' not exist." with two spaces.
            Case 30014
                sNorskString = "Katalogen %1 finnes ikke."
                sEngelskString = "Folder %1 does not exist."
                sSvenskString = "Katalogen %1 finns inte."
                sDanskString = "Kataloget %1 findes ikke."

            ' 30015 is worded as a question. This function only returns the text, and nothing here
            ' acts on the answer.
            Case 30015
                sNorskString = "Ønsker du å opprette katalogen?"
                sEngelskString = "Do You want to create the folder?"
                sSvenskString = "Vill du skapa katalogen?"
                sDanskString = "Vil du oprette kataloget?"

            ' 30016 takes no arguments. The setup location it mentions is fixed text.
            Case 30016
                sNorskString = "Opprett katalogen, eller endre stien under oppsett."
                sEngelskString = "Create the folder or change the path in setup."
                sSvenskString = "Skapa katalogen eller ändra sökväg i inställningen."
                sDanskString = "Opret kataloget, eller ændr stien under opsætning."

            ' %1 is the drive as passed. For example, "Q:" goes in unchanged, and only outer
            ' spaces are trimmed.
            Case 30017
                sNorskString = "Stasjon %1 finnes ikke."
                sEngelskString = "The drive %1 does not exist."
                sSvenskString = "Station %1 finns inte."
                sDanskString = "Drev %1 findes ikke."

            ' In 30018 the Norwegian and English texts have a space before the vbLf. The Swedish
            ' and Danish texts end with a tab after the last line.
            Case 30018
                sNorskString = "Filen %1 er skrivebeskyttet. " & vbLf & "Kan ikke slette filen."
                sEngelskString = "The file %1 is read-only. " & vbLf & "Can't delete the file."
                sSvenskString = "Filen %1 är skrivskyddad." & vbLf & "Kan inte ta bort filen." & vbTab
                sDanskString = "Filen %1 er skrivebeskyttet." & vbLf & "Kan ikke slette filen." & vbTab

            ' 30019 takes only the file name, with no reason for the failure.
            Case 30019
                sNorskString = "Filen %1 kan ikke slettes."
                sEngelskString = "The file %1 can't be deleted."
                sSvenskString = "Filen %1 kan inte tas bort."
                sDanskString = "Filen %1 kan ikke slettes."

            ' 30020 names the file as %1 and ends with advice on permissions. Its first sentence
            ' matches 30027 in all four languages.
            Case 30020
                sNorskString = "Filen %1 er skrivebeskyttet. Sjekk at bruker har de nødvendige rettigheter."
                sEngelskString = "The file %1 is read-only. Grant the user the appropriate permissions."
                sSvenskString = "Filen %1 är skrivskyddad. Kontrollera att användaren har rätt behörighet."
                sDanskString = "Filen %1 er skrivebeskyttet. Kontroller, at brugeren har de nødvendige rettigheder."
            ' In 30021 the file name %1 is followed by two vbLf, which leave an empty line before
            ' the advice.
            Case 30021
                sNorskString = "Filen %1 er i bruk av en annen applikasjon, eller av en annen PelnoVik-kjøring." & vbLf & vbLf & "Kontroller om en annen applikasjon har filen åpen, eller forsøk å restarte din PC."
                sEngelskString = "The file %1 is locked by another application, or by another instance of PelnoVik." & vbLf & vbLf & "Check if another application has opened the file, or try to restart Your computer."
                sSvenskString = "Filen %1 används i en annan applikation eller i en annan PelnoVik-körning." & vbLf & vbLf & "Kontrollera om filen är öppen i en annan applikation eller prova med att starta om datorn." & vbTab
                sDanskString = "Filen %1 bruges af en anden applikation, eller af en anden PelnoVik-kørsel." & vbLf & vbLf & "Kontroller om filen er åbnet i en anden applikation, eller prøv at genstarte din PC." & vbTab
            ' %1 is the whole path that was checked, inserted after the words "in the path".
            Case 30022
                sNorskString = "Det er ikke spesifisert noe filnavn i filstien %1."
                sEngelskString = "No filename specified in the path %1."
                sSvenskString = "Du har inte specificerat något filnamn i sökvägen %1."
                sDanskString = "Der er ikke specificeret noget filnavn i filstien %1."

            ' In the English text of 30023 the line break comes before "of the path", so %1 shares
            ' a line with those words. The other languages put %1 alone on the second line.
            Case 30023
                sNorskString = "En uventet feil oppstod under validering av filstien:" & vbLf & "%1"
                sEngelskString = "An unexpected error occured during the validation" & vbLf & "of the path: %1"
                sSvenskString = "Ett oväntat fel uppstod under validering av sökvägen:" & vbLf & "%1" & vbTab
                sDanskString = "Der opstod en uventet fejl under validering af filstien:" & vbLf & "%1" & vbTab

            ' 30024 shows the field value after an empty line. The value is inserted unchanged
            ' apart from trimming.
            Case 30024
                sNorskString = "PelnoVik klarer ikke å utlede en gyldig dato fra feltet!" & vbLf & vbLf & "Dato: %1"
                sEngelskString = "PelnoVik can't retrieve a valid date from the field!" & vbLf & vbLf & "Date: %1"
                sSvenskString = "PelnoVik kan inte härleda något giltigt datum från fältet!" & vbLf & vbLf & "Datum: %1" & vbTab
                sDanskString = "PelnoVik kan ikke udlede en gyldig dato fra feltet!" & vbLf & vbLf & "Dato: %1" & vbTab

            ' 30025 is a short heading with no placeholder.
            Case 30025
                sNorskString = "Feil dato!"
                sEngelskString = "Wrong date!"
                sSvenskString = "Fel datum!"
                sDanskString = "Forkert dato!"
            ' 30026 and 30027 take the file name as %1. The English text of 30026 leaves out the
            ' backup wording that the other three include.
            Case 30026
                sNorskString = "Filen %1 er låst og kan ikke flyttes til backup. Kan den være ibruk av et annet program ?"
                sEngelskString = "The file %1 is locked. Check if it is in use by another program."
                sSvenskString = "Filen %1 är låst och kan inte flyttas till en säkerhetskopia. Den kanske används i ett annat program ?"
                sDanskString = "Filen %1 er låst og kan ikke flyttes til backup. Kan den være i brug af et andet program ?"
            Case 30027
                sNorskString = "Filen %1 er skrivebeskyttet."
                sEngelskString = "The file %1 is read-only."
                sSvenskString = "Filen %1 är skrivskyddad."
                sDanskString = "Filen %1 er skrivebeskyttet."

            ' 30028 names the two encodings as fixed text. Only the file name is passed.
            Case 30028
                sNorskString = "Filen %1 er en UTF-8 fil, skal være ASCII."
                sEngelskString = "The file %1 is a UTF-8 file, should be ASCII."
                sSvenskString = "Filen %1 är en UTF-8-fil, måste vara ASCII."
                sDanskString = "Filen %1 er en UTF-8 fil, skal være ASCII."

                '******* NOTIFICATION ERRORS     ******
            Case 30029
                ' %1 is the number of rows the query affected, any count including 0.
                sNorskString = "SQL-en skal oppdatere eksakt 1 rad, denne oppdaterer %1 rad(er)."
                sEngelskString = "The query should affect exactly 1 row, this query updates %1 row(s)."""
                sSvenskString = "SQL-en ska uppdatera exakt 1 rad, denna uppdaterar %1 rad(er)."
                sDanskString = "SQL-en skal opdatere nøjagtigt 1 række, denne opdaterer %1 rækk(er)."

            ' 30050 takes the report number as %1. sString1 is a String, and with Option Strict
            ' Off a numeric argument is converted to String implicitly before it is trimmed and
            ' inserted.
            Case 30050
                sNorskString = "Rapport nummer %1 er ikke en gyldig rapport i PelnoVik."
                sEngelskString = "Reportnumber %1 is not a valid report in PelnoVik."
                sSvenskString = "Rapport nummer %1 är inte en giltig rapport i PelnoVik."
                sDanskString = "Rapport nummer %1 er ikke en gyldig rapport i PelnoVik."

            Case 30051
                ' %1 is the string that could not be read, and %2 the expected format. Lines are
                ' broken with vbCrLf.
                sNorskString = "PelnoVik kan ikke konvertere strengen til en gyldig dato." & vbCrLf & "Streng: %1" & vbCrLf & "Format: %2"
                sEngelskString = "PelnoVik is not able to convert the string to a valid date." & vbCrLf & "String: %1" & vbCrLf & "Format: %2"
                sSvenskString = "PelnoVik kan inte konvertera strängen till ett giltigt datum." & vbCrLf & _
                                "Sträng: %1" & vbCrLf & "Format: %2"
                sDanskString = "PelnoVik kan ikke konvertere streng til en gyldig dato." & vbCrLf & _
                                    "Streng: %1" & vbCrLf & "Format: %2"

            ' %1 names the report. The Norwegian and Danish texts end with a period after it, and
            ' the English and Swedish texts do not.
            Case 30052
                sNorskString = "Det er ikke angitt noen påloggingsstreng, kan ikke kjøre rapport: %1."
                sEngelskString = "No connectionstring stated, can't create report: %1"
                sSvenskString = "Der är inte specificerad en inloggningssträng, kan inte skapa rapport: %1"
                sDanskString = "Der er ikke specificeret pålogningsstreng, kan ikke køre rapport: %1."

            ' 35001 to 35004 have no header entry. 35002 to 35004 repeat the texts of 25002 to
            ' 25004, apart from one Danish word in 35002. Being separate Cases, each pair must be
            ' edited on its own.
            Case 35001
                'Visma Database
                sNorskString = "35001: Kunne ikke koble til Visma sin database."
                sEngelskString = "35001: Could'nt connect to the Visma database."
                sSvenskString = "35001: Kunde inte ansluta Visma till databasen."
                sDanskString = "35001: Kunne ikke forbinde til Vismas database."

            Case 35002
                ' Database
                sNorskString = "Påloggingen til databasen rapporterte følgende feil:"
                sEngelskString = "The connection reported the following error:"
                sSvenskString = "Inloggningen på databasen genererade följande fel:"
                sDanskString = "Pålogning til databasen rapporterede følgende fejl:"

            Case 35003
                ' Database
                sNorskString = "Feil under oppbygning av påloggingsstreng."
                sEngelskString = "Error during the building of the connectionstring."
                sSvenskString = "Fel under konstruktion av inloggningssträng."
                sDanskString = "Fejl under opbygning af pålogningsstreng."

            Case 35004
                ' Database
                sNorskString = "Påloggingsstreng:"
                sEngelskString = "Connectionstring:"
                sSvenskString = "Inloggningssträng:"
                sDanskString = "Pålogningsstreng:"

                '******* EXPORTERROR  **********************
            Case 40000
                ' 40000 opens a block that holds only 40001 before the 41000 header.
                sNorskString = "-------- LRS for BB_Setup --------"
                sEngelskString = "------- LRS for BB_Setup -------"
                sSvenskString = "-------- LRS for BB_Setup --------"
                sDanskString = "-------- LRS for BB_Setup --------"

            ' 40001 is the start of a sentence with no size in it. The size and its unit must be
            ' supplied by the caller after the returned text.
            Case 40001
                sNorskString = "Komprimer PelnoVik sin database når den er på"
                sEngelskString = "Compress PelnoVik's database at the size of"
                sSvenskString = "Komprimera PelnoViks-databasen när den når"
                sDanskString = "Komprimer PelnoViks database når den er på"

            Case 41000
                sNorskString = "---- LRS for BB_Setup/EXE ----"
                sEngelskString = "---- LRS for BB_Setup/EXE ----"
                sSvenskString = "---- LRS for BB_Setup/EXE ----"
                sDanskString = "---- LRS for BB_Setup/EXE ----"

            ' 41001 to 41026 are short labels, and most have no colon. Of this block, 41021 and
            ' 41022 are the only ones ending in a colon.
            Case 41001
                sNorskString = "Kundenr."
                sEngelskString = "Customerno."
                sSvenskString = "Kundnr."
                sDanskString = "Kundenr."

            Case 41002
                sNorskString = "Fakturanr."
                sEngelskString = "Invoiceno."
                sSvenskString = "Fakturanr."
                sDanskString = "Fakturanr."

            Case 41003
                sNorskString = "Debet"
                sEngelskString = "Debit"
                sSvenskString = "Debet"
                sDanskString = "Debet"

            Case 41004
                sNorskString = "Kredit"
                sEngelskString = "Credit"
                sSvenskString = "Kredit"
                sDanskString = "Kredit"

            Case 41005
                sNorskString = "Valuta"
                sEngelskString = "Currency"
                sSvenskString = "Valuta"
                sDanskString = "Valuta"

            ' 41006 is an abbreviation in all four languages. The Norwegian, Swedish and Danish
            ' texts are the same literal.
            Case 41006
                sNorskString = "Val.kurs"
                sEngelskString = "Exch.rate"
                sSvenskString = "Val.kurs"
                sDanskString = "Val.kurs"

            Case 41007
                sNorskString = "H.Bok"
                sEngelskString = "GL Account"
                sSvenskString = "H.bok"
                sDanskString = "H.Bog"

            ' In 41008 the Danish text is a full word rather than the abbreviation the other three
            ' use.
            Case 41008
                sNorskString = "Levnr."
                sEngelskString = "Supplierno."
                sSvenskString = "Levnr."
                sDanskString = "Leverandør"

            Case 41009
                sNorskString = "Bilagsnr."
                sEngelskString = "Voucherno."
                sSvenskString = "Verifikationsnr."
                sDanskString = "Bilagsnr."

            Case 41010
                sNorskString = "Fritekst"
                sEngelskString = "Freetext"
                sSvenskString = "Fritext"
                sDanskString = "Fritekst"

            Case 41011
                sNorskString = "Klientnr."
                sEngelskString = "Clientno."
                sSvenskString = "Klientnr."
                sDanskString = "Klientnr."

            Case 41012
                sNorskString = "Navn"
                sEngelskString = "Name"
                sSvenskString = "Namn"
                sDanskString = "Navn"

            ' 41013 to 41018 set no text, so each returns its own missing-text message, for
            ' example "41015 languagestring is missing."
            Case 41013

            Case 41014

            Case 41015

            Case 41016

            Case 41017

            Case 41018

            ' 41019 follows the empty range 41013 to 41018, which returns missing-text messages.
            Case 41019
                sNorskString = "Validering"
                sEngelskString = "Validation"
                sSvenskString = "Validering"
                sDanskString = "Validering"

            Case 41020
                sNorskString = "Rabatt"
                sEngelskString = "Discount"
                sSvenskString = "Rabatt"
                sDanskString = "Rabat"

            Case 41021
                sNorskString = "Beløp:"
                sEngelskString = "Amount:"
                sSvenskString = "Belopp:"
                sDanskString = "Beløb:"

            Case 41022
                sNorskString = "Kreditnota:"
                sEngelskString = "Creditnote:"
                sSvenskString = "Kreditnota:"
                sDanskString = "Kreditnota:"

            Case 41023
                sNorskString = "Valutabeløp"
                sEngelskString = "CurrencyAmount"
                sSvenskString = "Valutabelopp"
                sDanskString = "Valutabeløp"

            ' The digit 2 in 41024 is part of the text in every language, not a placeholder.
            Case 41024
                sNorskString = "Valuta2"
                sEngelskString = "Currency2"
                sSvenskString = "Valuta2"
                sDanskString = "Valuta2"

            Case 41025
                sNorskString = "Tilbakebetalingskonto"
                sEngelskString = "RepaymentAccount"
                sSvenskString = "Återbetalningskonto"
                sDanskString = "Tilbagebetalingskonto"

            ' 41026 is the last entry before the 45000 header.
            Case 41026
                sNorskString = "Ant. dager søkehistorikk"
                sEngelskString = "No. of days searchhistory"
                sSvenskString = "Ant. dagers sökhistorikk"
                sDanskString = "Ant. dager søgehistorikk"

                '******* REGNSKAPSIMPORT  ******************
            Case 45000
                sNorskString = "---- LRS for vbBabel/EXE ----"
                sEngelskString = "---- LRS for vbBabel/EXE ----"
                sSvenskString = "---- LRS for vbBabel/EXE ----"
                sDanskString = "---- LRS for vbBabel/EXE ----"

            Case 45001
                ' This text describes the import-file syntax itself and contains no placeholders,
                ' so any arguments passed are ignored.
                sNorskString = "45001: Kan ikke finne nødvendig informasjon for å hente betalingsdata fra database." & vbLf & vbLf & _
                    "Spsifiser 'importfilen' på denne måten DB=Navn på pålogging;SQL=Navn på SQL for å hente ut data;SQL2=Navn på SQL for å oppdatere data" & vbLf & "Navn på pålogging og SQL kan du sette opp under menypunktet Avstemming' -> 'Avstemmingsregler'."
                sEngelskString = "45001: Can't find necessary information to retrieve data from the database." & vbLf & vbLf & _
                    "Specify the 'importfile' like this DB=Name of connection;SQL1=Name of SQL to retrieve data;SQL2=Name of SQL to update data" & vbLf & "The name of the connection and the SQL are stated under the menu 'Matching' -> 'Matching rule'"
                sSvenskString = "45001: Kan inte hitta nödvändig information för hämtning av betalningsdata från databasen." & vbLf & vbLf & _
                    "Specificera ''importfilen'' så här: DB=Inloggningsnamn;SQL=Namn på SQL för hämtning av data;SQL2=Namn på SQL för uppdatering av data" & vbLf & "Inloggningsnamn och SQL kan ställas in på menyn ''Avstämning'' -> ''Avstämningsregler''." & vbTab
                sDanskString = "45001: Kan ikke finde nødvendig information for at hente betalingsdata fra database." & vbLf & vbLf & _
                    "Specificer 'importfilen' på denne måde DB=Navn på pålogning;SQL=Navn på SQL for at hente data ud;SQL2=Navn på SQL for at opdatere data" & vbLf & "Navn på pålogning og SQL kan du sætte op under menupunktet Afstemning' -> 'Afstemningsregler'." & vbTab

            ' 45002 is a prefix ending in a space, so a caller can append the error text directly.
            Case 45002
                sNorskString = "Feil: "
                sEngelskString = "Error: "
                sSvenskString = "Fel: "
                sDanskString = "Fejl: "

            ' 45003 to 45005 start with their number as a literal prefix followed by a colon. None
            ' of them takes arguments.
            Case 45003
                sNorskString = "45003: Feil under uthenting av klient_ID."
                sEngelskString = "45003: An unexpected error occurred when retrieving the client-id."
                sSvenskString = "45003: Ett oväntat fel uppstod vid hämtning av klient-id."
                sDanskString = "45003: Der opstod en uventet fejl ved hentning af klient-id."

            Case 45004
                sNorskString = "45004: Feil under uthenting av klientnummer"
                sEngelskString = "45004: An unexpected error occurred when retrieving the client number."
                sSvenskString = "45004: Ett oväntat fel uppstod vid hämtning av klientnumret."
                sDanskString = "45004: Der opstod en uventet fejl ved hentning af klientnummeret."

            Case 45005
                sNorskString = "45005: Feil under uthenting av kontonummer"
                sEngelskString = "45005: An unexpected error occurred when retrieving the account number."
                sSvenskString = "45005: Ett oväntat fel uppstod när du hämtade kontonummeret."
                sDanskString = "45005: Der opstod en uventet fejl ved hentning af kontonummeret."

            Case 45006
                ' %1 is the number of payments that were not updated. Lines are broken with
                ' vbCrLf.
                sNorskString = "45006: Eksportflagget ble ikke oppdatert korrekt på enkelte betalinger." & vbCrLf & "Dette vil påvirke statusen i databasen." & vbCrLf & vbCrLf & "Antall betalinger som ikke ble korrekt oppdatert: %1"
                sEngelskString = "45006: The export flag was not updated correctly on some payments." & vbCrLf & "This will affect the status in the archive database." & vbCrLf & vbCrLf & "Number of payments not correctly updated: %1"
                sSvenskString = "45006: Exportflaggan uppdaterades inte korrekt på vissa betalningar." & vbCrLf & _
                                "Detta påverkar statusen i arkivdatabasen." & vbCrLf & vbCrLf & "Antal betalningar som inte uppdaterats korrekt: %1"
                sDanskString = "45006: Eksportflagget blev ikke opdateret korrekt på nogle betalinger." & vbCrLf & _
                                    "Dette vil påvirke status i arkivdatabasen." & vbCrLf & vbCrLf & "Antal betalinger, der ikke blev opdateret korrekt: %1"

            ' The Norwegian, Swedish and Danish texts of the 50000 header are the same literal,
            ' and only the English differs.
            Case 50000
                sNorskString = "--------- LRS for felles forms --------------"
                sEngelskString = "------- LRS for common forms ------"
                sSvenskString = "--------- LRS for felles forms --------------"
                sDanskString = "--------- LRS for felles forms --------------"

            Case 50001
                ' In a Windows Forms caption, & marks the access key. The letter after it is shown
                ' underlined, and the & itself is not shown. Moving it changes the shortcut.
                sNorskString = "&Avbryt"
                sEngelskString = "&Cancel"
                sSvenskString = "&Avbryt"
                sDanskString = "&Afbryd"

                '******* START A NEW BLOCK OF No. *******
            Case 64001
                ' 64001 opens the last block, which has no header entry. 64001 to 64007 are labels
                ' ending in a colon, and 64007 also has a trailing space.
                sNorskString = "Melding:"
                sEngelskString = "Message:"
                sSvenskString = "Meddelande:"
                sDanskString = "Meddelelse:"

            ' The text of 64002 is the same word in all four languages, but each is still a
            ' separate literal that must be changed on its own.
            Case 64002
                sNorskString = "Format:"
                sEngelskString = "Format:"
                sSvenskString = "Format:"
                sDanskString = "Format:"

            Case 64003
                sNorskString = "Filnavn:"
                sEngelskString = "Filename:"
                sSvenskString = "Filnamn:"
                sDanskString = "Filnavn:"

            ' The English text of 64004 is "Record:", while the others are words for line or row.
            ' All four are fixed labels.
            Case 64004
                sNorskString = "Linje:"
                sEngelskString = "Record:"
                sSvenskString = "Rad:"
                sDanskString = "Linje:"

            Case 64005
                sNorskString = "Kodelinje:"
                sEngelskString = "Line in kode:"
                sSvenskString = "Kodlinje:"
                sDanskString = "Kodelinje:"

            Case 64006
                sNorskString = "Betaling:"
                sEngelskString = "Payment:"
                sSvenskString = "Betalning:"
                sDanskString = "Betaling:"

            ' The Danish text of 64007 is the same literal as the Norwegian one. Its trailing
            ' space is kept, because only arguments are trimmed.
            Case 64007
                sNorskString = "Versjon: "
                sEngelskString = "Version: "
                sSvenskString = "Version: "
                sDanskString = "Versjon: "

            ' The numbers jump from 64007 to 64045. 64008 to 64044 have no Case and give the
            ' missing-text message.
            Case 64045
                sNorskString = "Endre melding til mottaker"
                sEngelskString = "Change message to beneficiary"
                sSvenskString = "Ändra meddelande till mottagare"
                sDanskString = "Ændr meddelelse til modtager"

            Case 64046
                'Melding til mottager
                sNorskString = "Tekst som kommer med på betaling:"
                sEngelskString = "Message to beneficiary:"
                sSvenskString = "Text som visas på betalning:"
                sDanskString = "Tekst som kommer med på betaling:"

            ' 64047 is the label for text left out of the payment, next to 64046. Neither takes
            ' arguments.
            Case 64047
                sNorskString = "Tekst som utelates på betaling:"
                sEngelskString = "Message that will be removed:"
                sSvenskString = "Text som utelämnas på betalning:"
                sDanskString = "Tekst som udelades på betaling:"

            Case 64048
                'Informasjon om betaling
                sNorskString = "Informasjon om betaling:"
                sEngelskString = "Payment information:"
                sSvenskString = "Information om betalning:"
                sDanskString = "Information om betaling:"

            Case 64049
                ' %1 is the maximum length. This is only the notice; nothing here shortens the
                ' message.
                sNorskString = "Melding til mottager er for lang. Maksimal lengde er %1 posisjoner." & vbLf & "Overskytende tekst vil ikke sendes mottaker."
                sEngelskString = "The message to beneficiary is too long. Maximum length is %1 positions." & vbLf & "Additional text will not be sent to beneficiary."
                sSvenskString = "Meddelandet till mottagaren är för långt. Maxlängden är %1 tecken." & vbLf & "Överskottstext skickas inte till mottagaren." & vbTab
                sDanskString = "Meddelelse til modtager er for lang. Maksimal længde er %1 tegn." & vbLf & "Overskydende tekst vil ikke blive sendt til modtager." & vbTab

            ' %1 is inserted after a colon and a space. With no argument, the text ends in that
            ' trailing space.
            Case 64050
                sNorskString = "Dato angitt: %1"
                sEngelskString = "Date given: %1"
                sSvenskString = "Angivet datum: %1"
                sDanskString = "Dato angivet: %1"

            ' The Danish text of 64051 is identical to that of 20027.
            Case 64051
                sNorskString = "Legg inn frakonto"
                sEngelskString = "Please input fromaccount"
                sSvenskString = "Ange från-konto"
                sDanskString = "Angiv frakonto"

            ' 64052 is the same label as 20040 without the colon in English, Swedish and Danish.
            ' The Norwegian text is written as one word here.
            Case 64052
                sNorskString = "Frakonto"
                sEngelskString = "From account"
                sSvenskString = "Från konto"
                sDanskString = "Fra konto"

            ' The numbers jump again from 64052 to 64080, so the numbers between them return the
            ' missing-text message.
            Case 64080
                sNorskString = "Du må angi hele mappe og filnavn, ikke kun filnavnet."
                sEngelskString = "You must state the full path, not only the file name."
                sSvenskString = "Du måste ange hela sökvägen, inte bara filnamnet."
                sDanskString = "Du skal angive hele søgevägen, ikke kun filnavn."

            Case 64081
                sNorskString = "Feil i oppgitt filsti"
                sEngelskString = "Error in specified file path"
                sSvenskString = "Fel i den angivna sökvägen"
                sDanskString = "Fejl i den angivne filsti"

            ' 64082 ends with a space, so the caller can append a folder name.
            Case 64082
                sNorskString = "Feil ved opprettelse av filmappe "
                sEngelskString = "Error when creating folder "
                sSvenskString = "Fel vid skapande av mapp "
                sDanskString = "Fejl ved oprettelse af mappe "

            ' 64083 has no placeholder, because it reports an empty path and so has no value to
            ' show.
            Case 64083
                sNorskString = "Det er ikke angitt noen filsti"
                sEngelskString = "No filepath stated"
                sSvenskString = "Ingen filväg angiven"
                sDanskString = "Ingen filsti angivet"

            Case 64084
                ' %1 is the payment amount and %2 the invoice total, inserted as the caller
                ' formatted them. These texts break lines with vbCrLf, where most others use vbLf.
                sNorskString = "Beløpet på betalingen avviker fra summen av beløp på fakturaene i databasen." & vbCrLf & "Beløp betaling: %1" & vbCrLf & "Sum fakturaer: %2"
                sEngelskString = "The amount on the payment differs from the sum of amounts on the invoices in the database." & vbCrLf & "Amount payment: %1" & vbCrLf & "Sum invoices: %2"
                sSvenskString = "Beloppet på betalningen skiljer sig från summan av beloppen på fakturorna i databasen." & vbCrLf & "Belopp betalning: %1" & vbCrLf & "Summa fakturor: %2"
                sDanskString = "Beløpet på betalingen er forskellig fra summen af beløbene på fakturaer i databasen." & vbCrLf & "Beløb betaling: %1" & vbCrLf & "Sum fakturaer: %2"

            ' 64085 ends with a question, uses vbCrLf like 64084 and takes no arguments.
            Case 64085
                sNorskString = "Dersom du fortsetter, brukes de opprinnelige beløp importert inn i PelnoViks database." & vbCrLf & "Vil du avbryte PelnoVik?"
                sEngelskString = "If you continue, the original amount imported into the PelnoViks database will be used." & vbCrLf & "Do you want to cancel PelnoVik?"
                sSvenskString = "Om du fortsätter, använda det ursprungliga beloppet som ble importerad till Babylon Bank databas." & vbCrLf & "Vill du avbryta PelnoVik?"
                sDanskString = "Hvis du fortsætter, bruges det oprindelige beløb importerert til PelnoViks database." & vbCrLf & "Vil du annulere PelnoVik?"

        End Select
        ' At most one flag is set above, so exactly one branch applies. Any name not recognised
        ' leaves all flags False and gives English.
        If bDanish Then
            ' The Danish text is returned as written, including the trailing tab that many Danish
            ' texts end with. Only an empty text, as EmptyString judges it, is replaced by
            ' English.
            LRSCommon = sDanskString
        ElseIf bSwedish Then
            LRSCommon = sSvenskString
        ElseIf bNorwegian Then
            ' bNorwegian is set only for nb-NO or nn-NO. That includes the 414 code from
            ' language.txt, which is mapped to nn-NO.
            LRSCommon = sNorskString
        Else
            'Default English
            LRSCommon = sEngelskString
        End If

        ' If the chosen language has no text for this number, as EmptyString judges it, the
        ' English text is used. A new number therefore needs an English text before it shows
        ' anything in other languages.
        If EmptyString(LRSCommon) Then
            'Default English
            LRSCommon = sEngelskString
        End If

        ' if still missing, take out the number and shout it back to the user
        If EmptyString(LRSCommon) Then
            ' This is reached when the English text is empty too, as for an unlisted number or
            ' 41013 to 41018. For example, number 99999 gives "99999 languagestring is missing."
            ' The placeholder step below still runs but finds nothing to replace.
            LRSCommon = CStr(StringIndex) & " languagestring is missing."
        End If

        ' Replace changes every occurrence, so texts that use %1 twice (20009, 20020, 20021) show
        ' the same value in both places. Each argument is trimmed first, so " 1234 " goes in as
        ' "1234". An omitted argument is Nothing, and Trim turns it into "", which just removes
        ' the placeholder. For example, "Amount %1 is not valid." with no sString1 becomes "Amount
        ' is not valid." with two spaces. Values go in exactly as passed; no number or date
        ' formatting is done here.
        LRSCommon = Replace(LRSCommon, "%1", Trim(sString1))
        ' Substitution runs in the order %1, %2, %3, and each step works on the text the previous
        ' step produced. An argument that itself contains a placeholder is therefore filled by a
        ' later argument. With sString1 = "A%2" and sString2 = "B", the text "Code %1" becomes
        ' "Code A%2" and then "Code AB". A "%1" or "%2" inside sString3 stays as typed, because
        ' those steps have already run.
        LRSCommon = Replace(LRSCommon, "%2", Trim(sString2))
        ' No text in this function uses %3. So sString3 appears only where an earlier argument
        ' carried a "%3" into the text.
        LRSCommon = Replace(LRSCommon, "%3", Trim(sString3))

    End Function
#End Region

End Module
