' Builds one semicolon-separated record for a single invoice of a payment, or returns Nothing when
' the invoice was matched on GL. sSpecial picks the layout: GARRALIX and CYVERIO each change
' several fields, and any other value gets the default layout. The combined freetext, the bSendAiA
' flag and the type letter in sTmp are worked out first and steer many later fields, so those
' steps must stay ahead of the field writes. Option Compare Text makes every string comparison
' here ignore case, including the sSpecial checks and the customer number tests.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles

Partial Module WriteSpecial

    Public Function WriteDRADERA_AxTransaction(ByVal sSpecial As String, ByVal sName As String, ByVal sAdr1 As String, ByVal sAdr2 As String, ByVal sZip As String, ByVal nAmount As Double, ByVal dDate As Date, ByVal sArchiveRef As String, ByVal sId As String, ByVal sToAccount As String, ByVal sFromAccount As String, ByVal sRef1 As String, ByVal sRef2 As String, ByVal sFreetext As String, ByVal sPayCode As String, ByVal oPayment As valdeNia.Payment, ByVal sGLAccount As String, ByVal sNoMatchAccount As String, ByVal oInvoice As valdeNia.Invoice, ByVal sKampanjeKode As String, ByVal sBankRef As String) As String
        Dim sLine As String = ""
        Dim sTmp As String
        Dim sAMKT As String
        Dim bSendAiA As Boolean
        Dim aTmp() As String
        Dim i As Long
        Dim oFreetext As Freetext
        Dim sRefInfo As String
        Dim sMyFreetext As String
        Dim sDate As String

        'Rearrange the freetext to hold info both in qualifiers > 3 and the others
        sMyFreetext = sFreetext
        ' Each freetext with qualifier above 3 is put in front of what is built so far, so later
        ' ones end up first: texts A then B, with sFreetext X, give "B A X".
        For Each oFreetext In oInvoice.Freetexts
            If oFreetext.Qualifier > 3 Then
                sMyFreetext = RTrim(oFreetext.Text) & " " & sMyFreetext
            End If
        Next

        ' sAMKT stays Nothing for an invoice matched on GL, and that Nothing is what the caller
        ' gets back.
        sAMKT = Nothing

        If Not oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then

            ' Sending is off when the customer number is empty or equals the no-match account,
            ' compared trimmed and without case.
            If UCase(Trim(oInvoice.CustomerNo)) = UCase(Trim(sNoMatchAccount)) Then
                bSendAiA = False
            ElseIf EmptyString(oInvoice.CustomerNo) Then
                bSendAiA = False
            Else
                bSendAiA = True
            End If
            ' The order matters for CYVERIO: any non-zero match type turns sending off first,
            ' then an OCR pay code turns it back on.
            If sSpecial = "CYVERIO" And oInvoice.MATCH_MatchType <> 0 Then
                bSendAiA = False
            End If
            If sSpecial = "CYVERIO" And IsOCR(oPayment.PayCode) Then
                bSendAiA = True
            End If

            ' Every record starts with the fixed K field. sTmp then becomes the type letter of the
            ' second field and is read again by the invoice number and reference fields further
            ' down.
            sAMKT = "K;"
            sTmp = ""
            If sSpecial = "GARRALIX" Then
                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                    sTmp = "N"
                Else
                    sTmp = "M"
                End If
                ' For these four customer numbers the payer account is moved into the freetext and
                ' cleared on the passed payment itself. The account field near the end is then
                ' written empty, and the caller also sees the cleared value.
                If oInvoice.CustomerNo = "31501160" Or oInvoice.CustomerNo = "31501161" Or oInvoice.CustomerNo = "31501162" Or oInvoice.CustomerNo = "31501163" Then
                    sMyFreetext = "Konto " & oPayment.E_Account.Trim() & " " & sMyFreetext
                    oPayment.E_Account = ""
                End If
            Else
                If Not EmptyString(oInvoice.MyField) And bSendAiA Then
                    sTmp = Left(oInvoice.MyField, 1)
                    If sTmp = "R" Then
                        sTmp = "K"
                    ElseIf sTmp = "I" Then
                        sTmp = "K"
                    End If
                Else
                    If sSpecial = "CYVERIO" Then
                        If bSendAiA Then
                            sTmp = "F"
                        Else
                            sTmp = "N"
                        End If
                    Else
                        sTmp = "N"
                    End If
                End If
            End If
            sAMKT = sAMKT & sTmp & ";"
            sAMKT = sAMKT & Trim(oPayment.Unique_PaymentID) & ";"

            ' This field holds the customer number. It is empty for type "N" outside CYVERIO, and
            ' for CYVERIO it holds the MATCH_ID when nothing is sent.
            If sSpecial <> "CYVERIO" And sTmp = "N" Then
                sAMKT = sAMKT & ";"
            ElseIf sSpecial = "CYVERIO" And Not bSendAiA Then
                sAMKT = sAMKT & oInvoice.MATCH_ID & ";"
            Else
                sAMKT = sAMKT & Trim(oInvoice.CustomerNo) & ";"
            End If

            ' GARRALIX writes Dim1 here, or the campaign code passed in when Dim1 is empty.
            If sSpecial = "GARRALIX" Then
                If Not EmptyString(oInvoice.Dim1) Then
                    sAMKT = sAMKT & oInvoice.Dim1.Trim() & ";"
                Else
                    sAMKT = sAMKT & sKampanjeKode.Trim() & ";"
                End If
            Else
                ' Type N gets the invoice number even when sending is off, but type M only when
                ' sending is on. K, F and other letters leave the field empty.
                If sTmp = "M" And bSendAiA Then
                    sAMKT = sAMKT & Trim(oInvoice.InvoiceNo) & ";"
                ElseIf sTmp = "N" Then
                    sAMKT = sAMKT & Trim(oInvoice.InvoiceNo) & ";"
                Else
                    sAMKT = sAMKT & ";"
                End If
            End If

            sDate = Nothing
            ' Dates are read as yyyyMMdd text and reordered into dd.MM.yyyy by taking characters
            ' 7–8, 5–6 and 1–4. The compared value marks an unset date, so the value date wins,
            ' then the payment date, then today's date.
            If oPayment.DATE_Value <> "19900101" Then
                sDate = Right(oPayment.DATE_Value, 2) & "." & Mid(oPayment.DATE_Value, 5, 2) & "." & Left(oPayment.DATE_Value, 4)
            ElseIf oPayment.DATE_Payment <> "19900101" Then
                sDate = Right(oPayment.DATE_Payment, 2) & "." & Mid(oPayment.DATE_Payment, 5, 2) & "." & Left(oPayment.DATE_Payment, 4)
            Else
                sDate = Format(Now, "dd.MM.yyyy")
            End If
            sAMKT = sAMKT & sDate & ";"

            If sSpecial = "GARRALIX" Then
                sAMKT = sAMKT & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & ";"
            Else
                ' Only GARRALIX keeps the invoice amount's sign; every other layout negates it.
                sAMKT = sAMKT & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ".") & ";"
            End If

            ' A currency is taken only when it is exactly three characters after trimming.
            ' Anything else, including empty, becomes NOK. The fixed 100 field follows.
            If Len(Trim(oPayment.MON_InvoiceCurrency)) = 3 Then
                sAMKT = sAMKT & Trim(oPayment.MON_InvoiceCurrency) & ";"
            Else
                sAMKT = sAMKT & "NOK;"
            End If
            sAMKT = sAMKT & "100;"

            ' Branch order decides this reference field. A K type with sending on gives MATCH_ID,
            ' even for a CYVERIO OCR payment. An F type gives the invoice number. CYVERIO without
            ' sending writes 0 instead of leaving the field empty.
            If sTmp = "K" And bSendAiA Then
                sAMKT = sAMKT & oInvoice.MATCH_ID & ";"
            ElseIf sTmp = "F" Then
                sAMKT = sAMKT & Trim(oInvoice.InvoiceNo) & ";"
            ElseIf sSpecial = "CYVERIO" And IsOCR(oPayment.PayCode) Then
                sAMKT = sAMKT & oInvoice.Unique_Id & ";"
            ElseIf sSpecial = "CYVERIO" And Not bSendAiA Then
                sAMKT = sAMKT & "0;"
            Else
                sAMKT = sAMKT & ";"
            End If

            sRefInfo = ""
            ' With no first bank reference this field is empty, and CYVERIO then keeps its
            ' freetext in the next field.
            If Not EmptyString(oPayment.REF_Bank1) Then
                sRefInfo = "Ref: " & oPayment.REF_Bank1
                ' CYVERIO puts the freetext after the bank reference and blanks the separate
                ' freetext field, so it is not written twice.
                If sSpecial = "CYVERIO" Then
                    sRefInfo = sRefInfo & "-" & sMyFreetext
                    sMyFreetext = ""
                End If
            End If
            sAMKT = sAMKT & sRefInfo & ";"
            sAMKT = sAMKT & sMyFreetext & ";"

            If sSpecial = "CYVERIO" Then
                ' These nine empty fields stand in for the three name fields, three address lines,
                ' zip, city and the B marker.
                sAMKT = sAMKT & ";;;;;;;;;"
            Else
                ' Each name word gets an upper-case first letter and a lower-case rest. The letter
                ' after a hyphen or slash is raised too, so ab-cd becomes Ab-Cd. InStr finds only
                ' the first hyphen and the first slash in a word, so only those are handled.
                aTmp = Split(Trim(oPayment.E_Name), " ")
                For i = 0 To UBound(aTmp)
                    aTmp(i) = UCase(Left(aTmp(i), 1)) & LCase(Mid(aTmp(i), 2))
                    If InStr(aTmp(i), "-") > 0 Then
                        aTmp(i) = Left(aTmp(i), InStr(aTmp(i), "-")) & UCase(Mid(aTmp(i), InStr(aTmp(i), "-") + 1, 1)) & LCase(Mid(aTmp(i), InStr(aTmp(i), "-") + 2))
                    End If
                    If InStr(aTmp(i), "/") > 0 Then
                        aTmp(i) = Left(aTmp(i), InStr(aTmp(i), "/")) & UCase(Mid(aTmp(i), InStr(aTmp(i), "/") + 1, 1)) & LCase(Mid(aTmp(i), InStr(aTmp(i), "/") + 2))
                    End If
                Next i

                ' GARRALIX puts every word but the last in one field and leaves the next field
                ' empty. Other layouts split the name into the first word, the middle words and
                ' the last word.
                If sSpecial = "GARRALIX" Then
                    sRefInfo = ""
                    ' Words A B C give "A B", then an empty field, then C.
                    For i = 0 To UBound(aTmp) - 1
                        sRefInfo = sRefInfo & aTmp(i) & " "
                    Next i
                    sRefInfo = Trim(sRefInfo)
                    sAMKT = sAMKT & sRefInfo & ";"
                    sAMKT = sAMKT & ";"
                Else
                    ' Words A B C give A, B and C in three fields. A one-word name fills both the
                    ' first and last fields with that word and leaves the middle empty. An empty
                    ' name gives three empty fields, because Split returns one empty element.
                    sAMKT = sAMKT & aTmp(0) & ";"
                    sRefInfo = ""
                    For i = 1 To UBound(aTmp) - 1
                        sRefInfo = sRefInfo & aTmp(i) & " "
                    Next i
                    sRefInfo = Trim(sRefInfo)
                    sAMKT = sAMKT & sRefInfo & ";"
                End If
                sAMKT = sAMKT & aTmp(UBound(aTmp)) & ";"

                ' Dots and commas become spaces only when the line holds a dot, so a lone comma is
                ' kept. Every word is added with a trailing space: main street 5 ends as "Main
                ' Street 5 ", and an empty line gives a single space. The other two address lines
                ' below follow the same steps.
                sRefInfo = oPayment.E_Adr1
                If InStr(sRefInfo, ".") > 0 Then
                    sRefInfo = Replace(Replace(sRefInfo, ".", " "), ",", " ")
                    sRefInfo = Replace(sRefInfo, "  ", " ")
                End If
                aTmp = Split(Trim(sRefInfo), " ")
                sRefInfo = Nothing
                For i = 0 To UBound(aTmp)
                    aTmp(i) = UCase(Left(aTmp(i), 1)) & LCase(Mid(aTmp(i), 2))
                    If InStr(aTmp(i), "-") > 0 Then
                        aTmp(i) = Left(aTmp(i), InStr(aTmp(i), "-")) & UCase(Mid(aTmp(i), InStr(aTmp(i), "-") + 1, 1)) & LCase(Mid(aTmp(i), InStr(aTmp(i), "-") + 2))
                    End If
                    If InStr(aTmp(i), "/") > 0 Then
                        aTmp(i) = Left(aTmp(i), InStr(aTmp(i), "/")) & UCase(Mid(aTmp(i), InStr(aTmp(i), "/") + 1, 1)) & LCase(Mid(aTmp(i), InStr(aTmp(i), "/") + 2))
                    End If
                    sRefInfo = sRefInfo & aTmp(i) & " "
                Next i
                sAMKT = sAMKT & sRefInfo & ";"

                sRefInfo = oPayment.E_Adr2
                If InStr(sRefInfo, ".") > 0 Then
                    sRefInfo = Replace(Replace(sRefInfo, ".", " "), ",", " ")
                    sRefInfo = Replace(sRefInfo, "  ", " ")
                End If
                aTmp = Split(Trim(sRefInfo), " ")
                sRefInfo = Nothing
                For i = 0 To UBound(aTmp)
                    aTmp(i) = UCase(Left(aTmp(i), 1)) & LCase(Mid(aTmp(i), 2))
                    If InStr(aTmp(i), "-") > 0 Then
                        aTmp(i) = Left(aTmp(i), InStr(aTmp(i), "-")) & UCase(Mid(aTmp(i), InStr(aTmp(i), "-") + 1, 1)) & LCase(Mid(aTmp(i), InStr(aTmp(i), "-") + 2))
                    End If
                    If InStr(aTmp(i), "/") > 0 Then
                        aTmp(i) = Left(aTmp(i), InStr(aTmp(i), "/")) & UCase(Mid(aTmp(i), InStr(aTmp(i), "/") + 1, 1)) & LCase(Mid(aTmp(i), InStr(aTmp(i), "/") + 2))
                    End If
                    sRefInfo = sRefInfo & aTmp(i) & " "
                Next i
                sAMKT = sAMKT & sRefInfo & ";"

                sRefInfo = oPayment.E_Adr3
                If InStr(sRefInfo, ".") > 0 Then
                    sRefInfo = Replace(Replace(sRefInfo, ".", " "), ",", " ")
                    sRefInfo = Replace(sRefInfo, "  ", " ")
                End If
                aTmp = Split(Trim(sRefInfo), " ")
                sRefInfo = Nothing
                For i = 0 To UBound(aTmp)
                    aTmp(i) = UCase(Left(aTmp(i), 1)) & LCase(Mid(aTmp(i), 2))
                    If InStr(aTmp(i), "-") > 0 Then
                        aTmp(i) = Left(aTmp(i), InStr(aTmp(i), "-")) & UCase(Mid(aTmp(i), InStr(aTmp(i), "-") + 1, 1)) & LCase(Mid(aTmp(i), InStr(aTmp(i), "-") + 2))
                    End If
                    If InStr(aTmp(i), "/") > 0 Then
                        aTmp(i) = Left(aTmp(i), InStr(aTmp(i), "/")) & UCase(Mid(aTmp(i), InStr(aTmp(i), "/") + 1, 1)) & LCase(Mid(aTmp(i), InStr(aTmp(i), "/") + 2))
                    End If
                    sRefInfo = sRefInfo & aTmp(i) & " "
                Next i
                sAMKT = sAMKT & sRefInfo & ";"

                sAMKT = sAMKT & Trim(oPayment.E_Zip) & ";"
                sAMKT = sAMKT & Trim(oPayment.E_City) & ";"
                sAMKT = sAMKT & "B;"
            End If

            ' The payer account is left out when its fifth character is 9. Shorter or cleared
            ' accounts have no fifth character, so they are written as they are.
            If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                sAMKT = sAMKT & Trim(oPayment.E_Account) & ";"
            Else
                sAMKT = sAMKT & ";"
            End If

            ' Only GARRALIX adds these two fields, and the bank reference is the last one, with no
            ' closing semicolon.
            If sSpecial = "GARRALIX" Then
                sAMKT = sAMKT & Trim(oPayment.I_Account) & ";"
                sAMKT = sAMKT & Trim(sBankRef)
            End If
        End If

        Return sAMKT

    End Function


End Module
