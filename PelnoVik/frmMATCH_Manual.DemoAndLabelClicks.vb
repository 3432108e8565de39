' Event handlers for the manual matching form: a guided demo panel, a per-profile switch of which
' first-row cells in the matched grid can be edited, and label clicks that fill the toolbar's
' free-search field or start lookups. The profile string sSpecial gates three of these handlers,
' so the same click can behave differently per installation. The demo handler reads the current
' oPayment and writes text and layout into txtDemoText and PictureDemoExit. The amount and
' payer-name label clicks share ToolbarMatchManual's BtntxtFreeSeek item as their hand-off point.
' Option Strict Off allows the implicit conversions and late binding these handlers rely on.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets the form-level flag bCalledFromCommandline; nothing in this code ever sets it back to
    ''' False, so once called it stays True for the life of the form instance.
    ''' </summary>
    Public Function CalledFromCommandline() As Boolean
        bCalledFromCommandline = True
    End Function

    ''' <summary>
    ''' For the GARTEVO profile, the chosen set code decides whether the user edits the customer
    ''' number or the invoice number in the first row of gridMatched. It also sets
    ''' iFirstEditableColumn and iLastEditableColumn, which bound the columns the user is expected
    ''' to edit in that row. Only row 0 is changed. Any rows below keep their existing ReadOnly
    ''' state and colours.
    ''' </summary>
    Private Sub cmbGARTEVOSetCode_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbGARTEVOSetCode.SelectedIndexChanged
        Dim oGrid As MyDataGridView

        ' The local alias points at the same grid object, so changes through oGrid act directly on
        ' gridMatched.
        oGrid = gridMatched

        ' Only the GARTEVO profile reacts to this combo. For all other profiles the grid is left
        ' alone.
        If sSpecial = "GARTEVO" Then
            ' Some users want to choose if changing managed customer or invoice number in new row
            ' When 00 - managed customer
            ' else - managed invoice
            With oGrid
                ' With an empty grid there is no row 0 to change, so only the Refresh below runs.
                If .RowCount > 0 Then
                    ' VB.Left is needed because a bare Left inside a Form resolves to the form's
                    ' Left property. For example, set code text "00 Customer" gives "00" and takes
                    ' this branch. Text "01 Invoice" gives "01" and goes to Else, as does a
                    ' one-character text such as "0", since Left then returns the whole string.
                    If VB.Left(cmbGARTEVOSetCode.Text, 2) = "00" Then
                        ' Kundenummer
                        .Rows(0).Cells(lColMatchedCustomerNo).ReadOnly = True
                        ' The colours follow the cells' editability: LightGoldenrodYellow marks a
                        ' locked cell and LightGray an editable one, in both branches.
                        .Rows(0).Cells(lColMatchedCustomerNo).Style.BackColor = Color.LightGoldenrodYellow

                        ' Fakturanummer
                        .Rows(0).Cells(lColMatchedInvoice).ReadOnly = False
                        .Rows(0).Cells(lColMatchedInvoice).Style.BackColor = Color.LightGray

                        ' Beløp
                        .Rows(0).Cells(lColMatchedAmountDebit).ReadOnly = True
                        .Rows(0).Cells(lColMatchedAmountDebit).Style.BackColor = Color.LightGoldenrodYellow
                        ' The cursor is placed on the only unlocked key cell, so typing starts in
                        ' the invoice column.
                        .CurrentCell = .Rows(0).Cells(lColMatchedInvoice)

                        ' In this branch the first-editable marker is one column before the
                        ' invoice column, while the Else branch uses the customer column itself.
                        iFirstEditableColumn = lColMatchedInvoice - 1
                    Else
                        ' Fakturanummer
                        .Rows(0).Cells(lColMatchedInvoice).ReadOnly = True
                        .Rows(0).Cells(lColMatchedInvoice).Style.BackColor = Color.LightGoldenrodYellow

                        ' Kundenummer
                        .Rows(0).Cells(lColMatchedCustomerNo).ReadOnly = False
                        .Rows(0).Cells(lColMatchedCustomerNo).Style.BackColor = Color.LightGray

                        ' Beløp
                        .Rows(0).Cells(lColMatchedAmountDebit).ReadOnly = True
                        .Rows(0).Cells(lColMatchedAmountDebit).Style.BackColor = Color.LightGoldenrodYellow

                        ' Here the marker is set before moving the current cell, the reverse of
                        ' the order in the "00" branch; both end with the cursor on the cell just
                        ' unlocked.
                        iFirstEditableColumn = lColMatchedCustomerNo
                        .CurrentCell = .Rows(0).Cells(lColMatchedCustomerNo)
                    End If
                    ' Rolle
                    .Rows(0).Cells(lColMatchedRole).ReadOnly = False
                    ' The role cell is unlocked in both branches, so it stays editable whichever
                    ' key column is chosen.
                    .Rows(0).Cells(lColMatchedRole).Style.BackColor = Color.LightGray
                    ' The editable range always ends at the ledger account column, independent of
                    ' the set code.
                    iLastEditableColumn = lColMatchedLedgerAccount
                    .Focus()
                End If
                ' Refresh runs even when the grid has no rows, so the colour changes above are
                ' repainted at once when they apply.
                gridMatched.Refresh()
            End With
        End If
        ' Only the local alias is cleared; gridMatched itself is untouched.
        oGrid = Nothing
    End Sub
    ''' <summary>
    ''' Shows a tutorial text for the current payment in txtDemoText, chosen by the payer name in
    ''' oPayment.E_Name. It then sizes the box and pins it near the bottom-right, and puts
    ''' PictureDemoExit on its top-right corner as the close control. The demo button hides itself,
    ''' so the panel is opened once per click sequence until something else makes cmdDemo visible
    ''' again.
    ''' </summary>
    Private Sub cmdDemo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDemo.Click
        Dim sDemoText As String
        Dim iDemoTextHeight As Integer

        ' RGB packs the three channels into an OLE colour value, and FromOle turns it back into a
        ' Color with red 255, green 215 and blue 100.
        txtDemoText.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(255, 215, 100)) ' Low Brass
        txtDemoText.Visible = True
        cmdDemo.Visible = False
        Me.PictureDemoExit.Visible = True
        ' Upper-casing the name makes the match case-insensitive against the upper-case Case
        ' labels. Two labels also test the exact value of MON_InvoiceAmount, because the same
        ' payer name occurs on more than one demo payment.
        Select Case UCase(oPayment.E_Name)

            Case "MAO CAPITAL AS AS"
                sDemoText = "Også på denne posten har vi fått hjelp av automatisk avstemming til å foreslå utkryssing." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Vi ser til høyre i bildet at åpne reskontroposter vises. Disse har PelnoVik " & _
                                        "funnet ved oppslag i kundereskontro, basert på kontonummer." & _
                                        vbCrLf & vbCrLf
                sDemoText = sDemoText & "Det gjenstår å krysse kr 147 451,00, men det er ingen åpne fakturaer å krysse mot. " & _
                                        "Vi kan imidlertid også se lukkede (betalte) reskontroposter. Trykk 'Filter'-figuren til venstre for 'Kundenr.' (under 'Resultat for søk'), for å vise disse. " & _
                                        "Da ser vi at det er fakturaene 11017693 og 11012404 som nok sannsynligvis er dobbeltbetalt." & _
                                        vbCrLf & vbCrLf
                sDemoText = sDemoText & "Det beste er nok da å aKonto føre differansen på den aktuelle kunde." & _
                                        vbCrLf & vbCrLf
                sDemoText = sDemoText & "Klikk på avstemmingshaken (rød hake i toolbar), og velg så 'Føre restbeløp aKonto' mot 10048." & vbCrLf
                sDemoText = sDemoText & "Slik går posten i 0,-, og vi kan gjøre en endelig oppdatering ved å klikke på avstemmingshaken på ny, eller bruke F12 som hurtigtast."

                iDemoTextHeight = 230
            Case "BAKERGUTTA A/S"
                ' Only this exact amount gets the first text; any other amount from this payer
                ' falls to the Else text.
                If oPayment.MON_InvoiceAmount = 330000 Then
                    sDemoText = "Her har vi fått hjelp av den automatiske avstemmingen." & vbCrLf & vbCrLf
                    sDemoText = sDemoText & "Vi ser nederst i bildet at PelnoVik har foreslått å postere mot faktura 11006656 " & _
                                            "funnet ved oppslag i kundereskontro, basert på informasjon i meldingen fra betaler." & vbCrLf
                    sDemoText = sDemoText & "Det er et avvik på 50 øre, som PelnoVik foreslår ført mot en forhåndsdefinert øredifferansekonto. " & _
                                            vbCrLf & vbCrLf
                    sDemoText = sDemoText & "Ønsker vi å akseptere dette, klikker vi på avstemmingshaken (rød hake i toolbar) eller F12." & vbCrLf
                    sDemoText = sDemoText & "Alternativt kan vi omposter ved endre dataene i posteringsforslaget."

                    iDemoTextHeight = 200

                Else
                    sDemoText = "Her var det ikke mye hjelp å få fra automatisk avstemming, men igjen ser vi hvilken hjelp betalers kontonummer gir." & vbCrLf & vbCrLf
                    sDemoText = sDemoText & "Dette er en betaling hvor vi har en faktura som er dobbeltbetalt. Trykk 'Filter'-figuren til venstre for 'Kundenr.' (under 'Resultat for søk'), og du ser at " & _
                                            "faktura 11000889 sannsynligvis er dobbeltbetalt." & _
                                            vbCrLf & vbCrLf
                    sDemoText = sDemoText & "Da kan du avstemme de to andre fakturaene, og føre resten aKonto." & vbCrLf
                    sDemoText = sDemoText & "Trykk da F12 (hurtigtast for Avstem), og velg at restbeløpet 1220,- skal føres aKonto mot kunde 10005."

                    iDemoTextHeight = 200
                End If


            Case "SVERRES BUTIKK"
                sDemoText = "Her fikk vi ingen hjelp hverken fra den automatisk avstemmingen, eller fra oppslaget på betalers kontonummer, som forøvrig gjøres når vi blar til hver ny betaling." & _
                            vbCrLf & vbCrLf
                sDemoText = sDemoText & "Vi må derfor gjøre litt arbeide selv." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Meldingsteksten (BELØPET GJELDER: 11007324/349) kan tyde på at det her er betalt inn to fakturaer. " & _
                                        "Det gule feltet til høyre for knapperaden er et spesialfelt for søk på fakturanummer. " & _
                                        "Forsøk å taste inn 11007324 (eller kopier og lim inn), og trykk Enter. Det går da et oppslag mot regnskapsprogrammets database. " & _
                                        "Du vil da se at vi finner denne fakturaen i databasen, og den foreslås postert slik det vises i nederst i bildet. " & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Trykk enten på kundenummeret, og kikkerten for kundenrsøk (6. kikkert), eller tast så inn det andre fakturanummeret (11007349) i det gule feltet. Når du trykker Enter, så finner PelnoVik denne posten."

                sDemoText = sDemoText & "Beløpet på de to fakturaene er lik innbetalt beløp, og føringen går i balanse. Slik PelnoVik er satt opp så hopper vi da automatisk til neste post."
                iDemoTextHeight = 200

            Case "HALVOR LINDSTAD"
                sDemoText = "Her var det heller ikke mye hjelp å få, så vi må gjøre jobben selv." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "I knapperaden ser du 6 kikkerter, som egentlig er søkeknapper for oppslag mot regnskapets database. " & _
                                        "Før markøren over disse kikkertene, så vil du se hva de søker etter." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Til høyre for kikkertene er det et søkefelt, hvor man kan legge inn det man ønsker å søke etter." & vbCrLf
                sDemoText = sDemoText & "Vi kan prøve oss på et adressesøk; Skriv inn for eksempel 'bjar' i det hvite søkefeltet. " & _
                                        "Trykk deretter på den femte kikkerten for å søke etter alle som har 'bjar' som en del av adressen.'" & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Vi ser da at vi får fram tre åpne poster, hvorav en er for Halvor Lindstad, som her har betalt. " & _
                                        "Siden beløpet som er betalt er det samme som restbeløp på fakturaen, er det den øverste posten vi vil krysse mot. " & _
                                        "Velg denne ved å klikke til venstre på den øverste linjen (eller dobbeltklikk et sted på linjen), og posten avstemmes."
                iDemoTextHeight = 200

            Case "CAMCO"
                sDemoText = "Igjen ser vi til høyre i bildet at vi har fått hjelp av betalers kontonummer. " & vbCrLf
                sDemoText = sDemoText & "Husk at PelnoVik arbeider direkte mot regnskapets database, slik at du alltid har tilgang til fullt oppdatert informasjon." & vbCrLf
                sDemoText = sDemoText & "Du slipper også en tungvind prosess med å først eksportere fra regnskapet for å importere inn i avstemmingsprogrammet." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Etter hver avstemmingsprosess oppdaterer PelnoVik betalers kontonummer inn i regnskapsdatabasen, slik at vi kan bruke det i neste avstemmingsprosess." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Her har vi ikke fått med noe fakturanummer i meldingstekst. Derimot står det en forfallsdato. " & _
                                        "Siden vi har to åpne poster med beløp 1811,-, bør vi se på forfallsdato. Listen over åpne fakturaer er forøvrig sortert slik at eldste post kommer øverst." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Det er nok naturlig å anta at betaler ikke har betalt posten som ikke har forfalt, og du kan dermed krysse mot den øverste post."
                iDemoTextHeight = 200

            Case "TINES"
                sDemoText = "Her er det meste gjort klart for oss!" & vbCrLf & vbCrLf
                sDemoText = sDemoText & "PelnoVik har funnet fire av fem fakturaer. Vi ser de fire i posteringsforslaget, og vi ser også at de er markert i blått i selve meldingsteksten." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Hvorfor har så ikke PelnoVik avstemt alle fem? " & vbCrLf
                sDemoText = sDemoText & "Jo, det er nok fordi betaler har punchet et fakturanummer feil - 10996060 skulle ha vært 10996006." & vbCrLf
                sDemoText = sDemoText & "Da gjenstår det bare for deg å krysse av 10996006 i listen over åpne fakturaer til høyre i bildet."
                iDemoTextHeight = 200

            Case "LEIENANSATT"
                sDemoText = "Ikke så mye hjelp å få fra PelnoViks automatikk, og ikke noe fra regnskapet for denne betalingen." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Dette beløpet er ikke et typisk beløp, ikke et 'rundt' beløp, slik at det kan være aktuelt å forsøke med vårt beløpssøk."
                sDemoText = sDemoText & "Beløpssøk er mest aktuelt der det er betalt kun en faktura, og det ikke er et beløp hvor vi regner med å få mange tilslag." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Klikk på den grønne kikkerten (eller trykk hurtigtast F1)." & vbCrLf

                sDemoText = sDemoText & "Vi er heldige og får kun en aktuell reskontropost som forslag. Siden opplysningene her stemmer godt, så kan vi avstemme denne."
                iDemoTextHeight = 200

            Case "LEIENSJEF AS"
                sDemoText = "Her ser vi igjen nytten av at PelnoVik oppdaterer registeret med betalers kontonummer." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Til høyre i skjermbildet ser vi at denne kunden har tre åpne reskontroposter." & vbCrLf
                sDemoText = sDemoText & "Ingen av disse passer med innbetalt beløp på kr 1 200,-. Men ved å se nærmere på postene, synes det riktig å avstemme mot åpen faktura 10987958 på kr 1 201,-. Klikk derfor på denne." & vbCrLf
                sDemoText = sDemoText & "Klikk deretterpå den røde avstemmingshaken (eller F12)." & vbCrLf
                sDemoText = sDemoText & "Siden det er en differanse på kr 1,-, må vi føre denne. I det bildet som vises vil det være noen alternative måter å gjøre dette på, siden både de mest brukte avvikskonti vises, samt at det kan aKontoføres mot kunden."
                sDemoText = sDemoText & "Vi ønsker å føre differansen på øreavvikskontoen. Velg derfor denne, og trykk 'OK'. Bekreft med et nytt trykk på 'Avstem'."
                iDemoTextHeight = 200

            Case "COMPUTERSHOP"
                sDemoText = "Denne innbetalingen ser ut til å bestå av to fakturaer (se melding fra betaler)." & vbCrLf
                sDemoText = sDemoText & "Vi har ikke fått opp noen åpne poster og ikke noe avstemmingsforslag. Grunnen til at PelnoVik ikke har funnet disse fakturaene, " & _
                                        "er at denne fakturanummerserien som starter med '80' IKKE er meldt inn i PelnoViks oppsett." & _
                                        "Det betyr at vi må jobbe litt selv." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "I det gule fakturasøkefeltet, skriv 80013504 og trykk Enter, deretter 80013506 og Enter, og posten avstemmes." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Etter avstemming bør vi nok gå inn i oppsettet, under Klienter, og melde inn fakturaserien '80', slik at denne type poster blir avstemt automatisk for framtiden."
                iDemoTextHeight = 200

            Case "MAGNACARTA"
                sDemoText = "Utfra melding på blanketten synes det her som om det er betalt en 'rund' sum aKonto fra kunden." & vbCrLf
                sDemoText = sDemoText & "Vi ser listen over åpne reskontroposter til høyre. Den er sortert på forfallsdato, slik at det vil være naturlig å starte med de øverste postene." & vbCrLf
                sDemoText = sDemoText & "Velg øverste post, og se at restbeløp minker til 60 000,-, deretter nest øverste, og så tredje post. Vi sitter da igjen med en rest på kr 3 000,-." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Hvordan avstemmer vi denne, når vi har igjen en reskontropost på kr 11 000,- ?" & vbCrLf
                sDemoText = sDemoText & "Avstem slik du ville ha gjort i tilsvarende situasjon uten PelnoVik. Noen ønsker å føre 3 000,- aKonto på kunden, andre vil delbetale kr 3 000,- på den aktuelle reskontroposten. Det er opp til deg." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Du kan HØYREklikke på den nederste reskontroposten for å få alternativer. Velg da gjerne det midterste alternativet 'Delbetaling ..', og se at det føres kr 3 000,- mot den valgte reskontroposten." & vbCrLf
                sDemoText = sDemoText & "Husk å bekrefte ved å klikke på 'Avstem'-haken."
                iDemoTextHeight = 200

            Case "STATENS UTDANNINGSKTR. I TELEM"
                sDemoText = "Hvordan avstemmer vi denne posten ?" & vbCrLf
                sDemoText = sDemoText & "Her kan du prøve å søke på det meste, men denne er det ikke lett å finne noe sammenheng på." & vbCrLf
                sDemoText = sDemoText & "Enkelte ganger kan det rett og slett være at vi ikke kan avstemme mot noen reskontropost, eller føre mot en kunde. " & _
                                        "Det kan f.eks. være en faktura som ikke er ført, eller det er så lite informasjon at vi ikke kan vite hva som er betalt." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Hopp da over posten, ved å bla til neste post med piltastene oppe til venstre (eller Ctrl N). " & _
                                        "Innbetalingen vil da automatisk føres til en observasjonskunde eller konto som er forhåndsdefinert i PelnoViks oppsett." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Merk deg at du også kan postere direkte mot en hovedbokskonto, ved at du kan skrive inn opplysninger i den grå linjen i 'Avstemmingsforslag' " & _
                                        "Når du kommer til siste kolonne. flyttes linjen ned i posteringsforslaget."

                iDemoTextHeight = 200

            Case "DATTERSELSKAP AS"
                sDemoText = "Noen ganger kan det være nyttig å lage regler for å føre 'faste innbetalinger'." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Dette kan gjelder konsernoverførsler, innbetalinger fra finansieringsselskap, faste kundeinnbetalinger, etc., som alltid føres på samme vis." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Definer isåfall at alle betalinger fra en bestemt konto, eller fra et bestemt betalernavn, med en fast melding, eller annet skal føres til en valgt konto. " & _
                                        "Disse betalinger kan enten føres helautomatisk, eller som her; PelnoVik viser dem for endring eller godkjenning."
                sDemoText = sDemoText & "Godkjenn denne ved å trykke F12, eller 'Avstem'-haken."
                iDemoTextHeight = 200


            ' Matches a payment whose payer name is empty.
            Case "" ' Giroavregning
                ' When the amount is not this value, sDemoText stays unassigned and
                ' iDemoTextHeight stays 0.
                If oPayment.MON_InvoiceAmount = 730000 Then
                    sDemoText = "Ikke mye informasjon på innbetalingsblanketten her!" & vbCrLf & vbCrLf
                    sDemoText = sDemoText & "Men igjen ser vi at betalers kontonummer hjelper, og hvor vi dermed får fram åpne reskontroposter." & vbCrLf
                    sDemoText = sDemoText & "I tillegg ser vi at dette er en betaling hvor vi kan få mer info på giromail- eller girofaxtjenesten fra banken. Dette gjelder den type 'gamle' helmanuelle giroer som heldigvis svært få bruker. " & _
                                            "Les informasjonen på Giromail, som kanskje gir oss mer informasjon." & vbCrLf & vbCrLf
                    sDemoText = sDemoText & "Ved å studere beløpene, så er det nok ganske klart at vi skal krysse de to postene på kr 3 300,- og 4 000,-." & vbCrLf & vbCrLf
                    sDemoText = sDemoText & "Velg disse, og avstem!"
                    iDemoTextHeight = 200
                End If

            Case "JOOST VERMEULEN"
                sDemoText = "Da er vi over på innbetalinger fra utlandet." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Her ser vi at betaler har vært flink til å spesifisere fakturanummer, noe som har hjulpet PelnoVik til å kunne foreslå postering." & vbCrLf
                sDemoText = sDemoText & "Vi ser også at summen av de to reskontropostene er 15 EUR høyere enn mottatt beløp. I PelnoVik har vi et oppsett hvor vi kan angi beløpsavvik og forslag til føring. " & _
                                        "Her har vi satt opp at avvik på inntil 20 EUR skal foreslås ført som bankgebyr, men med mulighet for bruker til å endre." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Her ser det riktig ut å føre 15 EUR som bankgebyr, slik at vi kan trykke 'Avstem' for å postere denne."
                iDemoTextHeight = 200

            Case "ZBIGNIEW KOWALEK"
                sDemoText = "Siste post ligner den forrige, men vi får ikke noe forslag til føring." & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Da er det enkleste å starte med å skrive inn de to mulige fakturanumrene i det gule søkefeltet for faktura, og trykke 'Enter'." & vbCrLf
                sDemoText = sDemoText & "Fakturaene finnes som åpne poster, men vi ser at vi har et avvik på 20 EUR. (Grunnen til at PelnoVik ikke har postert for oss, er at betaler ikke har skrevet siste fakturanummer helt ut.)" & vbCrLf & vbCrLf
                sDemoText = sDemoText & "Trykk 'Avstem', og før de 20 EUR som bankgebyr. Etter et nytt trykk på 'Avstem', er vi klar for å avslutte med eksport av filer og rapporter."
                iDemoTextHeight = 200

        End Select
        ' A payer name matching no Case, or the empty-name case with another amount, leaves
        ' sDemoText unassigned and iDemoTextHeight at zero. The box is then shown with no text and
        ' a requested height of zero.
        txtDemoText.Text = sDemoText
        txtDemoText.Height = iDemoTextHeight
        txtDemoText.Width = 450
        ' The offsets are measured from the primary screen's working area but applied to the
        ' control's Top and Left, which are relative to its container. The box therefore lands
        ' near the bottom-right as far as the form covers that area. Example: working area 1920 x
        ' 1040 with height 200 gives Top 1040 - 50 - 200 = 790 and Left 1920 - 25 - 450 = 1445.
        txtDemoText.Top = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - 50 - txtDemoText.Height
        txtDemoText.Left = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - 25 - txtDemoText.Width

        ' The exit picture sits 2 pixels below the box's top edge and 19 pixels in from its right
        ' edge, for example Left 1445 + 450 - 19 = 1876. BringToFront keeps it drawn over the text
        ' box, which would otherwise cover it.
        PictureDemoExit.Top = txtDemoText.Top + 2
        PictureDemoExit.Left = txtDemoText.Left + txtDemoText.Width - 19
        PictureDemoExit.BringToFront()
    End Sub


    ''' <summary>
    ''' Every way of closing the form ends here and calls ExitManual with True for both arguments.
    ''' </summary>
    Private Sub frmMATCH_Manual_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ExitManual(True, True)
    End Sub

    ''' <summary>
    ''' The minus and plus images call ShowHidePlusMinus with the same second and third arguments.
    ''' They differ only in the first, which is True for minus and False for plus.
    ''' </summary>
    Private Sub imgMinus_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles imgMinus.Click
        ShowHidePlusMinus(True, True, False)
    End Sub

    Private Sub imgPlus_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles imgPlus.Click

        ShowHidePlusMinus(False, True, False)

    End Sub

    ''' <summary>
    ''' Although named for a double-click, this is wired to lblAmount.Click, so a single click runs
    ''' the amount search.
    ''' </summary>
    Private Sub lblAmount_dblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblAmount.Click

        Dim sAmount As String
        ' Character 160 is the non-breaking space that can appear as a thousands separator in a
        ' formatted amount. Removing it turns "1 200,00" with such a space into "1200,00" before
        ' it becomes search text.
        sAmount = Replace(lblAmount.Text, Chr(160), "")
        ' The cleaned amount is written into the toolbar's free-search field first, and FindAmount
        ' is then called with no arguments.
        ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text = sAmount
        FindAmount()

    End Sub

    ''' <summary>
    ''' Starts an invoice lookup from the KID label, but only when its text contains at least two
    ''' hyphens.
    ''' </summary>
    Private Sub lblKID_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblKID.DoubleClick
        Dim sInvoice As String

        ' The hyphen count is the length lost when hyphens are removed. For example, "12-3456-7"
        ' has length 9 and drops to 7, a difference of 2, so the lookup runs. "123-4" differs by 1
        ' and nothing happens.
        If Len(lblKID.Text) - Len(Replace(lblKID.Text, "-", "", , , vbTextCompare)) > 1 Then
            ' The extra parentheses turn the label text into an expression, so even a ByRef
            ' parameter in xDelim cannot write back to lblKID. The text, the hyphen delimiter and
            ' the index 2 are passed, and the result goes straight to FindInvoice.
            sInvoice = xDelim((lblKID.Text), "-", 2, "", "", "")
            FindInvoice(sInvoice)
        End If
    End Sub

    ''' <summary>
    ''' Builds a web directory search URL by appending the payer name as typed and asks the Windows
    ''' shell to open it with its default handler. In WinForms a double-click also raises Click
    ''' first, so lblPayerName_Click runs before this handler.
    ''' </summary>
    Private Sub lblPayerName_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblPayerName.DoubleClick
        Dim sURL As String

        ' The label text is appended without any encoding, so spaces and other characters reach
        ' the shell as they appear in the label.
        sURL = "http://www.gulesider.no/finn:" & lblPayerName.Text
        ' For RENNOREN the URL is built but nothing is opened.
        If sSpecial <> "RENNOREN" Then
            ' ShellExecute receives the form's window handle as a 32-bit value and the verb
            ' "open"; no parameters or working directory are passed.
            ShellExecute(Me.Handle.ToInt32, "open", sURL, "", "", 5)
        End If

    End Sub
    ''' <summary>
    ''' Puts the payer name to use as search input, depending on the profile in sSpecial. MELROREN
    ''' copies it to the clipboard, GARRALIX writes its last word plus "%" to the free-search field,
    ''' and every other profile writes the full name there.
    ''' </summary>
    Private Sub lblPayerName_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblPayerName.Click
        ' 02.12.2010 added some sort of "free search" by clicking on Payer-name
        Dim sTmpText() As String

        ' MELROREN only copies the trimmed name to the clipboard and leaves the search text
        ' unchanged.
        If sSpecial = "MELROREN" Then
            ' copy to clipboard
            My.Computer.Clipboard.SetText(Trim(lblPayerName.Text))
        ElseIf sSpecial = "GARRALIX" Then
            ' Pick last string only
            sTmpText = Split(lblPayerName.Text, " ")
            ' Split on a single space yields at least one element, so GetUpperBound(0) is always
            ' valid. For "NORTH SIDE STORE" the field becomes "STORE%". A trailing space or an
            ' empty name leaves an empty last element, giving just "%".
            ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text = sTmpText(sTmpText.GetUpperBound(0)) & "%"
        Else
            ' The name is copied unchanged, including any leading or trailing spaces, unlike the
            ' trimmed MELROREN branch.
            ToolbarMatchManual.Items.Item(BtntxtFreeSeek).Text = lblPayerName.Text
        End If
    End Sub

End Class
