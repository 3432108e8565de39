' Post-processes parsed payment files by walking the BabelFiles → BabelFile → Batch → Payment →
' Invoice tree in order and changing payment and invoice fields in place. Two routines open an ERP
' connection through the DAL. They pick a SQL template from the GetERPDBInfo configuration array
' by a tag, put each invoice's identifier in place of the BB_InvoiceIdentifier placeholder, and
' write what they find back into invoice fields. Their Finally blocks close the connection whether
' or not an error occurs. The other two routines only move or overwrite fields. Each routine wraps
' any exception in a PaymentException, which carries the current payment and input file name once
' a file has been reached.
Option Strict Off
Option Explicit On
Partial Module TreatDorvatra

#Region "Local variables"
#End Region

    ''' <summary>
    ''' Gives every invoice a client code in MATCH_ClientNo (XXX, MON or K90 once done), marks it
    ''' matched and copies the code into the payment. The first pass only tallies into local
    ''' counters. The second pass makes the decisions. The method returns True only when nothing
    ''' throws; any failure leaves as a PaymentException.
    ''' </summary>
    Public Function TreatRalraren_SIFaktura(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim bContinue As Boolean = True

        Dim oERPDB As valdeNia.DAL = Nothing
        Dim sERPSQL As String
        Dim lERPCounter As Long
        Dim sTmp As String
        Dim sTempAccountNo As String
        Dim sTempCustomerNo As String
        Dim sTempCustomerName As String
        Dim aERPArray(,,) As String

        Dim i As Integer
        Dim bIsNumber As Boolean

        Dim lCounter As Long

        Dim bShowMsg As Boolean

        Dim dCount_LengthLessThan3 As Double = 0
        Dim dCount_LengthMoreThan2 As Double = 0
        Dim dCount_NoCustomerNo As Double = 0

        Dim dCount_1K90 As Double = 0
        Dim dCount_2K00 As Double = 0

        Dim dCount_2FraK00 As Double = 0
        Dim dCount_2FraMOC As Double = 0

        Try
            bShowMsg = False

            ' The connection opens with company 1 and profile 1 before the SQL is looked up. A
            ' failed connect throws with the DAL's own error text, which the Catch wraps.
            oERPDB = New valdeNia.DAL
            oERPDB.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            oERPDB.Company_ID = 1
            oERPDB.DBProfile_ID = 1
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            sTempAccountNo = "" 'Clear the cache
            sTempCustomerNo = ""
            sTempCustomerName = ""

            lERPCounter = 1
            ' The code reads the tag from element (0,2,n) and the SQL text from (0,0,n), where the
            ' third index runs over the configured entries.
            aERPArray = bb_utils.GetERPDBInfo(1, 5, -1)

            ' The first entry whose upper-cased tag is SI_FAKTURA wins because of Exit For, so any
            ' later entry with the same tag is ignored. If there is no such entry, sERPSQL stays
            ' unset and the Else branch throws.
            For lERPCounter = 0 To UBound(aERPArray, 3)
                sTmp = UCase(aERPArray(0, 2, lERPCounter))
                If sTmp = "SI_FAKTURA" Then
                    sERPSQL = Trim$(aERPArray(0, 0, lERPCounter))
                    Exit For
                End If
            Next lERPCounter

            If Not vb_Utils.EmptyString(sERPSQL) Then

                lCounter = 0
                ' This pass only counts CustomerNo prefixes, two MyField values and two payer
                ' names. It changes no invoice or payment field, and lCounter is set back to zero
                ' before the second pass.
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            For Each oInvoice In oPayment.Invoices
                                sTempCustomerNo = oInvoice.CustomerNo
                                ' "T2" is tested before "T", so a number starting with T2 falls
                                ' only into the first counter.
                                If Microsoft.VisualBasic.Left(sTempCustomerNo, 2) = "T2" Then
                                    dCount_LengthLessThan3 = dCount_LengthLessThan3 + 1
                                ElseIf Microsoft.VisualBasic.Left(sTempCustomerNo, 1) = "T" Then
                                    dCount_LengthMoreThan2 = dCount_LengthMoreThan2 + 1
                                ElseIf Microsoft.VisualBasic.Left(sTempCustomerNo, 1) = "F" Then
                                    dCount_LengthMoreThan2 = dCount_NoCustomerNo + 1
                                Else
                                    lCounter = lCounter + 1
                                End If
                                If oInvoice.MyField = "952226010" Then
                                    dCount_1K90 = dCount_1K90 + 1
                                ElseIf oInvoice.MyField = "948063603" Then
                                    dCount_2K00 = dCount_2K00 + 1
                                End If
                                If oPayment.I_Name = "GARNOTO FINANS AS" Then
                                    dCount_2FraK00 = dCount_2FraK00 + 1
                                ElseIf oPayment.I_Name = "RALRAREN FINANCE AS" Then
                                    dCount_2FraMOC = dCount_2FraMOC + 1
                                End If
                            Next oInvoice
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                lCounter = 0
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments

                            ' bShowMsg is reset for each payment, so message boxes turned on for
                            ' one payer do not carry over to the next payment. Within a payment it
                            ' stays on for every later invoice.
                            bShowMsg = False

                            For Each oInvoice In oPayment.Invoices

                                sTempCustomerNo = oInvoice.CustomerNo
                                If Not vb_Utils.EmptyString(sTempCustomerNo) Then
                                    ' Numbers longer than 6 characters keep their first character
                                    ' and drop the second and third, e.g. "T12345678" becomes "T"
                                    ' & "345678" = "T345678". Empty numbers and numbers of 6 or
                                    ' fewer characters are used as they are.
                                    If sTempCustomerNo.Length > 6 Then
                                        sTempCustomerNo = sTempCustomerNo.Substring(0, 1) & sTempCustomerNo.Substring(3)
                                    End If
                                End If
                                ' Single quotes are doubled so the value stays inside a SQL string
                                ' literal, e.g. O'Neil becomes O''Neil.
                                oERPDB.SQL = sERPSQL.Replace("BB_InvoiceIdentifier", Replace(sTempCustomerNo, "'", "''"))
                                ' Any returned row sets XXX; the row's columns are never read.
                                ' With no rows the invoice keeps whatever MATCH_ClientNo it
                                ' already had, because the field is not cleared first.
                                If oERPDB.Reader_Execute(-1) Then
                                    Do While oERPDB.Reader_ReadRecord
                                        oInvoice.MATCH_ClientNo = "XXX"
                                    Loop
                                End If

                                ' An XXX invoice skips the whole chain below. It also skips the
                                ' K90 search, since that runs only for MOC or MON.
                                If oInvoice.MATCH_ClientNo = "XXX" Then
                                ElseIf oInvoice.MyField = "952226010" Then
                                    oInvoice.MATCH_ClientNo = "MON"
                                ElseIf oInvoice.MyField = "948063603" Then
                                    oInvoice.MATCH_ClientNo = "MOC"
                                Else
                                    ' An empty invoice number, or one of 8 or 9 characters, always
                                    ' gives K90. Only other lengths reach the payer-name tests.
                                    If vb_Utils.EmptyString(oInvoice.InvoiceNo) Then
                                        oInvoice.MATCH_ClientNo = "K90"
                                    Else
                                        If oInvoice.InvoiceNo.Length = 9 Then
                                            oInvoice.MATCH_ClientNo = "K90"
                                        ElseIf oInvoice.InvoiceNo.Length = 8 Then
                                            oInvoice.MATCH_ClientNo = "K90"
                                        Else
                                            ' Both named payers give MOC whatever the invoice
                                            ' number looks like.
                                            If oPayment.I_Name = "GARNOTO FINANS AS" Then
                                                oInvoice.MATCH_ClientNo = "MOC"
                                            ElseIf oPayment.I_Name = "RALRAREN FINANCE AS" Then
                                                oInvoice.MATCH_ClientNo = "MOC"
                                            ElseIf oPayment.I_Name = "XXYYZZQQ" Then
                                                ' MsgBox is modal, so processing stops until the
                                                ' user clicks. This payer gets MON directly and
                                                ' skips the number test.
                                                MsgBox("Skal vise meldinger på skjerm for denne betalingen!")
                                                bShowMsg = True
                                                oInvoice.MATCH_ClientNo = "MON"
                                            Else
                                                ' This payer name only turns on the message boxes.
                                                ' Its invoices still go through the number test like
                                                ' any other payer's.
                                                If oPayment.I_Name = "XXZZZZQQ" Then
                                                    MsgBox("Skal vise meldinger på skjerm for denne betalingen! I_Name = XXZZZZQQ")
                                                    bShowMsg = True
                                                End If
                                                bIsNumber = False
                                                ' The result is MON only when the number has 6 or 7
                                                ' characters, is not all digits, has at least one
                                                ' digit, and MyField2 has no inner space, slash,
                                                ' backslash, comma or plus. E.g. "AB1234" with
                                                ' MyField2 "AB1234" gives MON. "123456" gives K90
                                                ' because it is all digits. "AB1234" with MyField2
                                                ' "AB 1234" gives K90.
                                                If oInvoice.InvoiceNo.Length = 6 Or oInvoice.InvoiceNo.Length = 7 Then
                                                    If bShowMsg Then
                                                        MsgBox("Saksnummeret " & oInvoice.InvoiceNo & " har lengde 6 eller 7.")
                                                    End If
                                                    If Not vb_Utils.vbIsNumeric(oInvoice.InvoiceNo, "0123456789") Then
                                                        If bShowMsg Then
                                                            MsgBox("Saksnummeret " & oInvoice.InvoiceNo & " inneholder bokstaver.")
                                                        End If
                                                        ' The scan stops at the first character that counts
                                                        ' as a number. One digit anywhere is enough.
                                                        For i = 0 To oInvoice.InvoiceNo.Length - 1
                                                            If Char.IsNumber(oInvoice.InvoiceNo.Substring(i, 1)) Then
                                                                bIsNumber = True
                                                                Exit For
                                                            End If
                                                        Next i
                                                        If bIsNumber Then
                                                            If bShowMsg Then
                                                                MsgBox("Saksnummeret " & oInvoice.InvoiceNo & " inneholder tall.")
                                                            End If
                                                            ' Trim runs first, so only spaces inside MyField2
                                                            ' clear the flag, not spaces at its ends.
                                                            If oInvoice.MyField2.Trim.Contains(" ") Then
                                                                bIsNumber = False
                                                            End If
                                                            If oInvoice.MyField2.Contains("/") Then
                                                                bIsNumber = False
                                                            End If
                                                            If oInvoice.MyField2.Contains("\") Then
                                                                bIsNumber = False
                                                            End If
                                                            If oInvoice.MyField2.Contains(",") Then
                                                                bIsNumber = False
                                                            End If
                                                            If oInvoice.MyField2.Contains("+") Then
                                                                bIsNumber = False
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    If bShowMsg Then
                                                        MsgBox("Saksnummeret " & oInvoice.InvoiceNo & " har IKKE lengde 6 eller 7.")
                                                    End If
                                                End If
                                                If bIsNumber Then
                                                    oInvoice.MATCH_ClientNo = "MON"
                                                    If bShowMsg Then
                                                        MsgBox("Dette saksnummeret " & oInvoice.InvoiceNo & " er et saksnummer for Ralraren Norge. Nå skal vi sjekke om det er migrert.")
                                                    End If
                                                Else
                                                    oInvoice.MATCH_ClientNo = "K90"
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If vb_Utils.EmptyString(oInvoice.MATCH_ClientNo) Then
                                    oInvoice.MATCH_ClientNo = "K90"
                                End If
                                ' Every invoice is flagged matched, whatever code it ends up with,
                                ' XXX included.
                                oInvoice.MATCH_Matched = True


                                ' MOC is turned into K90 before the search, so no invoice leaves
                                ' this block as MOC. MON stays MON unless the search below gives a
                                ' hit.
                                If oInvoice.MATCH_ClientNo = "MOC" Or oInvoice.MATCH_ClientNo = "MON" Then
                                    If oInvoice.MATCH_ClientNo = "MOC" Then
                                        'To be sent for search for a copy
                                        oInvoice.MATCH_ClientNo = "K90"
                                    End If
                                    If bShowMsg Then
                                        MsgBox("Funnet sak som skal til 'MOC' eller MON. Saksnr.: " & oInvoice.InvoiceNo.Trim, MsgBoxStyle.OkOnly)
                                    End If

                                    If bShowMsg Then
                                    End If
                                    If bShowMsg Then
                                        ' The search key is "CaseNo_Id=", then the trimmed invoice
                                        ' number, "_" and e_OrgNo. E.g. invoice "AB1234" with
                                        ' e_OrgNo "123" gives "CaseNo_Id=AB1234_123".
                                        MsgBox("Skal kjøre følgende spørring: CaseNo_Id=" & oInvoice.InvoiceNo.Trim & "_" & oPayment.e_OrgNo, MsgBoxStyle.OkOnly)
                                    End If
                                    ' When RunTime() is false no search runs, and the invoice
                                    ' keeps the MON or K90 set above.
                                    If vb_Utils.RunTime() Then
                                        ' The outcome is read from oERPDB's reader after this
                                        ' call. The code therefore relies on K90_Search leaving
                                        ' its result on this shared connection object.
                                        AutoMatch.K90_Search("CaseNo_Id=" & oInvoice.InvoiceNo.Trim & "_" & oPayment.e_OrgNo, sERPSQL, oPayment.MON_InvoiceAmount, oERPDB, oPayment.VB_Profile.Custom1Value.Trim, -1, True)
                                        sTempCustomerNo = ""
                                        If oERPDB.Reader_HasRows = True Then
                                            If bShowMsg Then MsgBox("JIPPIIIII!! PelnoVik fant post i K90.")
                                            ' BBRET_Name acts as the outcome marker. It is
                                            ' upper-cased, so "Ingen Treff" counts the same as
                                            ' "INGEN TREFF". An empty value becomes a single space
                                            ' and so counts as a hit.
                                            sTempCustomerName = oERPDB.Reader_GetString("BBRET_Name", True)
                                            If bShowMsg Then
                                                If Not vb_Utils.EmptyString(sTempCustomerName) Then
                                                    MsgBox("Hentet ut verdi fra svar fra K90. Svar: " & sTempCustomerName)
                                                Else
                                                    MsgBox("Hentet ut verdi fra svar fra K90. Svar: ")
                                                End If
                                            End If

                                            If Not vb_Utils.EmptyString(sTempCustomerName) Then
                                                sTempCustomerName = sTempCustomerName.ToUpper
                                            Else
                                                sTempCustomerName = " "
                                            End If
                                            ' On a hit the code becomes K90, and the invoice
                                            ' number is replaced by BBRET_MatchID when that is
                                            ' non-empty. An empty match ID keeps the old number
                                            ' but still switches to K90. With no hit, or no rows,
                                            ' a MON invoice stays MON.
                                            If sTempCustomerName <> "INGEN TREFF" Then
                                                If bShowMsg Then MsgBox("Nytt saksnummer, metode 1: " & oERPDB.Reader_GetString("BBRET_MatchID", True))
                                                sTempCustomerNo = oERPDB.Reader_GetString("BBRET_MatchID", True)
                                                oInvoice.MATCH_ClientNo = "K90"
                                                If Not vb_Utils.EmptyString(sTempCustomerNo) Then
                                                    oInvoice.InvoiceNo = sTempCustomerNo
                                                End If
                                                If bShowMsg Then MsgBox("Da er nytt saksnummer" & oInvoice.InvoiceNo & " lagt inn og klient endret til K90.")
                                            Else
                                                If bShowMsg Then MsgBox("Ikke funnet post i K90, Lars returnerte 'INGEN TREFF'")
                                            End If
                                        Else
                                            If bShowMsg Then MsgBox("PelnoVik fant ingen poster i K90.")
                                        End If
                                    End If
                                End If

                                ' This is set once per invoice, so in a payment with several
                                ' invoices the last invoice's code is what remains.
                                oPayment.VB_ClientNo = oInvoice.MATCH_ClientNo

                            Next oInvoice
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            Else
                Throw New Exception("Det er ikke angitt en SQL for å validere fakturaer." & vbCrLf & "Vennligst kontakt ZenlaFen AS.")
            End If

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices

                            If vb_Utils.EmptyString(oInvoice.CustomerNo) Then
                                oInvoice.CustomerNo = oInvoice.CustomerNo
                            End If

                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            ' oBabelFile is still Nothing when the error comes before the loops, such as a failed
            ' connect or a missing SQL. Those errors use the short overload. Errors inside the
            ' loops carry the current payment and file name.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally
            ' This runs both after success and while the wrapped exception leaves, so the
            ' connection is closed either way.
            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

        End Try

        Return True

    End Function

    ''' <summary>
    ''' In OCR batches, replaces KIDs that start with 01000 by a PredatorKID looked up in the ERP
    ''' database, then marks 15-character KIDs starting with 59 with a trailing dash. It returns
    ''' True whenever nothing throws, even when no SQL is configured.
    ''' </summary>
    Public Function TreatGardavex_ConvertKIDToPredator(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oClient As valdeNia.Client
        Dim oERPDB As valdeNia.DAL = Nothing
        Dim lERPDB_CompNo As Long
        Dim bContinue As Boolean

        Dim aERPArray(,,) As String
        Dim lERPCounter As Long
        Dim sTmp As String
        Dim sERPSQL As String
        Dim sMySQL As String
        Dim sTempCustomerNo As String
        Dim sTempAccountNo As String
        Dim sTempCustomerName As String
        Dim Special As String

        Try

            'Finn ut i ERP-sqlen om vi skal hente PredatorKID
            sTempAccountNo = "" 'Clear the cache
            sTempCustomerNo = ""
            sTempCustomerName = ""

            lERPDB_CompNo = 1
            aERPArray = bb_utils.GetERPDBInfo(1, 5, -1)
            ' The tag is read from element (0,4,n) here and there is no Exit For, so the last
            ' SPLITTILPREDATOR entry wins.
            For lERPCounter = 0 To UBound(aERPArray, 3)
                sTmp = UCase(aERPArray(0, 4, lERPCounter))
                If sTmp = "SPLITTILPREDATOR" Then
                    sERPSQL = Trim$(aERPArray(0, 0, lERPCounter))
                End If
            Next lERPCounter

            ' With no matching SQL the routine never connects and changes nothing.
            If Not vb_Utils.EmptyString(sERPSQL) Then
                oERPDB = New valdeNia.DAL
                oERPDB.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
                oERPDB.Company_ID = lERPDB_CompNo
                oERPDB.DBProfile_ID = 1

                If Not oERPDB.ConnectToDB() Then
                    Throw New Exception(oERPDB.ErrorMessage)
                End If

                lERPCounter = 0
                For Each oBabelFile In oBabelFiles
                    Special = oBabelFile.Special
                    For Each oBatch In oBabelFile.Batches
                        ' Empty batches are skipped before Payments(1) is read. Only the first
                        ' payment's PayCode decides whether the whole batch is treated as OCR.
                        If oBatch.Payments.Count > 0 Then
                            '20.09.2016 - endret fra vb_utils.IsAutogiro
                            If vb_Utils.IsOCR(oBatch.Payments(1).PayCode) Then
                                For Each oPayment In oBatch.Payments
                                    For Each oInvoice In oPayment.Invoices
                                        If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                            ' E.g. Unique_Id "010001200123456" gives Mid(…, 8, 7)
                                            ' = "0012345". Only one leading zero is stripped,
                                            ' giving "012345" as the lookup value.
                                            If Microsoft.VisualBasic.Left(oInvoice.Unique_Id, 5) = "01000" Then
                                                sTempCustomerNo = Mid(oInvoice.Unique_Id, 8, 7)
                                                If Microsoft.VisualBasic.Left(sTempCustomerNo, 1) = "0" Then
                                                    sTempCustomerNo = Mid(sTempCustomerNo, 2)
                                                End If
                                                ' remark: always one record in filtered table; KID converted to Predator KID
                                                sMySQL = Replace(sERPSQL, "BB_InvoiceIdentifier", Replace(sTempCustomerNo, "'", "''"))
                                                oERPDB.SQL = sMySQL
                                                If oERPDB.Reader_Execute(-1) Then
                                                    If oERPDB.Reader_HasRows = True Then
                                                        ' Each row overwrites both Unique_Id and MATCH_ID,
                                                        ' so the last row's PredatorKID wins. With no rows
                                                        ' the KID is left unchanged.
                                                        Do While oERPDB.Reader_ReadRecord
                                                            sTempCustomerNo = oERPDB.Reader_GetString("PredatorKID", True)
                                                            oInvoice.Unique_Id = sTempCustomerNo
                                                            oInvoice.MATCH_ID = sTempCustomerNo
                                                        Loop
                                                    End If
                                                End If
                                            End If

                                            ' This step runs whether or not a lookup happened, and
                                            ' it also applies to a PredatorKID just returned. E.g.
                                            ' "591234567890123" becomes "591234567890123-". That
                                            ' value has 16 characters, so a second run does not
                                            ' append again.
                                            If oInvoice.Unique_Id.Length = 15 Then
                                                If oInvoice.Unique_Id.Substring(0, 2) = "59" Then
                                                    oInvoice.Unique_Id = oInvoice.Unique_Id + "-"
                                                    oInvoice.MATCH_ID = oInvoice.Unique_Id
                                                End If
                                            End If
                                        End If
                                    Next oInvoice
                                Next oPayment
                            End If
                        End If
                    Next
                Next
                bContinue = True
            Else
                bContinue = True
            End If

        Catch ex As Exception

            ' Errors before the first file is reached use the short overload. Errors inside the
            ' loops carry the current payment and input file name.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally
            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

        End Try

        TreatGardavex_ConvertKIDToPredator = bContinue

    End Function

    ''' <summary>
    ''' Sets PayType "D" and PayCode "150" on every payment, and adds to each invoice one freetext
    ''' line holding its REF_Own. Running it twice adds a second line per invoice.
    ''' </summary>
    Public Function TreatRoyal_C(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.PayType = "D"
                        oPayment.PayCode = "150"
                        For Each oInvoice In oPayment.Invoices
                            ' The freetext is added empty and its text set afterwards. An empty
                            ' REF_Own still adds a line.
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = oInvoice.REF_Own
                        Next oInvoice
                    Next
                Next
            Next

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        TreatRoyal_C = True

    End Function

    ''' <summary>
    ''' Copies each payment's REF_Own down to its invoices, then replaces the payment's REF_Own with
    ''' REF_EndToEnd. The order matters: E.g. REF_Own "A" and REF_EndToEnd "B" leave the invoices
    ''' with "A" and the payment with "B". Doing the steps the other way round would push "B" into
    ''' the invoices.
    ''' </summary>
    Public Function TreatValrobex_OW_Rejected(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.REF_Own = oPayment.REF_Own
                        Next

                        ' An empty end-to-end reference leaves the payment's REF_Own as it was.
                        If Not vb_Utils.EmptyString(oPayment.REF_EndToEnd) Then
                            oPayment.REF_Own = oPayment.REF_EndToEnd
                        End If

                    Next
                Next
            Next

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        ' Reached only when no exception is thrown, so the result is always True.
        TreatValrobex_OW_Rejected = True

    End Function

End Module
