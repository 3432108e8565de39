Option Compare Text
Option Strict Off
Option Explicit On


Partial Module WriteSpecificERP
#Region "Eurosoft"
    ' Made for use in Western Property 7 in Norway from 01.01.2012
    ' Requires "Oppgavebrev fra WP7"
    Private Function WriteEurosoftDetailRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal eTypeofRecords As BabelFiles.TypeofRecords, ByVal sInvoiceCounter As String, ByVal sFreetextFixed As String, ByVal oClient As Client, ByVal sMessageID As String, ByVal oMySelectDAL As DAL) As String
        'Writes transactions to Eurosoft database
        Dim sMySQL As String
        Dim sSelectText As String = ""
        Dim sFreetext As String
        Dim oFreetext As Freetext
        Dim oTempInvoice As Invoice
        Dim bAddToAmount As Boolean
        Dim dGLAmount As Double = 0
        Dim sInvoiceNumber As String
        Dim bAddInvoiceAmountToAmount As Boolean = False
        Dim iSelectRecord As Integer = 0

        ' The VALUES list must follow these 17 columns in order. Each branch below appends exactly
        ' the first nine values, Klient_nr through KONTO_NR, and KID and KONTO_NR are quoted text.
        sMySQL = "INSERT INTO BBSTrans (Klient_nr, Resk_nr, Faktura_nr, Gard_nr, Objekt_nr, "
        sMySQL = sMySQL & "Kontrakt_nr, Kontakt_nr, KID, KONTO_NR, Betalt_belop, Betalt_dato, "
        sMySQL = sMySQL & "Status, BBS_fors_nr, BBS_ref, Feil_kode, Oppdatert_dato, Kommentar) VALUES ("

        'Set BelopBetalt
        dGLAmount = 0
        bAddInvoiceAmountToAmount = False

        'Added 20121204, NOT for Eurosoft. Needs to be
        ' deleted when E7 is up and running
        If oInvoice.MATCH_Matched And Not oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
            If Not EmptyString(oInvoice.MATCH_ClientNo) Then
                sMySQL = sMySQL & EurosoftSQLNumber(oInvoice.MATCH_ClientNo) & ", "
            Else
                ' A missing field raises error 1000 and no row is returned for this invoice. The
                ' same rule applies to every check below.
                Err.Raise(1000, "WriteEurosoftDetailRecord", "No clientnumber stated on a matched invoice.")
            End If

            'XNET 01.11.2012
            If Not EmptyString(xDelim(oInvoice.MyField, "-", 3)) Then
                sMySQL = sMySQL & EurosoftSQLNumber(xDelim(oInvoice.MyField, "-", 3)) & ", "
            Else
                Err.Raise(1000, "WriteEurosoftDetailRecord", "No Resk.nr number stated on a matched invoice.")
            End If
            '
            If Not EmptyString(oInvoice.InvoiceNo) Then
                sMySQL = sMySQL & EurosoftSQLNumber(oInvoice.InvoiceNo) & ", "
            Else
                Err.Raise(1000, "WriteEurosoftDetailRecord", "No invoicenumber stated on a matched invoice.")
            End If
            'XNET 01.11.2012
            If Not EmptyString(xDelim(oInvoice.MyField, "-", 1)) Then
                sMySQL = sMySQL & EurosoftSQLNumber(xDelim(oInvoice.MyField, "-", 1)) & ", "
            Else
                Err.Raise(1000, "WriteEurosoftDetailRecord", "No gard number stated on a matched invoice.")
            End If
            If Not EmptyString(xDelim(oInvoice.MyField, "-", 2)) Then
                sMySQL = sMySQL & EurosoftSQLNumber(xDelim(oInvoice.MyField, "-", 2)) & ", "
            Else
                Err.Raise(1000, "WriteEurosoftDetailRecord", "No objekt number stated on a matched invoice.")
            End If

            'XNET 01.11.2012
            If Not EmptyString(xDelim(oInvoice.MyField, "-", 5)) Then
                sMySQL = sMySQL & EurosoftSQLNumber(xDelim(oInvoice.MyField, "-", 5)) & ", "
            Else
                Err.Raise(1000, "WriteEurosoftDetailRecord", "No Kontrakt.nr number stated on a matched invoice.")
            End If
            If Not EmptyString(oInvoice.CustomerNo) Then
                ' This string ends with an opening quote for KID, and the KID branch closes it
                ' with "', ".
                sMySQL = sMySQL & EurosoftSQLNumber(oInvoice.CustomerNo) & ", '"
            Else
                Err.Raise(1000, "WriteEurosoftDetailRecord", "No kontakt number stated on a matched invoice.")
            End If
            'NEWRULE - 12.12.2013 Changes in use of KID.
            'If the beneficicary has defined a fixed OCR number, we will use this in the KID
            'field (Meldingstekst in BBSTrans). If not, we will use the External_ID (Endtoend).
            If IsOCR(oPayment.PayCode) Then
                If Not EmptyString(xDelim(oInvoice.MyField, "-", 4)) Then
                    sMySQL = sMySQL & EurosoftSQLText(Trim(xDelim(oInvoice.MyField, "-", 4))) & "', "
                Else
                    sMySQL = sMySQL & EurosoftSQLText(oInvoice.Unique_Id) & "', "
                End If
            Else
                sMySQL = sMySQL & EurosoftSQLText(Trim(xDelim(oInvoice.MyField, "-", 4))) & "', "
            End If

            'Denne kan benyttes for AR nummer (sendes i datafeltet aar/nr på egne betalingsordre for delbetalinger)
            sMySQL = sMySQL & "'', "

            ' When the payment is marked "GL", final GL-matched lines with the same InvoiceNo are
            ' summed here and added to this invoice's amount further down.
            If oPayment.ExtraD1 = "GL" Then
                sInvoiceNumber = oInvoice.InvoiceNo
                bAddToAmount = False
                For Each oTempInvoice In oPayment.Invoices
                    If oTempInvoice.MATCH_Final Then
                        If oTempInvoice.MATCH_Matched Then
                            If oTempInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                If oInvoice.InvoiceNo = oTempInvoice.InvoiceNo Then
                                    dGLAmount = dGLAmount + oTempInvoice.MON_InvoiceAmount
                                End If
                            End If
                        End If
                    End If
                Next oTempInvoice
            End If

        ElseIf oInvoice.MATCH_Matched And oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then

            'Find the invoice to be added:
            sInvoiceNumber = oInvoice.InvoiceNo
            bAddToAmount = False
            ' A GL posting is tied to a final invoice that was matched on invoice number. It must
            ' be the one with the same InvoiceNo, or the first such invoice when this posting has
            ' no invoice number.
            For Each oTempInvoice In oPayment.Invoices
                If oTempInvoice.MATCH_Final Then
                    If oTempInvoice.MATCH_Matched Then
                        If oTempInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                            If EmptyString(sInvoiceNumber) Then
                                bAddToAmount = True
                                Exit For
                            Else
                                If sInvoiceNumber = oTempInvoice.InvoiceNo Then
                                    bAddToAmount = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next oTempInvoice
            ' oTempInvoice still points at the invoice found by the loop only because the loop
            ' left by Exit For; every value in this block comes from that invoice, except
            ' KONTO_NR, which uses oInvoice.MATCH_ID.
            If bAddToAmount Then
                If Not EmptyString(oTempInvoice.MATCH_ClientNo) Then
                    sMySQL = sMySQL & EurosoftSQLNumber(oTempInvoice.MATCH_ClientNo) & ", "
                Else
                    Err.Raise(1000, "WriteEurosoftDetailRecord", "No clientnumber stated on a matched invoice.")
                End If
                If Not EmptyString(xDelim(oTempInvoice.MyField, "-", 3)) Then
                    sMySQL = sMySQL & EurosoftSQLNumber(xDelim(oTempInvoice.MyField, "-", 3)) & ", "
                Else
                    Err.Raise(1000, "WriteEurosoftDetailRecord", "No AR number stated on a matched invoice.")
                End If
                If Not EmptyString(oTempInvoice.InvoiceNo) Then
                    sMySQL = sMySQL & EurosoftSQLNumber(oTempInvoice.InvoiceNo) & ", "
                Else
                    Err.Raise(1000, "WriteEurosoftDetailRecord", "No invoicenumber stated on a matched invoice.")
                End If
                If Not EmptyString(xDelim(oTempInvoice.MyField, "-", 1)) Then
                    sMySQL = sMySQL & EurosoftSQLNumber(xDelim(oTempInvoice.MyField, "-", 1)) & ", "
                Else
                    Err.Raise(1000, "WriteEurosoftDetailRecord", "No gard number stated on a matched invoice.")
                End If
                If Not EmptyString(xDelim(oTempInvoice.MyField, "-", 2)) Then
                    sMySQL = sMySQL & EurosoftSQLNumber(xDelim(oTempInvoice.MyField, "-", 2)) & ", "
                Else
                    Err.Raise(1000, "WriteEurosoftDetailRecord", "No objekt number stated on a matched invoice.")
                End If
                If Not EmptyString(xDelim(oTempInvoice.MyField, "-", 5)) Then
                    sMySQL = sMySQL & EurosoftSQLNumber(xDelim(oTempInvoice.MyField, "-", 5)) & ", "
                Else
                    Err.Raise(1000, "WriteEurosoftDetailRecord", "No AR number stated on a matched invoice.")
                End If
                If Not EmptyString(oTempInvoice.CustomerNo) Then
                    sMySQL = sMySQL & EurosoftSQLNumber(oTempInvoice.CustomerNo) & ", '"
                Else
                    Err.Raise(1000, "WriteEurosoftDetailRecord", "No kontakt number stated on a matched invoice.")
                End If
                'NEWRULE - 19.06.2014 Changes in use of KID.
                'If the beneficicary has defined a fixed OCR number, we will use this in the KID
                'field (Meldingstekst in BBSTrans). If not, we will use the External_ID (Endtoend).
                If IsOCR(oPayment.PayCode) Then
                    If Not EmptyString(xDelim(oTempInvoice.MyField, "-", 4)) Then
                        sMySQL = sMySQL & EurosoftSQLText(Trim(xDelim(oTempInvoice.MyField, "-", 4))) & "', "
                    Else
                        sMySQL = sMySQL & EurosoftSQLText(oTempInvoice.Unique_Id) & "', "
                    End If
                Else
                    sMySQL = sMySQL & EurosoftSQLText(Trim(xDelim(oTempInvoice.MyField, "-", 4))) & "', "
                End If

                'Denne kan benyttes for AR nummer (sendes i datafeltet aar/nr på egne betalingsordre for delbetalinger)
                sMySQL = sMySQL & "'" & EurosoftSQLText(oInvoice.MATCH_ID) & " ', "
                bAddInvoiceAmountToAmount = True

            Else
                'Give warning
                Err.Raise(1000, "WriteEurosoftDetailRecord", "PelnoVik can't find which invoice to connect the GL-posting to." & vbCrLf & "Please enter manual matching and repost the payment.")
            End If

        ElseIf eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then

            ' Get the remaning values to the invoice needed, by reading:
            ' 1. Unique_ID: from the ERP-system
            ' Unique_ID contains info about amount, date and KID, or only 15 digits if KID only has 6 digits (excl. checkdigit)
            ' KID of numbers from ERP-INPAY, has been put in the field like this in ERP-INPAY
            ' CustomerNo + InvoiceNo + developerNo + KID + kontonr + tegnkodetransaksjon + datoregnr(2pos) + TransnrBeleggsentral
            ' Kunnr    + VerID     + delNr + Cust_Id (ARNumber + checkdigit)
            '
            ' Unique ID from Babelfile (Norwegian giro) contains info about amount, date and KID
            ' kid is CustomerNo(6 pos) + Invoice(6 pos) + Delnumber(1 pos) + KIDnr (6 pos) + KID check digit
            ' So we can find CustomerNo from position no 7 and 6 digits long (Kunnr without leading 0)
            ' Invoice from position no 13 and 8 digits long (VerID without leading 0)
            ' AR-nr from position no 1 and 6 digits long (ArNr not stored in BB-database, but present in ERP-database

            Dim bInvoiceFound As Boolean
            Dim sCustomerNo As String
            Dim sContactNo As String
            Dim sArNo As String
            Dim sTmp As String

            bInvoiceFound = False

            'ARNO 6+1 (Datafeltet aar/nr på vanlige betalingsordre, FORTKORTES fra 7 pos. v/ supplerende utskriftsaar til 6 pos hvis kun vanlig betalingsordre)
            'KONTAKT_NR 6
            'VERID 8
            sCustomerNo = Mid$(oInvoice.Unique_Id, 7, 6)
            sCustomerNo = RemoveLeadingCharacters(sCustomerNo, "0")

            sContactNo = Mid$(oInvoice.Unique_Id, 13, 8)
            sContactNo = RemoveLeadingCharacters(sContactNo, "0")

            sArNo = Mid$(oInvoice.Unique_Id, 1, 6)
            sArNo = RemoveLeadingCharacters(sArNo, "0")

            ' Only digits may be placed in the query
            If sCustomerNo Like "*[!0-9]*" Or sContactNo Like "*[!0-9]*" Then
                Err.Raise(1000, "WriteEurosoftDetailRecord", "Invalid characters in KID.")
            End If

            ' sCustomerNo is matched against Kontrakt_Nr and sContactNo against Faktura_nr. In the
            ' insert they fill Kontrakt_nr and Faktura_nr, and sArNo fills Kontakt_nr.
            sTmp = "SELECT Klient_nr, Gard_Nr, Objekt_Nr, Resk_Nr FROM TRANS WHERE Kontrakt_Nr = " _
                & sCustomerNo & " AND Faktura_nr = " & sContactNo _
                & " AND Type = 'F' AND Status <> 'M'"

            oMySelectDAL.SQL = sTmp
            bInvoiceFound = False
            If oMySelectDAL.Reader_Execute() Then
                iSelectRecord = 0
                ' A second row makes the count 2 and stops reading, so the row values are not used
                ' further down.
                Do While oMySelectDAL.Reader_ReadRecord()
                    iSelectRecord = iSelectRecord + 1
                    If iSelectRecord > 1 Then
                        ' Expect only one record to be found, if more, issue an error
                        ' by setting sselect to "", which will trigger an error further
                        ' down.
                        sSelectText = ""
                        bInvoiceFound = False
                        Exit Do
                    End If
                    bInvoiceFound = True
                    ' Cleared for each row so that only the values from the single matching row
                    ' remain.
                    sSelectText = ""
                    If Not EmptyString(oClient.ClientNo) Then
                        sSelectText = sSelectText & EurosoftSQLNumber(oClient.ClientNo) & ", "
                    Else
                        Err.Raise(1000, "WriteEurosoftDetailRecord", "No clientnumber stated on a matched invoice.")
                    End If
                    sSelectText = sSelectText & oMySelectDAL.Reader_GetString("Resk_Nr") & ", "

                    If Not EmptyString(sContactNo) Then
                        sSelectText = sSelectText & sContactNo & ", "
                    Else
                        Err.Raise(1000, "WriteEurosoftDetailRecord", "No invoicenumber stated on a matched invoice.")
                    End If
                    If Not EmptyString(oMySelectDAL.Reader_GetString("Gard_Nr")) Then
                        sSelectText = sSelectText & oMySelectDAL.Reader_GetString("Gard_Nr") & ", "
                    Else
                        Err.Raise(1000, "WriteEurosoftDetailRecord", "No gard number stated on a matched invoice.")
                    End If
                    If Not EmptyString(oMySelectDAL.Reader_GetString("Objekt_nr")) Then
                        sSelectText = sSelectText & oMySelectDAL.Reader_GetString("Objekt_nr") & ", "
                    Else
                        Err.Raise(1000, "WriteEurosoftDetailRecord", "No objekt number stated on a matched invoice.")
                    End If
                    If Not EmptyString(sCustomerNo) Then
                        sSelectText = sSelectText & sCustomerNo & ", "
                    Else
                        Err.Raise(1000, "WriteEurosoftDetailRecord", "No AR number stated on a matched invoice.")
                    End If
                    If Not EmptyString(sArNo) Then
                        sSelectText = sSelectText & EurosoftSQLNumber(sArNo) & ", '"
                    Else
                        Err.Raise(1000, "WriteEurosoftDetailRecord", "No kontakt number stated on a matched invoice.")
                    End If
                    If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
                        sSelectText = sSelectText & EurosoftSQLText(oInvoice.Unique_Id) & "', "
                    Else
                        sSelectText = sSelectText & EurosoftSQLText(Trim$(xDelim(oInvoice.MyField, "-", 4))) & "', "
                    End If

                    'Denne kan benyttes for AR nummer (sendes i datafeltet aar/nr på egne betalingsordre for delbetalinger)
                    sSelectText = sSelectText & "'', "
                Loop
            Else
                ' A failed query stops the record with the data layer's error message.
                Throw New System.Exception(LRSCommon(45002) & oMySelectDAL.ErrorMessage)
            End If

            ' Values from TRANS are used only when exactly one row matched. Zero rows and several
            ' rows are handled the same way.
            If Not IsEqualAmount(iSelectRecord, 1) Then
                ' add empty values when not exactly one record is found
                sMySQL = sMySQL & "NULL, "     ' Klient_nr
                sMySQL = sMySQL & "NULL, "     ' Resk_nr
                sMySQL = sMySQL & "NULL, "     ' Faktura_nr
                sMySQL = sMySQL & "NULL, "     ' Gard_nr
                sMySQL = sMySQL & "NULL, "     ' Objekt_nr
                sMySQL = sMySQL & "NULL, "     ' Kontrakt_nr
                sMySQL = sMySQL & "NULL, "     ' Kontakt_NR
                sMySQL = sMySQL & "'" & EurosoftSQLText(oInvoice.Unique_Id) & "', " ' KID
                sMySQL = sMySQL & "'', "    ' KONTO_NR
            Else
                sMySQL = sMySQL & sSelectText
            End If

        Else
            'Never happens.
            sMySQL = sMySQL & EurosoftSQLNumber(CStr(Trim$(oClient.ClientNo))) & ", "     'Klient_nr
            sMySQL = sMySQL & EurosoftSQLNumber(CStr(Trim$(oInvoice.MATCH_ID))) & ", "    'Resk_nr
            sMySQL = sMySQL & "0, "    'Faktura_nr
            sMySQL = sMySQL & "0, "    'Gard_nr
            sMySQL = sMySQL & "0, "    'Objekt_nr
            sMySQL = sMySQL & "0, "    'Kontrakt_nr
            sMySQL = sMySQL & "0, "    'Kontakt_nr
            sMySQL = sMySQL & "'', "    'KID
            sMySQL = sMySQL & "'', "    'KON_Nr
        End If

        ' The amount is the sum of the GL lines collected above plus this invoice's amount. For
        ' example, an invoice of 1000 with GL lines of 200 and 50 on the same number gives 1250.
        dGLAmount = dGLAmount + oInvoice.MON_InvoiceAmount
        ' A GL posting linked to an invoice is written with its sign reversed, so 150.00 is stored
        ' as -150.00.
        If bAddInvoiceAmountToAmount Then
            dGLAmount = dGLAmount * -1 'Always counteract
        End If

        ' The amount is written with "." as the decimal separator, as the SQL literal needs.
        sMySQL = sMySQL & ConvertFromAmountToString(dGLAmount, , ".") & ", "

        ' DATE_Value is read as an eight-character yyyyMMdd value and written as yyyy-MM-dd. The
        ' closing "', '" ends the date and opens the Status text.
        sMySQL = sMySQL & "'" & EurosoftSQLText(Left$(oPayment.DATE_Value, 4) & "-" & Mid(oPayment.DATE_Value, 5, 2) & "-" & Right(oPayment.DATE_Value, 2)) & "', '"

        ' This closes Status, so it is always written as an empty string.
        sMySQL = sMySQL & "', "

        ' The incoming value is always replaced by "0" for BBS_fors_nr and BBS_ref. The parameter
        ' is ByVal, so the caller's value is not changed.
        sMessageID = "0"
        'MessageID
        sMySQL = sMySQL & sMessageID & ", "
        'MONode
        sMySQL = sMySQL & sMessageID & ", '"

        ' Feil_kode stays empty for matched invoices and is set to 1 for unmatched ones.
        If oInvoice.MATCH_Matched Then
            sMySQL = sMySQL & "', "
        Else
            'Set status to UM
            sMySQL = sMySQL & "1', "
        End If

        ' The three listed profile names get a plain quoted date. All other profiles get the date
        ' wrapped in CONVERT(..., SQL_DATE).
        If oPayment.VB_Profile.CompanyName = "Example Property Ltd" Or oPayment.VB_Profile.CompanyName = "Sample Estates" Or oPayment.VB_Profile.CompanyName = "Demo Rentals Ltd" Then
            sMySQL = sMySQL & "'" & Format$(Now(), "yyyy") & "-" & Format$(Now(), "MM") & "-" & Format$(Now(), "dd") & "', "
        Else
            sMySQL = sMySQL & "CONVERT( '" & Format$(Now(), "yyyy-MM-dd") & "', SQL_DATE), "
        End If

        sFreetext = Nothing
        ' Freetexts with qualifier 4 are joined with no separator between them.
        For Each oFreetext In oInvoice.Freetexts
            If oFreetext.Qualifier = 4 Then
                sFreetext = sFreetext & ReplaceIllegalCharactersInString((Trim(oFreetext.Text)))
            End If
        Next oFreetext
        sFreetextFixed = ReplaceIllegalCharactersInString(sFreetextFixed)
        ' Kommentar is freetext-name-fixed text, cut to 30 characters. For example, "Rent", "AB"
        ' and "X" give "Rent-AB-X". Empty parts are left out only in the order tested here.
        If Not EmptyString(sFreetext) Then
            sMySQL = sMySQL & "'" & Left$(sFreetext & "-" & ReplaceIllegalCharactersInString((Trim(oPayment.E_Name))) & "-" & sFreetextFixed, 30) & "')"
        ElseIf EmptyString(oPayment.E_Name) Then
            sMySQL = sMySQL & "'" & Left$(sFreetextFixed, 30) & "')"
        Else
            sMySQL = sMySQL & "'" & Left$(ReplaceIllegalCharactersInString((Trim(oPayment.E_Name))) & "-" & sFreetextFixed, 30) & "')"
        End If

        WriteEurosoftDetailRecord = sMySQL

    End Function

    ''' <summary>
    ''' The value is trimmed only for the check and returned untrimmed. An empty string passes the
    ''' check, and a failure reports the writer's name as its source.
    ''' </summary>
    Private Function EurosoftSQLNumber(ByVal sValue As String) As String
        ' Only digits may be placed unquoted in the statement
        If Trim$(sValue) Like "*[!0-9]*" Then
            Err.Raise(1000, "WriteEurosoftDetailRecord", "Invalid characters in number: " & sValue)
        End If
        Return sValue
    End Function

    ''' <summary>
    ''' Doubling single quotes keeps the text inside its SQL quotes. Nothing is returned unchanged.
    ''' </summary>
    Private Function EurosoftSQLText(ByVal sValue As String) As String
        If sValue Is Nothing Then
            Return sValue
        End If
        Return sValue.Replace("'", "''")
    End Function

#End Region

End Module
