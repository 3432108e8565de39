' Translates a four-character Bankgirot status code into a Swedish description text. The single
' function looks the code up in a fixed Select Case table and returns the matching text, or an
' empty string when the code is not listed.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic
#If Not vb6 Then
Imports System.Security.Cryptography
Imports System.Math
#End If
#If Not vb6 Then
#End If
Partial Module bb_utils
    ' ***************************************************************************************************
    ' Generell utils for PelnoVik
    ' ***************************************************************************************************

    Public Function BankgirotStatusTxts(ByRef sStatusCode As String) As String
        ' Starts empty so that any code not in the table, including Nothing or an empty string,
        ' falls through and the caller receives an empty string rather than Nothing.
        Dim sText As String = ""

        ' Matching is exact on the whole string: the code must keep its leading zeros and carry no
        ' padding, so "13" or "0013 " find no text while "0013" does. The ByRef argument is only
        ' read, never changed.
        Select Case sStatusCode

            ' Code 0000 has no error text of its own; its text points the reader to the preceding
            ' record instead.
            Case "0000"
                sText = "Se føregående post"

            Case "0013"
                sText = "Mottagarens bankkonto är felaktigt."
            Case "0014"
                sText = "Valutakoden är felaktig. Angiven valuta är ej tillåten."
            Case "0015"
                sText = "Beloppet är inte numeriskt. Beloppet innehåller annat än siffror."

            Case "0025"
                sText = "Bankgironumret är avregistrerat."
            Case "0035"
                sText = "Bankgironumret saknar mottagarkonto. Kontot är avslutat hos banken."
            Case "0038"
                sText = "Mottagarens bankkonto är inte numeriskt."

            Case "0040"
                sText = "Bankgironummer saknar avsändarkonto."
            Case "0041"
                sText = "Betalningsuppdraget har kommit in för sent."
            Case "0042"
                sText = "Mottagarens bankgironummer är felaktigt."
            Case "0043"
                sText = "Mottagarens clearingnummer är felaktigt."
            Case "0044"
                sText = "Mottagarens bankgironummer är inte numeriskt."
            Case "0046"
                sText = "Bankkonto saknas för kontoinsättning."

            Case "0050"
                sText = "Mottagarposten innehåller inget bankgironummer eller utbetalarnummer."
            Case "0051"
                sText = "Utbetalningsnumret är felaktigt."
            Case "0052"
                sText = "Felaktig valuta för kontantutbetalning."

            ' Among the listed codes, only 0055 has a text that reports the payment as approved,
            ' with just the surplus information records rejected.
            Case "0055"
                sText = "Betalning godkänd, övertalig(a) informationspost(er) avvisas."

            Case "0056"
                sText = "Avdrag/kredifaktura går ej att skicka till bankgironummer som tillhör Skatteverket."
            Case "0057"
                sText = "Avdragsdag felaktig. Avdragsdagen saknas eller är fel."
            Case "0058"
                sText = "Första bevakningsdag felaktig."
            Case "0059"
                sText = "Sista bevakningsdag felaktig."
            Case "0064"
                sText = "Orimligt datum. Datum finns ej i kalendern."
            Case "0082"
                sText = "Stoppad vid täckningskontroll."

            Case "0110"
                sText = "Mottagarens namn och/eller adress saknas."
            Case "0124"
                sText = "Fel i OCR-numret; felaktig längd."
            Case "0126"
                sText = "Kontoinsättning till bank som ej är ansluten till Bankgirot."
            Case "0130"
                sText = "Fel i OCR-numret; felaktig checksiffra. OCR-referensnumret är fel."
            Case "0148"
                sText = "Avtal saknas för angiven valuta."
            Case "0152"
                sText = "Avdragspost avvisad, sista betalningsdag passerad."
            Case "0153"
                sText = "Ursprungligt belopp. Sista bevakningsdag är uppnådd."
            Case "0155"
                sText = "Betalning avvisad pga att avdragsbeloppet är större än betalning eller olika kontonummer/adresser."
            Case "0156"
                sText = "Avdragsbelopp är större än betalning eller olika kontonr/adresser."

            ' The 03xx codes describe problems with the file as a whole, such as a missing
            ' transaction code or records arriving out of order, rather than with one payment.
            Case "0302"
                sText = "Obligatorisk transkod saknas. Giltiga transaktionskoder saknas."
            Case "0303"
                sText = "Posterna inkom i fel ordning."

        End Select

        ' Assigning to the function name sets the return value, so an unmatched code returns the
        ' initial empty string.
        BankgirotStatusTxts = sText

    End Function

End Module
#If Not vb6 Then
#End If
