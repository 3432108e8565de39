Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.FileIO
Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ' For ProgressBar

    ' Buttons under frmTreat_Invoices

    Private Function FriserDinersText(ByVal sText As String) As String
        ' Tekstrenser for innlesning av en hel side, legger inn linjeskift ved ny kunde
        ' Tenker seg en løkke hvor vi startere med å finne kundenr + første faktura for 
        ' kunde 1
        ' Finn linjeavkortning for kunde 1, sett inn CF, og fortsett

        Dim i As Integer
        Dim iItemStartAt As Integer
        Dim sYear As String
        Dim sPrevYear As String
        Dim sTmp As String
        Dim sInfo As String
        Dim sAmount As String
        Dim sCheckString As String

        sText = sText.Replace(Chr(13), "")
        sText = sText.Replace(Chr(10), "")
        ' Header text ends 11 characters before "Internett". If that word is missing, the
        ' header is empty.
        i = Math.Max(InStr(sText, "Internett") - 11, 0)

        sCheckString = sText

        ' Findes mange poster, mens brukerstedet bare er utskrevet for den første. Derfor er det behov for å hente dette
        ' helt først
        sInfo = VB.Left(sText, i).Trim
        ' IndexOf is 0-based, so adding 8 (the length of "Utbet.nr") makes Left keep the label
        ' itself before the line break.
        i = sInfo.IndexOf("Utbet.nr") + 8
        sInfo = VB.Left(sInfo, i) & System.Environment.NewLine & Mid(sInfo, i + 1).Trim
        sInfo = sInfo.Replace("Brukersted        ", "Brukersted-")

        sInfo = sInfo.Replace("Periode mottatt", "--- Periode ---")

        ' This must run before dots are removed, or "Utbet.nr" would no longer match.
        sInfo = sInfo.Replace("Utbet.nr", "-UtbNr ")
        sInfo = sInfo.Replace(".", "")
        sInfo = sInfo.Replace("    ", " ")
        sInfo = sInfo.Replace("  ", " ")
        ' new line
        sInfo = sInfo & System.Environment.NewLine

        ' need to find some more info from top line to use on all records
        sAmount = Mid(sCheckString, InStr(sCheckString, "Netto"), BtnlblInvoiceSeek)
        sAmount = Mid(sAmount, BtnSave).Trim

        sInfo = sInfo & sAmount & System.Environment.NewLine

        sYear = Year(Today).ToString
        sPrevYear = (Year(Today) - 1).ToString
        iItemStartAt = Len(sInfo)
        ' Look for items dated previous year first, then current year
        Do
            ' Only items dated this year or last year are found. The loop ends when neither
            ' appears.
            i = sText.IndexOf(" " & sPrevYear & ".", iItemStartAt)
            If i = -1 Then
                i = sText.IndexOf(" " & sYear & ".", iItemStartAt)
            End If
            If i = -1 Then
                Exit Do
            Else
                ' Converts the 0-based space index to the 1-based Mid position of the year, e.g. a
                ' space at 5 gives 7. The next 10 characters are the date.
                i = i + 2
                sInfo = sInfo & System.Environment.NewLine & Mid(sText, i, BtnDeleteLine) & " "

            End If

            ' Four digits at +11 and a space at +15 mark the wider layout. It shifts text, amount
            ' and skip length: 20/33/70 instead of 10/23/60.
            If IsNumeric(Mid(sText, i + 11, 4)) And Mid(sText, i + BtnContinue, 1) = " " Then
                sInfo = sInfo & Mid(sText, i + BtnFindAmount, BtnSave).Trim & " "
                sAmount = Mid(sText, i + BtnlblInvoiceSeek, 50)
            Else
                sInfo = sInfo & Mid(sText, i + BtnDeleteLine, BtnSave).Trim & " "
                sAmount = Mid(sText, i + 23, 50)

            End If
            sInfo = sInfo & PadLeft(xDelim(sAmount, ",", 1, "", "", "") & "," & Mid(sAmount, InStr(sAmount, ",") + 1, 2).Trim, 8, " ")
            ' Drops the first amount so the same expression reads the second.
            sAmount = Mid(sAmount, VB.Len(xDelim(sAmount, ",", 1, "", "", "") & "," & Mid(sAmount, InStr(sAmount, ",") + 1, 2)) + 1)
            sInfo = sInfo & " " & PadLeft(xDelim(sAmount, ",", 1, "", "", "") & "," & Mid(sAmount, InStr(sAmount, ",") + 1, 2).Trim, 8, " ")
            If IsNumeric(Mid(sText, i + 11, 4)) And Mid(sText, i + BtnContinue, 1) = " " Then
                sText = Mid(sText, i + 70)
            Else
                sText = Mid(sText, i + 60)
            End If
            ' sText was cut at the item, so later searches start at 0.
            iItemStartAt = 0
        Loop

        ' Finally, add the COM Details
        sInfo = sInfo & System.Environment.NewLine
        ' Without a dash line InStr gives 0, and the whole text is used.
        sTmp = Mid(sCheckString, InStr(sCheckString, "-----------") + 1)
        sTmp = Replace(sTmp, Space(BtnDeleteLine), " ")
        sTmp = Replace(sTmp, Space(BtnDeleteLine), " ")
        sTmp = sTmp.Replace("DINERS CLUB", "")
        sInfo = sInfo & sTmp

        FriserDinersText = sInfo


    End Function
    Private Sub UpdateProgress()

        ' This check guards against dividing by zero. Int floors the bar value but the label keeps
        ' decimals, e.g. 1 of 3 shows 33 and 33.33%.
        If lTotalNoOfPayments > 0 Then

            ProgressBar1.Visible = True
            If Int((lNoOfMatched / lTotalNoOfPayments) * 100) > 100 Then
                ProgressBar1.Value = 100
                lblProgress.Text = VB6.Format(100, "##0.00") & "%"
            ElseIf Int((lNoOfMatched / lTotalNoOfPayments) * 100) < 0 Then
                ProgressBar1.Value = 0
                lblProgress.Text = VB6.Format(0, "##0.00") & "%"
                lNoOfMatched = 0
            Else
                ProgressBar1.Value = Int((lNoOfMatched / lTotalNoOfPayments) * 100)
                lblProgress.Text = VB6.Format((lNoOfMatched / lTotalNoOfPayments) * 100, "##0.00") & "%"
            End If

        End If

    End Sub
    Private Function FindGLAccount(ByRef sInAccount As String) As String

        Dim oAccount As valdeNia.Account

        For Each oAccount In oClient.Accounts
            ' Only the stored account is trimmed. The first match wins, and Nothing is returned if
            ' none matches.
            If sInAccount = Trim(oAccount.Account) Then
                FindGLAccount = Trim(oAccount.GLAccount)
                Exit For
            End If
        Next oAccount

    End Function
    Private Function FindGLResultsAccount(ByRef sInAccount As String) As String
        Dim oAccount As valdeNia.Account

        For Each oAccount In oClient.Accounts
            If sInAccount = Trim(oAccount.Account) Then
                FindGLResultsAccount = Trim(oAccount.GLResultsAccount)
                Exit For
            End If
        Next oAccount

    End Function
End Class
