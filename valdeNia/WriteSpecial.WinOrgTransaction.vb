' Builds one semicolon-separated record line for a single payment from the payer's name, three
' address lines, postal code, accounts, birth number, date, amount, anonymity flag and free text.
' The name is split into given names and last name in one of three ways: as an organisation when a
' legal-form token leads or ends it, as "last, given" when it holds a comma, or else with the last
' word as the last name. ExtractAnonymous and ExtractNotification read the free texts of the
' payment's invoices. Because the text parameters are ByRef, the caller gets back the cleaned name
' and address strings.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Module WriteSpecial
    ''' <summary>
    ''' Field order is sequence number, given names, last name, three address lines, postal code,
    ''' account, birth number, date, amount, two empty fields, anonymity flag, free text, account,
    ''' then the two bank references. With Option Compare Text in effect, "=" and InStr ignore case.
    ''' </summary>
    Function WriteWinOrgTransaction(ByRef sName As String, ByRef sAdr1 As String, ByRef sAdr2 As String, ByRef sAdr3 As String, ByRef sZip As String, ByRef sE_Account As String, ByRef sI_Account As String, ByRef nAmount As Double, ByRef dDate As Date, ByRef sSequenceNo As String, ByRef sREF_Bank1 As String, ByRef sREF_Bank2 As String, ByRef oPayment As Payment) As String

        Dim sTemp As String
        Dim sLast As String
        Dim sMiddle As String
        Dim aName As String()
        Dim i As Integer
        Dim sSuffix As String

        ' Apostrophes are dropped before the legal-form checks, so they never reach the record.
        sName = Replace(sName, "'", "")
        ' The leading forms are tested before the trailing ones, so a name with both loses only
        ' the leading one. "AS " cannot catch "ASA X", because Left of 3 gives "ASA". The stripped
        ' name comes back upper-cased, and the loop below fixes the casing.
        If UCase(Left(sName, 3)) = "AS " Then
            sSuffix = "AS"
            sName = Mid(UCase(sName), 4)
        ElseIf UCase(Left(sName, 3)) = "AL " Then
            sSuffix = "AL"
            sName = Mid(UCase(sName), 4)
        ElseIf UCase(Left(sName, 4)) = "ASA " Then
            sSuffix = "ASA"
            sName = Mid(UCase(sName), 5)
        ElseIf UCase(Left(UCase(sName), 4)) = "ANS " Then
            sSuffix = "ANS"
            sName = Mid(UCase(sName), 5)
        ElseIf UCase(Left(sName, 4)) = "A.S " Then
            sSuffix = "A.S"
            sName = Mid(UCase(sName), 5)
        ElseIf UCase(Left(sName, 4)) = "A.L " Then
            sSuffix = "A.L"
            sName = Mid(UCase(sName), 5)
        ElseIf UCase(Left(sName, 4)) = "A/S " Then
            sSuffix = "A/S"
            sName = Mid(UCase(sName), 5)
        ElseIf UCase(Left(sName, 4)) = "K/S " Then
            sSuffix = "K/S"
            sName = Mid(UCase(sName), 5)
        ElseIf UCase(Left(sName, 4)) = "A/L " Then
            sSuffix = "A/L"
            sName = Mid(UCase(sName), 5)
        ElseIf UCase(Right(sName, 3)) = " AS" Then
            sSuffix = "AS"
            sName = Left(UCase(sName), Len(sName) - 3)
        ElseIf UCase(Right(sName, 3)) = " AL" Then
            sSuffix = "AL"
            sName = Left(UCase(sName), Len(sName) - 3)
        ElseIf UCase(Right(sName, 4)) = " ASA" Then
            sSuffix = "ASA"
            sName = Left(UCase(sName), Len(sName) - 4)
        ElseIf UCase(Right(UCase(sName), 4)) = " ANS" Then
            sSuffix = "ANS"
            sName = Left(UCase(sName), Len(sName) - 4)
        ElseIf UCase(Right(sName, 4)) = " A.S" Then
            sSuffix = "A.S"
            sName = Left(UCase(sName), Len(sName) - 4)
        ElseIf UCase(Right(sName, 4)) = " A/S" Then
            sSuffix = "A/S"
            sName = Left(UCase(sName), Len(sName) - 4)
        ElseIf UCase(Right(sName, 4)) = " K/S" Then
            sSuffix = "K/S"
            sName = Left(UCase(sName), Len(sName) - 4)
        ElseIf UCase(Right(sName, 4)) = " A.L" Then
            sSuffix = "A.L"
            sName = Left(UCase(sName), Len(sName) - 4)
        ElseIf UCase(Right(sName, 4)) = " A/L" Then
            sSuffix = "A/L"
            sName = Left(UCase(sName), Len(sName) - 4)
        Else
            sSuffix = ""
        End If
        ' Organisation names get no given names: sMiddle stays empty, and the whole title-cased
        ' name plus suffix goes into the last-name field.
        If Len(sSuffix) > 0 Then
            ' Add suffix to name
            aName = Split(Trim(sName), " ")
            sName = ""
            For i = 0 To UBound(aName)
                aName(i) = UCase(Left(aName(i), 1)) & LCase(Mid(aName(i), 2))
                If InStr(aName(i), "-") > 0 Then
                    ' Only the letter after the first hyphen is capitalised, because InStr finds
                    ' the first one. "NORD-SØR-BYGG" becomes "Nord-Sør-bygg".
                    aName(i) = Left(aName(i), InStr(aName(i), "-")) & UCase(Mid(aName(i), InStr(aName(i), "-") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "-") + 2))
                End If
                If InStr(aName(i), "/") > 0 Then
                    aName(i) = Left(aName(i), InStr(aName(i), "/")) & UCase(Mid(aName(i), InStr(aName(i), "/") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "/") + 2))
                End If
                sName = sName & aName(i) & " "
            Next i
            sLast = Trim(sName) & " " & sSuffix  'The rest...
            ' The pad-then-cut gives exactly 40 characters, and the later Trim takes the padding
            ' off again. The net effect is a cap of 40 characters, for example "Bygg Service AS".
            sLast = PadRight(sLast, 40, " ")
            sLast = Left(sLast, 40)
        Else

            ' In the comma form, the first word is the last name and every other word is a given
            ' name. For example, "HANSEN, OLA PER" gives last name "Hansen" and given names "Ola
            ' Per". Periods are kept on this path.
            If InStr(sName, ",") > 0 Then
                ' Check for the extra , to separate last- and firstname
                sName = Replace(sName, ",", "")
                aName = Split(Trim(sName), " ")
                sName = ""
                For i = 0 To UBound(aName)
                    aName(i) = UCase(Left(aName(i), 1)) & LCase(Mid(aName(i), 2))
                    If InStr(aName(i), "-") > 0 Then
                        aName(i) = Left(aName(i), InStr(aName(i), "-")) & UCase(Mid(aName(i), InStr(aName(i), "-") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "-") + 2))
                    End If
                    If InStr(aName(i), "/") > 0 Then
                        aName(i) = Left(aName(i), InStr(aName(i), "/")) & UCase(Mid(aName(i), InStr(aName(i), "/") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "/") + 2))
                    End If
                    If i = 0 Then
                        sLast = aName(i)  'Last name
                    Else
                        ' sMiddle builds up with a trailing space, which the Trim at output
                        ' removes.
                        sMiddle = sMiddle & aName(i) & " " 'Givenname
                    End If
                Next i
            Else
                ' Periods and commas are removed here, so "O. NORDMANN" becomes "O" and
                ' "Nordmann".
                sName = Replace(Replace(sName, ".", ""), ",", "")
                aName = Split(Trim(sName), " ")
                For i = 0 To UBound(aName)
                    aName(i) = UCase(Left(aName(i), 1)) & LCase(Mid(aName(i), 2))
                    If InStr(aName(i), "-") > 0 Then
                        aName(i) = Left(aName(i), InStr(aName(i), "-")) & UCase(Mid(aName(i), InStr(aName(i), "-") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "-") + 2))
                    End If
                    If InStr(aName(i), "/") > 0 Then
                        aName(i) = Left(aName(i), InStr(aName(i), "/")) & UCase(Mid(aName(i), InStr(aName(i), "/") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "/") + 2))
                    End If
                Next i
                ' Split of an empty string still gives one element, so emptiness is tested on the
                ' length of the trimmed name and mapped to -1.
                Select Case If(Len(Trim(sName)) = 0, -1, UBound(aName))
                    Case -1
                        ' "Ukjent" serves as a marker for the output step. A real name equal to
                        ' it, in any case, also ends up as "Mangler navn".
                        sName = "Ukjent"

                    Case 0 ' Only lastname
                        sLast = aName(0)
                    Case 1 ' Lastname and first
                        ' The last word is the last name and the words before it are given names.
                        ' For example, "OLA PER NORDMANN" gives UBound 2, last name "Nordmann" and
                        ' given names "Ola Per".
                        sLast = aName(1) 'Last name
                        sMiddle = aName(0) 'Givenname
                    Case 2 'Lastname and 2 middle
                        sLast = aName(2)  'Last name
                        sMiddle = aName(0) & " " & aName(1) 'Givenname
                    Case 3
                        sLast = aName(3)  'Last name
                        sMiddle = aName(0) & " " & aName(1) & " " & aName(2) 'Givenname

                    Case Else  'More than 3 names
                        ' With five or more words, only the first three and the last are kept. For
                        ' example, in "A B C D E" the word "D" is dropped.
                        sLast = aName(UBound(aName))
                        sMiddle = aName(0) & " " & aName(1) & " " & aName(2) 'Givenname

                End Select
            End If
        End If

        sTemp = sSequenceNo & ";"
        If sName <> "Ukjent" Then

            sTemp = sTemp & Trim(sMiddle) & ";" & Trim(sLast) & ";"
        Else
            sTemp = sTemp & "Mangler navn;;"
        End If

        ' Each address line is normalised the same way: dots and commas are removed and each word
        ' is title-cased. Unlike names, no capital is restored after a slash. A trailing space
        ' stays before the separator.
        sAdr1 = Replace(Replace(sAdr1, ".", ""), ",", "") 'Remove periods and commas
        aName = Split(Trim(sAdr1), " ")
        sAdr1 = ""
        For i = 0 To UBound(aName)
            aName(i) = UCase(Left(aName(i), 1)) & LCase(Mid(aName(i), 2))
            If InStr(aName(i), "-") > 0 Then
                aName(i) = Left(aName(i), InStr(aName(i), "-")) & UCase(Mid(aName(i), InStr(aName(i), "-") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "-") + 2))
            End If
            sAdr1 = sAdr1 & aName(i) & " "
        Next i
        sTemp = sTemp & sAdr1 & ";"

        sAdr2 = Replace(Replace(sAdr2, ".", ""), ",", "") 'Remove periods and commas
        aName = Split(Trim(sAdr2), " ")
        sAdr2 = ""
        For i = 0 To UBound(aName)
            aName(i) = UCase(Left(aName(i), 1)) & LCase(Mid(aName(i), 2))
            If InStr(aName(i), "-") > 0 Then
                aName(i) = Left(aName(i), InStr(aName(i), "-")) & UCase(Mid(aName(i), InStr(aName(i), "-") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "-") + 2))
            End If
            sAdr2 = sAdr2 & aName(i) & " "
        Next i
        sTemp = sTemp & sAdr2 & ";"

        sAdr3 = Replace(Replace(sAdr3, ".", ""), ",", "") 'Remove periods and commas
        aName = Split(Trim(sAdr3), " ")
        sAdr3 = ""
        For i = 0 To UBound(aName)
            aName(i) = UCase(Left(aName(i), 1)) & LCase(Mid(aName(i), 2))
            If InStr(aName(i), "-") > 0 Then
                aName(i) = Left(aName(i), InStr(aName(i), "-")) & UCase(Mid(aName(i), InStr(aName(i), "-") + 1, 1)) & LCase(Mid(aName(i), InStr(aName(i), "-") + 2))
            End If
            sAdr3 = sAdr3 & aName(i) & " "
        Next i
        sTemp = sTemp & sAdr3 & ";"

        ' Postal code and account are written exactly as passed in.
        sTemp = sTemp & sZip & ";"
        sTemp = sTemp & sE_Account & ";"

        ' MATCH_Matched is cleared on every invoice before ExtractBirthNumber runs. The loop after
        ' the call sets it to True on every invoice, whatever its earlier value was.
        Dim oInvoice As Invoice
        For Each oInvoice In oPayment.Invoices
            oInvoice.MATCH_Matched = False
        Next

        Dim sBirthNumber As String
        sBirthNumber = vb_Utils.ExtractBirthNumber(oPayment)
        sTemp = sTemp & sBirthNumber & ";"

        ' Set this again (didn't match on orgno)
        For Each oInvoice In oPayment.Invoices
            oInvoice.MATCH_Matched = True
        Next

        ' OA dates count days, so only dates from the last 1000 days are kept. Older values, such
        ' as an unset Date, are replaced by today.
        If dDate > DateTime.FromOADate(Now.ToOADate - 1000) Then
            ' created date
            sTemp = sTemp & VB6.Format(dDate, "yyyymmdd") & ";"
        Else
            sTemp = sTemp & VB6.Format(Now, "yyyymmdd") & ";"
        End If
        ' The amount is taken as hundredths: 12345 is written as 123 with two decimals, 45, and no
        ' grouping separators.
        sTemp = sTemp & VB6.Format(nAmount / 100, "###0.00") & ";" 'Beløp
        sTemp = sTemp & ";" 'Refowner_Orgnumber
        sTemp = sTemp & ";" 'Refowner_Orgnumber
        Dim sAnonymous As String
        ' This gives "J" when any free text mentions "ANONYM", and an empty field otherwise.
        sAnonymous = ExtractAnonymous(oPayment.Invoices)

        sTemp = sTemp & sAnonymous & ";"
        Dim sFreeText As String
        ' Semicolons in the free text are turned into colons so they cannot split the record into
        ' extra fields.
        sFreeText = Replace(ExtractNotification(oPayment.Invoices), ";", ":")

        sTemp = sTemp & sFreeText & ";"

        sTemp = sTemp & sI_Account & ";"

        sTemp = sTemp & sREF_Bank2 & ";"
        ' The record ends with the first bank reference and has no trailing separator.
        sTemp = sTemp & sREF_Bank1

        WriteWinOrgTransaction = sTemp


    End Function
    ''' <summary>
    ''' Scans the free texts invoice by invoice and stops at the first text that contains "ANONYM"
    ''' anywhere, for example "Anonym giver". When nothing matches, sTemp is never assigned and the
    ''' caller's concatenation treats it as empty.
    ''' </summary>
    Private Function ExtractAnonymous(ByRef oInvoices As Invoices) As String
        Dim sTemp As String
        Dim bAnonymous As Boolean
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext

        bAnonymous = False
        For Each oInvoice In oInvoices
            For Each oFreeText In oInvoice.Freetexts
                If InStr(UCase(oFreeText.Text), "ANONYM") > 0 Then
                    bAnonymous = True
                    Exit For
                End If
            Next oFreeText
            If bAnonymous Then
                Exit For
            End If
        Next oInvoice

        If bAnonymous Then
            sTemp = "J"
        End If

        ExtractAnonymous = sTemp

    End Function
    Private Function ExtractNotification(ByRef oInvoices As Invoices) As String

        Dim sTemp As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        For Each oInvoice In oInvoices
            For Each oFreeText In oInvoice.Freetexts
                ' The texts are joined with no separator between them, in invoice order and then
                ' free-text order. Only the outer ends are trimmed.
                sTemp = sTemp & oFreeText.Text
            Next oFreeText
        Next oInvoice

        ExtractNotification = Trim(sTemp)

    End Function
End Module
