' Post-processing routines that rewrite an imported payment collection in place, each walking
' every BabelFile, Batch and Payment in it. TreatMisalio gives refund payments a payee address and
' invoice message lines. In its MISALIO modes it takes the address from an ERP database, using a
' SQL template read from the ERP profile and one connection opened once and reused for every
' payment. TreatQuamenix_SG collapses each payment's invoices into one, whose amount must equal
' the payment amount. TreatDallavikRetur sets statuses to 02, rebuilds the totals of DKK payments
' and then removes every non-DKK payment.
Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module TreatSpecial
    '------------------------------------------------------------------------------------------------
    Public Function TreatMisalio(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef sText As String, ByRef sSpecial As String, ByVal bLog As Boolean, ByVal oBabelLog As vbLog.vbLogging) As Boolean
        ' Fills in the payee address and invoice free text for each payment whose PayCode is not
        ' 160, then marks it PayType D, PayCode 150. With sSpecial MISALIO or MISALIOTELEPAY, one
        ' DAL connection is opened before the loops, used for each payment's lookup, and closed
        ' after the Try or in the Catch. Other values of sSpecial skip the database. cnMisalio
        ' starts as Nothing so both close blocks can tell whether a connection was made. Any
        ' failure is rethrown with the function name prepended.
        Dim cnMisalio As DAL = Nothing
        Dim sSQLERP As String = ""
        Dim iCompany_ID As Integer
        Dim sSQLBetingelse As String
        Dim aQueryArray(,,) As String
        ' Profile rows returned by GetERPDBInfo; element (0, 0, 1) holds the SQL template used for
        ' the address lookup.
        Dim aAccountArray(,,) As String
        Dim sString As String
        Dim oFreeText As valdeNia.Freetext
        Dim sRefOwn As String
        Dim sInvoiceNo As String
        Dim sOldRefOwn As String
        Dim sOldInvoiceNo As String
        Dim sSearchText As String
        Dim sReplaceText As String
        Dim sLopenummer As String
        'XNET 219030 12.07.2019 - Tirsdag ettermiddag
        Dim sRAW_Address1 As String = ""
        Dim sRAW_Address2 As String = ""
        Dim sRAW_Postalcode As String = ""
        Dim sRAW_Poststed As String = ""
        'XNET 30.09.2019
        Dim sGatenavn As String = ""
        Dim sHusnr As String = ""
        Dim sOppgang As String = ""
        Dim sEtasje As String = ""
        Dim sLeilighet As String = ""
        ' Number of rows taken from the current result, 0 or 1; the value 1 selects the database
        ' address branch.
        Dim iCounter As Integer = 0

        Dim nCompanyNo As Short

        Try

            ' Only the first BabelFile's batch count is checked. If it has no batches, no file is
            ' touched, no connection is opened and the function still returns True.
            If oBabelFiles.Item(1).Batches.Count > 0 Then
                If bLog Then
                    oBabelLog.Heading = "PelnoVik Misalio info: "
                    oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Etter oBabelFiles(1).Batches.count", 8)
                End If

                ' The fallback message for invoices when the lookup finds no row; an empty value
                ' gets the default Norwegian text.
                If vb_Utils.EmptyString(sText) Then
                    sText = "Utbetaling av tilgodehavende."
                Else
                    sText = Trim$(sText)
                End If
                iCompany_ID = 1

                ' The connection is opened only for these two modes. The same test guards the
                ' lookup inside the loop, and sSpecial is not changed in between, so cnMisalio is
                ' never used while Nothing.
                If sSpecial = "MISALIO" Or sSpecial = "MISALIOTELEPAY" Then

                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Misalio info: "
                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Special= " & sSpecial & "Før connection", 8)
                    End If

                    ' 1. Start databaseobjektet
                    cnMisalio = New DAL

                    ' 2012.04.23
                    cnMisalio.TypeOfDB = DAL.DatabaseType.ERPDB
                    cnMisalio.TypeOfMatching = DAL.MatchingType.Automatic


                    cnMisalio.TypeOfDB = DAL.DatabaseType.ERPDB
                    cnMisalio.CreateArrayForReturnvalues(aQueryArray)
                    cnMisalio.Company_ID = iCompany_ID
                    ' The DB profile comes from the global oClient; together with company 1 it
                    ' picks the connection and the SQL used below.
                    cnMisalio.DBProfile_ID = oClient.DBProfile_ID

                    ' Henter 1 en gang per firma
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Misalio info: "
                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Hentet data fra aQueryarray", 8)
                    End If

                    ' A failed connection throws the DAL's error text, which the Catch then wraps
                    ' with the function name.
                    If Not cnMisalio.ConnectToDB() Then
                        Throw New System.Exception(cnMisalio.ErrorMessage)
                    End If

                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Misalio info: "
                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Etter cnConnection.Open", 8)
                    End If
                    ' Company number and ID are both fixed at 1, so the ERP profile for company 1
                    ' supplies the SQL template.
                    nCompanyNo = 1

                    ' New 14.12.2016
                    aAccountArray = bb_utils.GetERPDBInfo(iCompany_ID, nCompanyNo, -1)

                    ' Defined in table ERPDBProfile
                    sSQLERP = aAccountArray(0, 0, 1)

                End If

                ' Every file in the collection is processed, although only the first was checked
                ' for batches.
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        ' XNET - 09.03.2012 - Added for the use of ConvertFileOnLoad
                        If bLog Then
                            oBabelLog.Heading = "PelnoVik Misalio info: "
                            oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Før utenhenting av operator fra Custom2Value", 8)
                        End If
                        ' Each batch gets the operator from the profile's Custom2Value, whether or
                        ' not any of its payments change.
                        oBatch.OperatorID = Trim$(oBabelFile.VB_Profile.Custom2Value)

                        For Each oPayment In oBatch.Payments
                            ' Payments already carrying PayCode 160 are left completely unchanged.
                            If oPayment.PayCode <> "160" Then

                                If bLog Then
                                    oBabelLog.Heading = "PelnoVik Misalio info: "
                                    oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Henter ud sRefOwn, sInvoiceNo, etc", 8)
                                End If
                                ' REF_Own is split as "<ref> <customer><three-character running
                                ' number>". Example: " 12345X 678901001 " trims to "12345X
                                ' 678901001", giving sOldRefOwn 12345X, sLopenummer 001 and
                                ' sOldInvoiceNo 678901. REF_Own must contain a space: otherwise
                                ' InStr returns 0, Left$ gets length -1 and throws, and the Catch
                                ' ends the whole run.
                                sRefOwn = Trim$(oPayment.REF_Own)
                                sOldRefOwn = Left$(sRefOwn, InStr(sRefOwn, " ") - 1)

                                sLopenummer = Right$(sRefOwn, 3)
                                sRefOwn = Left$(sRefOwn, Len(sRefOwn) - 3)
                                ' Works on the string with the last three characters already cut
                                ' off, so the running number is not part of the customer number.
                                sOldInvoiceNo = Mid$(sRefOwn, (InStr(sRefOwn, " ") + 1))
                                If sSpecial = "MISALIO" Or sSpecial = "MISALIOTELEPAY" Then
                                    ' New 09.09.2016
                                    ' Changed SQL for TELEPAY, more fields is necessary

                                    sSQLBetingelse = Replace(sSQLERP, "BB_Customer", Replace(sOldInvoiceNo, "'", "''"))
                                    sSQLBetingelse = Replace(sSQLBetingelse, "BB_Lopenummer", Replace(sLopenummer, "'", "''"))

                                    If bLog Then
                                        oBabelLog.Heading = "PelnoVik Misalio info: "
                                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Før uthenting av data fra database", 8)
                                    End If

                                    ' The template's BB_Customer and BB_Lopenummer placeholders
                                    ' are replaced by the customer and running numbers. Single
                                    ' quotes are doubled first, the SQL escaping for text inside
                                    ' quotes.
                                    cnMisalio.SQL = sSQLBetingelse


                                    ' A query that fails to execute throws message 45002 plus the
                                    ' DAL error. A query that runs but finds nothing goes to the
                                    ' name-only fallback below.
                                    If cnMisalio.Reader_Execute Then
                                        If cnMisalio.Reader_HasRows Then
                                            ' found one or more records with invoicedata
                                            sRAW_Address1 = ""
                                            sRAW_Address2 = ""
                                            sRAW_Postalcode = ""
                                            sRAW_Poststed = ""
                                            'counts number of times loop reads
                                            iCounter = 0

                                            While cnMisalio.Reader_ReadRecord

                                                'counts number of records found in the database and takes
                                                'only the first record, corresponding to the first line on balance report
                                                ' With two or more rows iCounter stays at 1, so the
                                                ' address branch below uses the first row.
                                                If iCounter >= 1 Then
                                                    Exit While
                                                End If
                                                iCounter = iCounter + 1
                                                ' The template's result must supply the columns
                                                ' adresse_1, adresse_2, postnr, poststed, gatenavn,
                                                ' husnr, oppgang, etasje and leilighet.
                                                sRAW_Address1 = cnMisalio.Reader_GetString("adresse_1", True)
                                                sRAW_Address2 = cnMisalio.Reader_GetString("adresse_2", True)
                                                sRAW_Postalcode = cnMisalio.Reader_GetString("postnr", True)
                                                sRAW_Poststed = cnMisalio.Reader_GetString("poststed", True)
                                                sGatenavn = cnMisalio.Reader_GetString("gatenavn", True)
                                                sHusnr = cnMisalio.Reader_GetString("husnr", True)
                                                sOppgang = cnMisalio.Reader_GetString("oppgang", True)
                                                sEtasje = cnMisalio.Reader_GetString("etasje", True)
                                                sLeilighet = cnMisalio.Reader_GetString("leilighet", True)
                                            End While
                                        Else
                                            ' no record
                                            iCounter = 0
                                        End If
                                        ' iCounter is 1 only when a row was read. Otherwise the
                                        ' payee gets the payee name as address, zip 0000, city NN
                                        ' and the sText message.
                                        If iCounter = 1 Then
                                            If bLog Then
                                                oBabelLog.Heading = "PelnoVik Misalio info: "
                                                oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Finner en record. Kundenr. " & sOldInvoiceNo & " " & cnMisalio.Reader_GetString("adresse_1", True), 8)
                                            End If

                                            ' The postal address comes from the adresse, postnr
                                            ' and poststed columns. The installation address in
                                            ' the message is built separately from the street-part
                                            ' columns.
                                            oPayment.E_Adr1 = sRAW_Address1
                                            oPayment.E_Adr2 = sRAW_Address2
                                            oPayment.E_Zip = sRAW_Postalcode
                                            oPayment.E_City = sRAW_Poststed
                                            If bLog Then
                                                oBabelLog.Heading = "PelnoVik Misalio info: "
                                                oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Lager meldingstekst", 8)
                                            End If

                                            For Each oInvoice In oPayment.Invoices
                                                ' Invoices that already have free text are left as
                                                ' they are, so existing messages are neither
                                                ' overwritten nor duplicated.
                                                If oInvoice.Freetexts.Count = 0 Then
                                                    oFreeText = oInvoice.Freetexts.Add
                                                    oFreeText.Text = "TILGODEBELØP AVREGNING"

                                                    oFreeText = oInvoice.Freetexts.Add
                                                    oFreeText.Text = "Kundenr: " & sOldInvoiceNo & " " & sLopenummer

                                                    oFreeText = oInvoice.Freetexts.Add
                                                    ' Drops the last character of the reference taken
                                                    ' before the space: 12345X becomes 12345.
                                                    oFreeText.Text = "Fakturanr: " & Left$(sOldRefOwn, Len(sOldRefOwn) - 1)

                                                    oFreeText = oInvoice.Freetexts.Add
                                                    oFreeText.Text = "ANLEGGSADRESSE:"

                                                    ' This fifth line starts empty and grows piece by
                                                    ' piece; a row with every street part empty leaves
                                                    ' it blank. Example: gatenavn Storgata, husnr 012,
                                                    ' oppgang A, etasje 03, leilighet 0101 give
                                                    ' "Storgata 12 A, 3.etg leil 101".
                                                    oFreeText = oInvoice.Freetexts.Add
                                                    If bLog Then
                                                        oBabelLog.Heading = "PelnoVik Misalio info: "
                                                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Henter ut rs!gatenavn", 8)
                                                    End If
                                                    If sGatenavn <> "" Then
                                                        If bLog Then
                                                            oBabelLog.Heading = "PelnoVik Misalio info: "
                                                            oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Legger inn rs!gatenavn", 8)
                                                        End If
                                                        ' The street name is cut to 20 characters before it
                                                        ' is trimmed.
                                                        oFreeText.Text = oFreeText.Text & Trim(Left$(sGatenavn, 20))
                                                    End If

                                                    If bLog Then
                                                        oBabelLog.Heading = "PelnoVik Misalio info: "
                                                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Henter ut rs!husnr", 8)
                                                    End If
                                                    If sHusnr <> "" Then
                                                        If bLog Then
                                                            oBabelLog.Heading = "PelnoVik Misalio info: "
                                                            oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Legger inn rs!husnr", 8)
                                                        End If
                                                        ' Leading zeros are removed one at a time. A value
                                                        ' made only of zeros becomes empty, yet its
                                                        ' separating space is still appended.
                                                        While Left$(sHusnr, 1) = "0"
                                                            sHusnr = Mid(sHusnr, 2)
                                                        End While
                                                        oFreeText.Text = oFreeText.Text & " " & sHusnr
                                                    End If

                                                    If bLog Then
                                                        oBabelLog.Heading = "PelnoVik Misalio info: "
                                                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Henter ut rs!oppgang", 8)
                                                    End If
                                                    If sOppgang <> "" Then
                                                        If bLog Then
                                                            oBabelLog.Heading = "PelnoVik Misalio info: "
                                                            oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Legger inn rs!oppgang", 8)
                                                        End If
                                                        While Left$(sOppgang, 1) = "0"
                                                            sOppgang = Mid(sOppgang, 2)
                                                        End While
                                                        oFreeText.Text = oFreeText.Text & " " & sOppgang
                                                    End If

                                                    If bLog Then
                                                        oBabelLog.Heading = "PelnoVik Misalio info: "
                                                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Henter ut rs!etasje", 8)
                                                    End If
                                                    ' Floor and apartment are stripped of leading zeros
                                                    ' the same way and written as ", N.etg" and " leil
                                                    ' N".
                                                    If sEtasje <> "" Then
                                                        While Left$(sEtasje, 1) = "0"
                                                            sEtasje = Mid(sEtasje, 2)
                                                        End While
                                                        oFreeText.Text = oFreeText.Text & ", " & sEtasje & ".etg"
                                                    End If

                                                    If bLog Then
                                                        oBabelLog.Heading = "PelnoVik Misalio info: "
                                                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Henter ut rs!leilighet", 8)
                                                    End If
                                                    If sLeilighet <> "" Then
                                                        While Left$(sLeilighet, 1) = "0"
                                                            sLeilighet = Mid(sLeilighet, 2)
                                                        End While
                                                        oFreeText.Text = oFreeText.Text & " leil " & sLeilighet
                                                    End If
                                                End If
                                            Next oInvoice

                                        Else
                                            ' Fallback address: the payee name moves into Adr1,
                                            ' with fixed zip 0000 and city NN. E_Adr2 keeps
                                            ' whatever it held.
                                            oPayment.E_Adr1 = oPayment.E_Name
                                            oPayment.E_Zip = "0000"
                                            oPayment.E_City = "NN"
                                            ' Only this no-row case uses sText as the invoice
                                            ' message.
                                            For Each oInvoice In oPayment.Invoices
                                                If oInvoice.Freetexts.Count = 0 Then
                                                    oFreeText = oInvoice.Freetexts.Add
                                                    oFreeText.Text = Trim$(sText)
                                                End If
                                            Next oInvoice
                                        End If


                                    Else
                                        ' Feil i select
                                        Throw New System.Exception(vb_Utils.LRSCommon(45002) & cnMisalio.ErrorMessage)
                                    End If


                                Else
                                    ' Here we can simply insert the fields without the database
                                    ' Changed 06.04.2016
                                    If bLog Then
                                        oBabelLog.Heading = "PelnoVik Misalio info: "
                                        oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: Setter inn verdier for adresser, meldinger, etc (uten databaseoppslag).", 8)
                                    End If

                                    ' This branch never opens the database, so cnMisalio stays
                                    ' Nothing and no installation address line is written.
                                    oPayment.E_Adr1 = oPayment.E_Name
                                    oPayment.E_Zip = "0000"
                                    oPayment.E_City = "NN"

                                    ' Without a lookup, the message has the first three lines of
                                    ' the database case, but no address lines and no sText.
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.Freetexts.Count = 0 Then
                                            oFreeText = oInvoice.Freetexts.Add
                                            oFreeText.Text = "TILGODEBELØP AVREGNING"

                                            oFreeText = oInvoice.Freetexts.Add
                                            oFreeText.Text = "Kundenr: " & sOldInvoiceNo & " " & sLopenummer

                                            oFreeText = oInvoice.Freetexts.Add
                                            oFreeText.Text = "Fakturanr: " & Left$(sOldRefOwn, Len(sOldRefOwn) - 1)

                                        End If
                                    Next oInvoice

                                End If
                                ' Set after both branches, so every handled payment leaves as
                                ' PayType D with PayCode 150.
                                oPayment.PayType = "D"
                                oPayment.PayCode = "150"

                                If bLog Then
                                    oBabelLog.Heading = "PelnoVik Misalio info: "
                                    oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio: rs.close", 8)
                                End If
                            End If
                        Next ' Payment

                    Next 'Batch
                Next  'BabelFile

            End If
        Catch ex As Exception

            ' Testing if objects exists before closing
            If Not cnMisalio Is Nothing Then
                ' The connection is closed before rethrowing so it does not stay open after a
                ' failure. The new exception carries the original message prefixed with the
                ' function name.
                cnMisalio.Close()
                cnMisalio = Nothing
            End If
            Throw New System.Exception("Function: TreatMisalio" & vbCrLf & ex.Message)

        End Try

        ' Normal path: the connection is closed once, after all files have been processed.
        If Not cnMisalio Is Nothing Then
            cnMisalio.Close()
            cnMisalio = Nothing
        End If

        If bLog Then
            oBabelLog.Heading = "PelnoVik Misalio info: "
            oBabelLog.AddLogEvent(LRS(60245) & " TreatMisalio = True ", 8)
        End If
        TreatMisalio = True

    End Function

    ''' <summary>
    ''' Collapses each payment's invoices into its first invoice. The amounts of invoices 2 to Count
    ''' are summed while those invoices are removed from the end backwards, then the first invoice's
    ''' amount is added. When the total exactly equals the payment amount (a Double compare), the
    ''' invoice's free texts are replaced by one "B/O Quamenix" line and its amounts are set to the
    ''' total. Example: invoices 100, 250 and 50 on a 400 payment leave one invoice of 400.
    ''' </summary>
    Public Function TreatQuamenix_SG(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Every error, including the two raised below, is re-raised with source TreatQuamenix_SG.
        ' The function returns True only when every payment passed.
        On Error GoTo errSG

        ' Running total of invoice amounts, reset for each payment.
        Dim dBelopTotalt As Double
        Dim iMaxId As Integer
        Dim oFreeText As valdeNia.Freetext

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    dBelopTotalt = 0
                    ' Counting down keeps the lower indices valid while invoices are removed; with
                    ' 0 or 1 invoices the loop body does not run.
                    For iMaxId = oPayment.Invoices.Count To 2 Step -1
                        dBelopTotalt = dBelopTotalt + oPayment.Invoices(iMaxId).MON_InvoiceAmount
                        oPayment.Invoices.Remove(iMaxId)
                    Next iMaxId
                    ' Count is 0 here only when the payment had no invoices, which raises 99889.
                    If oPayment.Invoices.Count = 1 Then
                        For Each oInvoice In oPayment.Invoices
                            dBelopTotalt = dBelopTotalt + oInvoice.MON_InvoiceAmount
                            ' The invoices were removed before this check, so on a mismatch the
                            ' payment already holds a single invoice when 99888 is raised.
                            If oPayment.MON_InvoiceAmount = dBelopTotalt Then
                                ' Do some changes to invoice and payment
                                For iMaxId = oInvoice.Freetexts.Count To 1 Step -1
                                    oInvoice.Freetexts.Remove(iMaxId)
                                Next iMaxId
                                oInvoice.MON_InvoiceAmount = dBelopTotalt
                                ' Transferred, account and local amounts are replaced only when
                                ' positive; zero or negative values stay as they were.
                                If oInvoice.MON_TransferredAmount > 0 Then
                                    oInvoice.MON_TransferredAmount = dBelopTotalt
                                End If
                                If oInvoice.MON_AccountAmount > 0 Then
                                    oInvoice.MON_AccountAmount = dBelopTotalt
                                End If
                                If oInvoice.MON_LocalAmount > 0 Then
                                    oInvoice.MON_LocalAmount = dBelopTotalt
                                End If
                                oFreeText = oInvoice.Freetexts.Add
                                oFreeText.Text = "B/O Quamenix"
                            Else
                                Err.Raise(99888, , "The sum of all invoiceamounts differs from the sum on the payment.")
                            End If
                        Next oInvoice
                    Else
                        Err.Raise(99889, , "An unexpexted error occured during removal of invoices.")
                    End If
                Next oPayment
            Next oBatch 'Batch
        Next oBabelFile 'BabelFile

        TreatQuamenix_SG = True

        Exit Function
errSG:
        Err.Raise(Err.Number, "TreatQuamenix_SG", Err.Description)

    End Function


    ''' <summary>
    ''' Prepares a return file. Every BabelFile and Batch gets status 02. Each DKK payment and its
    ''' invoices get status 02, the value date is set to the payment date, and the amounts are
    ''' rebuilt. Finally every non-DKK payment is removed, which may leave batches with no payments.
    ''' </summary>
    Public Function TreatDallavikRetur(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Change statuscodes from 01 into 02
        ' Check DKK
        Dim dSumDKK As Double
        Dim iPayment As Short

        ' Set before the loops. There is no error handling, so any failure goes straight to the
        ' caller.
        TreatDallavikRetur = True

        For Each oBabelFile In oBabelFiles
            ' File and batch statuses become 02 unconditionally, whatever their previous code,
            ' including batches that end up with no DKK payments.
            oBabelFile.StatusCode = "02"
            For Each oBatch In oBabelFile.Batches
                oBatch.StatusCode = "02"
                For Each oPayment In oBatch.Payments
                    If oPayment.MON_InvoiceCurrency = "DKK" Then
                        oPayment.StatusCode = "02"
                        oPayment.DATE_Value = oPayment.DATE_Payment
                        'Accumulate the sum of this one, so we can put it into the payment later
                        dSumDKK = 0
                        ' Payment totals are rebuilt from the invoices. Example: invoices of
                        ' 120.50 and 79.50 give 200 for the invoice, transferred and account
                        ' amounts, with exchange rate 1 because the account amount equals the
                        ' invoice amount.
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.StatusCode = "02"
                            dSumDKK = dSumDKK + oInvoice.MON_InvoiceAmount
                        Next oInvoice
                        oPayment.MON_InvoiceAmount = dSumDKK
                        oPayment.MON_TransferredAmount = dSumDKK
                        oPayment.MON_AccountAmount = dSumDKK
                        oPayment.MON_AccountExchRate = 1
                    End If
                Next oPayment
            Next oBatch 'Batch
        Next oBabelFile 'BabelFile

        ' remove Norwegian payments
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                ' Payments are removed by index from the end so the lower indices stay valid; all
                ' status and amount changes above are made before any removal.
                For iPayment = oBatch.Payments.Count To 1 Step -1
                    If oBatch.Payments.Item(iPayment).MON_InvoiceCurrency <> "DKK" Then
                        oBatch.Payments.Remove(iPayment)
                    End If
                Next iPayment
            Next oBatch 'Batch
        Next oBabelFile 'BabelFile

    End Function

End Module
