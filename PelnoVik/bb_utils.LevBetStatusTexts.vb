Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports System.IO
Imports System.Reflection
Imports valdeNia
Imports System.Xml.XPath


Partial Module bb_utils


#Region "Keep address adjustment for creditnotes from CORE-systems?"

    ''' <summary>
    ''' Maps a status code from the rejection file to a fixed message text. Matching is an exact
    ''' string comparison, so a code must be four digits with leading zeros ("13" does not match
    ''' "0013"). Surrounding spaces also prevent a match. Every branch assigns a value, so the
    ''' result is never Nothing.
    ''' </summary>
    Public Function LevBetStatusTxts(ByVal sStatusCode As String) As String
        ' Used for Fixed file Ncinv

        Select Case sStatusCode
            ' Zero is accepted at any width from one to four digits. It means the whole file was
            ' rejected but this record had no error of its own, so it should not be counted as a
            ' record-level failure.
            Case "0", "00", "000", "0000"
                ' Filen er avvist, men ingen feil i denne recorden.
                LevBetStatusTxts = "Filen er avvist, men ingen feil i denne recorden.."
            Case "0025"
                ' Betalningen innehåller ett för stort belopp
                LevBetStatusTxts = "Betalningen innehåller ett för stort belopp"
            Case "0013"
                ' Mottagarens bankkonto är felaktigt.
                LevBetStatusTxts = "Mottagarens bankkonto är felaktigt."
            Case "0014"
                ' Valutakoden är felaktig eller mottagarens bank kan inte hantera valutan
                LevBetStatusTxts = "Valutakoden är felaktig eller mottagarens bank kan inte hantera valutan"
            Case "0015"
                ' Beloppet är inte numeriskt.
                LevBetStatusTxts = "Beloppet är inte numeriskt."
            Case "0018"
                ' Beloppet är noll
                LevBetStatusTxts = "Beloppet är noll"
            Case "0035"
                ' Bankgironumret saknar mottagarkonto.
                LevBetStatusTxts = "Bankgironumret saknar mottagarkonto."
            Case "0038"
                ' Mottagarens bankkonto är inte numeriskt.
                LevBetStatusTxts = "Mottagarens bankkonto är inte numeriskt."
            Case "0041"
                ' Betalningsuppdraget har kommit in för sent.
                LevBetStatusTxts = "Betalningsuppdraget har kommit in för sent."
            Case "0042"
                ' Mottagarens bankgironummer är felaktigt.
                LevBetStatusTxts = "Mottagarens bankgironummer är felaktigt."
            Case "0043"
                ' Mottagarens clearingnummer är felaktigt. 
                LevBetStatusTxts = "Mottagarens clearingnummer är felaktigt."
            Case "0044"
                ' Mottagarens bankgironummer är inte numeriskt.
                LevBetStatusTxts = "Mottagarens bankgironummer är inte numeriskt."
            Case "0046"
                ' Bankkonto saknas för kontoinsättning.
                LevBetStatusTxts = "Bankkonto saknas för kontoinsättning."
            Case "0050"
                ' Mottagare saknas.
                LevBetStatusTxts = "Mottagare saknas."
            Case "0051"
                ' Utbetalningsnumret är felaktigt.
                LevBetStatusTxts = "Utbetalningsnumret är felaktigt."
            Case "0052"
                ' Felaktig valuta för kontantutbetalning.
                LevBetStatusTxts = "Felaktig valuta för kontantutbetalning."
            ' This code reports an accepted payment. Only the surplus information records are
            ' rejected, so callers should not treat it as a failed payment.
            Case "0055"
                ' Betalning godkänd, övertalig(a) informationspost(er) avvisas.
                LevBetStatusTxts = "Betalning godkänd, övertalig(a) informationspost(er) avvisas."
            Case "0056"
                ' Avdrag/kredifaktura går ej att skicka till bankgironummer som tillhör Skatteverket.
                LevBetStatusTxts = "Avdrag/kredifaktura går ej att skicka till bankgironummer som tillhör Skatteverket."
            Case "0057"
                ' Avdragsdag felaktig.
                LevBetStatusTxts = "Avdragsdag felaktig."
            Case "0058"
                ' Första bevakningsdag felaktig.
                LevBetStatusTxts = "Första bevakningsdag felaktig."
            Case "0059"
                ' Sista bevakningsdag felaktig.
                LevBetStatusTxts = "Sista bevakningsdag felaktig."
            Case "0064"
                '   Orimligt datum.
                LevBetStatusTxts = "Orimligt datum."
            Case "0081"
                '   Mottgrens pgnr saknas i Bankgirots register.
                LevBetStatusTxts = "Mottgrens pgnr saknas i Bankgirots register."
            Case "0082"
                '   Stoppad vid täckningskontroll. Kontakta din bank.
                LevBetStatusTxts = "Stoppad vid täckningskontroll. Kontakta din bank."
            Case "0110"
                '   Mottagarens namn och/eller adress saknas.
                LevBetStatusTxts = "Mottagarens namn och/eller adress saknas."
            Case "0111"
                '   Mottagarens PGnr är inte numerisk.
                LevBetStatusTxts = "Mottagarens PGnr är inte numerisk."
            Case "0113"
                '   Felaktig PlusGirobetalning.
                LevBetStatusTxts = "Felaktig PlusGirobetalning."
            Case "0124"
                '   Fel i OCR-numret; felaktig längd.
                LevBetStatusTxts = "Fel i OCR-numret; felaktig längd."
            Case "0126"
                '   Kontoinsättning till bank som ej är ansluten till Bankgirot.
                LevBetStatusTxts = "Kontoinsättning till bank som ej är ansluten till Bankgirot."
            Case "0130"
                '   Fel i OCR-numret; felaktig checksiffra.
                LevBetStatusTxts = "Fel i OCR-numret; felaktig checksiffra."
            Case "0147"
                '   Felaktig valuta för PlusGirobetalning.
                LevBetStatusTxts = "Felaktig valuta för PlusGirobetalning."
            Case "0148"
                '   Avtal saknas för angiven valuta.
                LevBetStatusTxts = "Avtal saknas för angiven valuta."
            Case "0149"
                '   Avsändande bank saknar avtal för PlusGirokonto
                LevBetStatusTxts = "Avsändande bank saknar avtal för PlusGirokonto"
            Case "0152"
                '   Avdragspost avvisad, sista betalningsdag passerad.
                LevBetStatusTxts = "Avdragspost avvisad, sista betalningsdag passerad."
            Case "0153"
                '   Ursprungligt belopp. Sista bevakningsdag är uppnådd.
                LevBetStatusTxts = "Ursprungligt belopp. Sista bevakningsdag är uppnådd."
            Case "0155"
                '   Betalning avvisad, pga efterkommande post.
                LevBetStatusTxts = "Betalning avvisad, pga efterkommande post."
            Case "0156"
                '   Avdragsbelopp är större än betalning eller olika kontonr/adresser.
                LevBetStatusTxts = "Avdragsbelopp är större än betalning eller olika kontonr/adresser."
            ' These two codes concern missing transaction codes and record order in the file, not
            ' the content of a single payment.
            Case "0302"
                LevBetStatusTxts = "Obligatorisk transkod saknas."
            Case "0303"
                LevBetStatusTxts = "Posterna inkom i fel ordning."
            ' Unknown codes, unpadded codes, untrimmed codes and an empty or Nothing input all
            ' land here. The returned text does not contain the code itself, so a caller has to
            ' report the code separately if it is needed for follow-up.
            Case Else
                LevBetStatusTxts = "Ukjend fel"
        End Select

    End Function

#End Region

End Module
