' Cleans up and auto-matches incoming Albelio payments in place through four passes over every
' file, batch and payment, each pass finishing before the next begins. The first pass splits a
' postal number and city out of combined fields. The second replaces bracket and symbol characters
' with Norwegian letters and clears lone dashes. The third pads or blanks receiver account
' numbers. The last pass finds invoice descriptions through the profile client that owns each
' receiving account, and marks a payment matched only when exactly one invoice number is found for
' a single-invoice payment.
Option Strict Off
Option Explicit On

Partial Module TreatSpecial

    ''' <summary>
    ''' Returns True whenever it completes. An account missing from the profile raises error 34234
    ''' instead, which stops processing partway through, with the earlier passes already applied.
    ''' </summary>
    Public Function TreatAlbelio(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim bReturnValue As Boolean = True
        ' Holds the description rows from FindDescription and is kept across payments as a cache,
        ' so it is Nothing only until the first lookup.
        Dim aDescArray(,) As String
        Dim i As Integer
        Dim bAccountOK As Boolean
        Dim sAccount As String
        ' Last receiving account whose descriptions are held in aDescArray.
        Dim sOldInAccount As String

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    'Albelio specifies the postal no. on the adress line,
                    ' pluss city
                    If oPayment.E_Zip = "0000" And Not EmptyString(oPayment.E_City) And vbIsNumeric(Left(oPayment.E_City, 4), "") Then
                        ' Example: zip "0000" with city "0150 Oslo" becomes zip "0150" and city
                        ' "Oslo", because Mid from position 5 and Trim drop the separating space.
                        oPayment.E_Zip = Left(oPayment.E_City, 4)
                        oPayment.E_City = Trim(Mid(oPayment.E_City, 5))
                    End If
                    ' Second case: there is no zip at all, but Adr2 begins with four digits. It is
                    ' applied only when City is also empty, so an existing city is not
                    ' overwritten, and Adr2 is cleared because its contents have moved.
                    If oPayment.E_Zip = "" And Not EmptyString(oPayment.E_Adr2) And vbIsNumeric(Left(oPayment.E_Adr2, 4), "") Then
                        If oPayment.E_City = "" Then
                            oPayment.E_Zip = Left(oPayment.E_Adr2, 4)
                            oPayment.E_City = Trim(Mid(oPayment.E_Adr2, 5))
                            oPayment.E_Adr2 = ""
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        'Albelio uses special characters in Freetext
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        For Each oFreeText In oInvoice.Freetexts
                            ' "[" becomes Æ, "]" and "$" become Å, and "\" and "@" become Ø; the
                            ' same mapping is applied below to the name, both address lines and
                            ' the city. The InStr tests only skip the Replace when the character
                            ' is absent, and UCase has no effect on these symbols.
                            If InStr(UCase(oFreeText.Text), "[") > 0 Then oFreeText.Text = Replace(oFreeText.Text, "[", "Æ")
                            If InStr(UCase(oFreeText.Text), "]") > 0 Then oFreeText.Text = Replace(oFreeText.Text, "]", "Å")
                            If InStr(UCase(oFreeText.Text), "\") > 0 Then oFreeText.Text = Replace(oFreeText.Text, "\", "Ø")
                            If InStr(UCase(oFreeText.Text), "@") > 0 Then oFreeText.Text = Replace(oFreeText.Text, "@", "Ø")
                            If InStr(UCase(oFreeText.Text), "$") > 0 Then oFreeText.Text = Replace(oFreeText.Text, "$", "Å")
                        Next oFreeText
                    Next oInvoice
                    If InStr(UCase(oPayment.E_Name), "[") > 0 Then oPayment.E_Name = Replace(oPayment.E_Name, "[", "Æ")
                    If InStr(UCase(oPayment.E_Name), "]") > 0 Then oPayment.E_Name = Replace(oPayment.E_Name, "]", "Å")
                    If InStr(UCase(oPayment.E_Name), "\") > 0 Then oPayment.E_Name = Replace(oPayment.E_Name, "\", "Ø")
                    If InStr(UCase(oPayment.E_Name), "@") > 0 Then oPayment.E_Name = Replace(oPayment.E_Name, "@", "Ø")
                    If InStr(UCase(oPayment.E_Name), "$") > 0 Then oPayment.E_Name = Replace(oPayment.E_Name, "$", "Å")
                    If InStr(UCase(oPayment.E_Adr1), "[") > 0 Then oPayment.E_Adr1 = Replace(oPayment.E_Adr1, "[", "Æ")
                    If InStr(UCase(oPayment.E_Adr1), "]") > 0 Then oPayment.E_Adr1 = Replace(oPayment.E_Adr1, "]", "Å")
                    If InStr(UCase(oPayment.E_Adr1), "\") > 0 Then oPayment.E_Adr1 = Replace(oPayment.E_Adr1, "\", "Ø")
                    If InStr(UCase(oPayment.E_Adr1), "@") > 0 Then oPayment.E_Adr1 = Replace(oPayment.E_Adr1, "@", "Ø")
                    If InStr(UCase(oPayment.E_Adr1), "$") > 0 Then oPayment.E_Adr1 = Replace(oPayment.E_Adr1, "$", "Å")
                    ' A lone dash is treated as no address and cleared, after the character
                    ' replacement.
                    If oPayment.E_Adr1 = "-" Then oPayment.E_Adr1 = ""
                    If InStr(UCase(oPayment.E_Adr2), "[") > 0 Then oPayment.E_Adr2 = Replace(oPayment.E_Adr2, "[", "Æ")
                    If InStr(UCase(oPayment.E_Adr2), "]") > 0 Then oPayment.E_Adr2 = Replace(oPayment.E_Adr2, "]", "Å")
                    If InStr(UCase(oPayment.E_Adr2), "\") > 0 Then oPayment.E_Adr2 = Replace(oPayment.E_Adr2, "\", "Ø")
                    If InStr(UCase(oPayment.E_Adr2), "@") > 0 Then oPayment.E_Adr2 = Replace(oPayment.E_Adr2, "@", "Ø")
                    If InStr(UCase(oPayment.E_Adr2), "$") > 0 Then oPayment.E_Adr2 = Replace(oPayment.E_Adr2, "$", "Å")
                    If oPayment.E_Adr2 = "-" Then oPayment.E_Adr2 = ""
                    If InStr(UCase(oPayment.E_City), "[") > 0 Then oPayment.E_City = Replace(oPayment.E_City, "[", "Æ")
                    If InStr(UCase(oPayment.E_City), "]") > 0 Then oPayment.E_City = Replace(oPayment.E_City, "]", "Å")
                    If InStr(UCase(oPayment.E_City), "\") > 0 Then oPayment.E_City = Replace(oPayment.E_City, "\", "Ø")
                    If InStr(UCase(oPayment.E_City), "@") > 0 Then oPayment.E_City = Replace(oPayment.E_City, "@", "Ø")
                    If InStr(UCase(oPayment.E_City), "$") > 0 Then oPayment.E_City = Replace(oPayment.E_City, "$", "Å")
                    If oPayment.E_City = "-" Then oPayment.E_City = ""
                Next oPayment
            Next oBatch
        Next oBabelFile

        'See that we have maximum 11 digits on E_Account numbers
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If Len(Trim(oPayment.E_Account)) > 0 Then
                        ' Branch order matters: a 10-character account starting with 5 is padded
                        ' to 11 before any other test runs, e.g. "5012345678" becomes
                        ' "05012345678". Such an account is therefore padded even when its fifth
                        ' character is 9.
                        If Len(Trim(oPayment.E_Account)) = 10 And Left(oPayment.E_Account, 1) = "5" Then
                            oPayment.E_Account = "0" & oPayment.E_Account
                        ElseIf Mid(Trim(oPayment.E_Account), 5, 1) = "9" Then
                            ' Any other account whose fifth character, after trimming, is 9 is
                            ' blanked, whatever its length.
                            oPayment.E_Account = ""
                        ElseIf Trim(oPayment.E_Account) = "00000000000" Then
                            oPayment.E_Account = ""
                        ElseIf Len(Trim(oPayment.E_Account)) <> 11 Then
                            ' Anything left that is not exactly 11 characters after trimming is
                            ' blanked, so only 11-character accounts and the padded case survive.
                            oPayment.E_Account = ""
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile


        'Using Albelio Accounting to find description
        'Albelio can set extra description in profile
        sOldInAccount = ""
        ' sOldInAccount and aDescArray carry over across files and batches, so a payment on the
        ' same receiving account as the previous one reuses its descriptions, even in a new file.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Descriptions are looked up for the first payment and when the receiving account changes, so
                    ' following payments on the same account reuse aDescArray. sOldInAccount is
                    ' set only when the account is found in the profile.
                    If oPayment.I_Account <> sOldInAccount Or aDescArray Is Nothing Then
                        ' The profile search runs only for payments with a profile in use, and
                        ' bAccountOK is reset only inside this block.
                        If oPayment.VB_ProfileInUse Then
                            sAccount = oPayment.I_Account
                            bAccountOK = False
                            ' Searches every file setup, client and account in the file's profile
                            ' for an exact string match on I_Account; the Exit For at each level
                            ' stops at the first hit.
                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If sAccount = oaccount.Account Then
                                            sOldInAccount = oPayment.I_Account
                                            bAccountOK = True
                                            Exit For
                                        End If
                                    Next oaccount
                                    ' After these exits, oClient still refers to the matching
                                    ' client, and the FindDescription call below reads its
                                    ' Client_ID and DBProfile_ID.
                                    If bAccountOK Then
                                        Exit For
                                    End If
                                Next oClient
                                If bAccountOK Then
                                    Exit For
                                End If
                            Next oFilesetup

                        End If
                        'Find the description to be used for this payment
                        If bAccountOK Then
                            ' Row 1 of the returned two-dimensional array holds the description
                            ' texts read by the loop below.
                            aDescArray = AutoMatch.FindDescription(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, oClient.DBProfile_ID)
                        Else
                            ' Raising here aborts the whole treatment. The message says the
                            ' account is unknown and tells the user where to register it under the
                            ' client settings.
                            Err.Raise(34234, "TreatAlbelio", "Kontonummer " & sAccount & " er ukjent for PelnoVik." & vbCrLf & "Legg inn kontonummeret under 'Avstemming' - 'Klient'" & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                        End If
                    End If

                    'So far Always first invoice, match on first match
                    i = 0
                    ' Index 0 of the second dimension is skipped. Each non-empty description is
                    ' set on the payment in turn, and MATCH_ExtractInvoiceNo is called, with the
                    ' leading-zero count reset to 0 before each call.
                    For i = 1 To UBound(aDescArray, 2)
                        If Len(aDescArray(1, i)) > 0 Then
                            oPayment.MATCH_NoOfLeadingZeros = 0
                            oPayment.MATCH_InvoiceDescription = aDescArray(1, i)
                            oPayment.MATCH_ExtractInvoiceNo("")
                        End If
                    Next

                    ' Auto-matches only when extraction found exactly one possible invoice and the
                    ' payment carries exactly one invoice. That invoice then gets the extracted
                    ' number as both MATCH_ID and InvoiceNo.
                    If oPayment.MATCH_PossibleNumberOfInvoices = 1 And oPayment.Invoices.Count = 1 Then
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.MATCH_ID = oPayment.MATCH_InvoiceNumber
                            oInvoice.InvoiceNo = oPayment.MATCH_InvoiceNumber
                            oInvoice.MATCH_Matched = True
                        Next oInvoice
                    Else
                        'We found more invoicenumbers in the description
                        ' OR no given invoice number
                        ' if more than one, we must let "reMatch" later, and not processed matching here
                        oPayment.MATCH_Reset()
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' bReturnValue is never changed, so this always returns True.
        Return bReturnValue

    End Function

End Module
