Imports valdeNia
Imports vbLog
Imports Scripting
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.SqlClient
Imports Visma.Business.Core.Interop
Imports Visma.Business.Core
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.ServiceModel
Imports System.Globalization




Partial Module Start
    Private Function Visma_UpdateStatusToAccepted(ByRef oBabel As valdeNia.BabelFile, ByVal oMyDal As valdeNia.DAL, ByVal sUser As String) As Boolean
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim sSQL As String
        Dim bOK As Boolean
        'Vi får tilbake følgende statuskoder fra Visma Business:
        '00 - Behandlingen stoppet, men alle betalinger ligger i databasen i utkastform
        '01 - Behandlingen er fullført
        '02 - ikke åpnet minimum 1 periode i transaksjonsdato
        '03 - ugyldig perioden i transaksjonsdato
        '04 - ugyldig/manglende valutakode
        '05 - ugyldig konto referanse
        '06 - mangler kontosaldo - fritt for bruk
        '07 - ugyldig referansekode
        '08 - Beløpsfeil
        '09 - Invoice missing - ikke brukt av oss
        '10 - fritt
        '11 - Mangler kreditor-ID
        '12 - Ugyldig kreditor-ID
        '13 - navn stemmer ikke overens med kreditor-ID'en.
        '14 - Bankkontonummeret til kreditoren er ikke assosiert med den kreditorkoden
        '15 - Referansetypekoden stemmer ikke overens med bankkontodetaljene
        '16 - ugyldig kreditoradresse koder
        '17 - ugyldig/manglende datoer
        '18 - KID ikke i nummerserie for kreditor
        '19 - KID-nummer allerede allokert for kreditor
        '20 - Ordrenummer er duplisert i BPmtLn.PO.
        '21 - Referansekode 80 ikke funnet.
        '22 - Vet ikke hva denne er - formoder at noe mangler på enten kreditor eller supplier.
        '23 - Løpenummer ikke i binummerserie for bankfil
        '24 - Løpenummer tildelt annen gang i banknummerserie
        '25 - Banknummerserie (585xxxxxx-serien) er ikke opprettet
        '26 - ikke kjent, men trolig mangler noe i bankserierutinene, som for BBS
        '27 - tydligvis forårsakt av årsavslutning, for å fullføre burde vi kjøre en avstemming
        '28 - Ugyldig skatte- og merverdiavgifts-kode i BPmtLn-ReportLine-feltet
        '29 - Mangler avgiftssatsen i BPmtLn-ReportLine-feltet
        '30 - ugyldig avgiftssats i BPmtLn-ReportLine-feltet
        '31 - Skatte- og merverdiavgiftskoden stemmer ikke overens med grunnlaget
        '    - i BPmtLn-ReportLine-feltet
        '32 - Skatte- og merverdiavgiftskoden stemmer ikke overens med grunnlaget
        '    - i BPmtLn-ReportLine-feltet
        '33 - Faktura nr er allerede betalt med annen betaling
        '34 - Ugyldig currency ID - er nok lik 07, men mange andre
        '100 - Tilgang evt. databaseallokeringsfeil - er nok lik 07
        'else ukjent statuskodefeil.

        Dim sTable As String

        Dim sCurrentImportedFrom As String = ""
        Dim sImportedFrom As String = ""
        Dim sYear As String
        Dim sBatchNo As String
        Dim sPaymentNo As String
        Dim bArePayments As Boolean

        Dim lRetValue As Long

        Dim iCounter As Integer = 0
        Dim sCustomer As String
        Dim iAnswer As Integer
        Dim oMyDal2 As valdeNia.DAL = Nothing
        Dim sTmp As String = ""

        ' False stays the result on every early exit.
        Visma_UpdateStatusToAccepted = False

        Try

            ' Batches with status 00 or 01 are handled payment by payment. A higher numeric status
            ' rejects the whole batch in one call. Any other status leaves the batch alone.
            For Each oBatch In oBabel.Batches
                If oBatch.StatusCode = "01" Or oBatch.StatusCode = "00" Then
                    ' Update all BPmtLn that are OK'ed, with possible oPayments 
                    For Each oPayment In oBatch.Payments
                        ' This text is rebuilt for each payment. It goes into the question to the
                        ' user and into the reject handling, so it must describe the current
                        ' payment.
                        sCustomer = ""
                        sCustomer = "Importfile: " & oBabel.FilenameIn & vbCrLf
                        sCustomer = sCustomer & "Payment: " & vbCrLf
                        sCustomer = sCustomer & "Name: " & oPayment.E_Name & vbCrLf
                        ' The amount is formatted with "." as the decimal separator.
                        sCustomer = sCustomer & "Amount: " & vb_Utils.ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ".") & vbCrLf

                        sCustomer = sCustomer & "Date: " & oPayment.DATE_Payment

                        ' The same split is made per payment. Val of a non-numeric code gives 0,
                        ' so such a payment is neither cleared nor rejected.
                        If oPayment.StatusCode = "01" Or oPayment.StatusCode = "00" Then
                            For Each oInvoice In oPayment.Invoices
                                ' Only invoice status 01 clears a line. Rejected invoices get
                                ' their error status from Visma_UpdateRejectedInvoice, and the
                                ' payment is flagged for the special report.
                                If oInvoice.StatusCode = "01" Then
                                    ' Set OK-status
                                    Visma_InterpretREF_Own(oInvoice.REF_Own, sYear, sImportedFrom, sBatchNo, sPaymentNo)

                                    ' The database name is looked up again only when sYear differs
                                    ' from the previous invoice's. Invoices from the same year
                                    ' reuse sTable.
                                    If sCurrentImportedFrom <> sYear Then
                                        ' change database
                                        sCurrentImportedFrom = sYear
                                        sTable = Visma_FindDatabaseName(sYear)
                                    End If
                                    'SET LnSt = 3 - Cleared
                                    'SET RetCd = "00000" - Cleared
                                    sSQL = "UPDATE " & sTable & ".dbo.BPmtLn " & _
                                        "SET LnSt = 3, " & _
                                        "RetCd = '" & LRS(35103) & "', " & _
                                        "RecDt = " & Visma_ToSqlInteger(oPayment.DATE_Payment) & ", " & _
                                        "ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), " & _
                                        "ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), " & _
                                        "ChUsr = '" & Replace(sUser, "'", "''") & "' " & _
                                        "WHERE BPmtNo = " & Visma_ToSqlInteger(sBatchNo) & " AND LnNo = " & Visma_ToSqlInteger(sPaymentNo) & " AND LnSt NOT IN (5, 6, 7)"

                                    ' Zero rows is handled below, one row is the normal case, and
                                    ' any other count throws.
                                    oMyDal.SQL = sSQL
                                    If oMyDal.ExecuteNonQuery Then
                                        ' The UPDATE skips lines with LnSt 5, 6 or 7, so zero rows
                                        ' means the line is missing or already sits in one of
                                        ' those states. A second connection checks which of the
                                        ' two it is.
                                        If oMyDal.RecordsAffected = 0 Then
                                            ' We may have bad luck here, since we may have processed a payment or record earlier in this batch.
                                            oMyDal2 = ConnectToVismaBusinessDB(False, sTmp, True, "")
                                            oMyDal2.SQL = "set transaction isolation level read uncommitted"
                                            oMyDal2.ExecuteNonQuery()


                                            sSQL = "SELECT * FROM " & sTable & ".dbo.BPmtLn WHERE BPmtNo = " & Visma_ToSqlInteger(sBatchNo) & " AND LnNo = " & Visma_ToSqlInteger(sPaymentNo) & " AND LnSt IN (5, 6, 7)"

                                            oMyDal2.SQL = sSQL
                                            If oMyDal2.Reader_Execute() Then
                                                If oMyDal2.Reader_HasRows Then
                                                    'UPGRADE_WARNING: Couldn't resolve default property of object oMyDal2.Reader_ReadRecord(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                                    iCounter = 0
                                                    ' The rows are counted only to tell one match apart
                                                    ' from several.
                                                    Do While oMyDal2.Reader_ReadRecord
                                                        iCounter = iCounter + 1
                                                    Loop
                                                    ' With exactly one row already in state 5, 6 or 7,
                                                    ' the invoice is not rewritten. It is put on the
                                                    ' special report with status 04 instead.
                                                    If iCounter = 1 Then
                                                        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.ToSpecialReport. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                                        oInvoice.ToSpecialReport = True
                                                        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.Exported. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                                        oInvoice.Exported = True
                                                        oInvoice.StatusCode = "04"
                                                    Else
                                                        ' With more than one matching row, the user decides.
                                                        ' No marks the invoice exported and goes on. Any
                                                        ' other answer stops.
                                                        iAnswer = MsgBox(Replace(LRS(35297, sTable, sBatchNo, sPaymentNo), "%4", sImportedFrom) & vbCrLf & vbCrLf & sCustomer, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Visma_UpdateStatusToAccepted: " & LRS(35299))
                                                        'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.Exported. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                                        oInvoice.Exported = True
                                                        If iAnswer = vbNo Then
                                                            ' Do nothing - exported true is already set
                                                        Else
                                                            ' Stopping here returns False, since that was set at
                                                            ' the start. Updates already run stay in the
                                                            ' database, and later batches are left untouched.
                                                            oMyDal2.Reader_Close()
                                                            oMyDal2.Close()
                                                            oMyDal2 = Nothing
                                                            Exit Function
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                Dim sErrorMessage2 As String = oMyDal2.ErrorMessage
                                                oMyDal2.Close()
                                                oMyDal2 = Nothing
                                                Throw New Exception(LRSCommon(45002) & sErrorMessage2)
                                            End If

                                            oMyDal2.Reader_Close()
                                            oMyDal2.Close()
                                            oMyDal2 = Nothing

                                        Else
                                            ' Several rows changed by one BPmtNo/LnNo pair means
                                            ' the key matched more than one line. That is treated
                                            ' as an error.
                                            If oMyDal.RecordsAffected = 1 Then
                                                ' ok
                                            Else
                                                Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                                            End If
                                        End If
                                    Else
                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                                    End If
                                    'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.Exported. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    oInvoice.Exported = True
                                ElseIf Val(oInvoice.StatusCode) > 2 Then
                                    ' not 00, 01 or 02 (a settlement return), but a valid status code, 03 and higher
                                    'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.ToSpecialReport. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    oPayment.ToSpecialReport = True
                                    ' Update BPmtLn for Visma with error-status
                                    ' Need a special function here, to separate for multiline payments for example
                                    bOK = Visma_UpdateRejectedInvoice(oMyDal, oInvoice, sUser, sCustomer, oInvoice.StatusCode)
                                    If bOK Then

                                    Else

                                    End If
                                End If
                                'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.Exported. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                oInvoice.Exported = True
                            Next oInvoice
                            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Exported. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            oPayment.Exported = True
                        ElseIf Val(oPayment.StatusCode) > 2 Then
                            ' Update BPmtLn for Visma with error-status
                            ' Need a special function here, to separate for multiline payments for example
                            bOK = Visma_UpdateRejectedPayment(oMyDal, oPayment, oBabel.FilenameIn, sUser)
                            If bOK Then

                            Else

                            End If
                        End If

                        ' A payment is marked exported only when every one of its invoices is. A
                        ' payment with no invoices keeps True and is marked too.
                        bArePayments = True
                        For Each oInvoice In oPayment.Invoices
                            'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.Exported. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            If Not oInvoice.Exported Then
                                bArePayments = False
                            End If
                        Next oInvoice
                        If bArePayments Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object oPayment.Exported. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            oPayment.Exported = True
                        Else
                        End If

                    Next oPayment
                ElseIf Val(oBatch.StatusCode) > 2 Then
                    ' Update BPmtLn for Visma with error-status
                    ' Need a special function here, to separate for multiline payments for example
                    bOK = Visma_UpdateRejectedBatch(oMyDal, oBatch, oBabel.FilenameIn, sUser)
                    If bOK Then

                    Else

                    End If
                End If
            Next oBatch

            ' True is reached only when every batch was walked without an exception or a stop by
            ' the user.
            Visma_UpdateStatusToAccepted = True


        Catch ex As Exception
            Visma_UpdateStatusToAccepted = False

            ' The last SQL text assigned is added to the message. If the failure came before any
            ' statement was built, only the error text is passed on.
            If Not EmptyString(sSQL) Then
                Throw New Exception("Visma_UpdateStatusToAccepted" & vbCrLf & ex.Message & vbCrLf & "SQL: " & sSQL)
            Else
                Throw New Exception("Visma_UpdateStatusToAccepted" & vbCrLf & ex.Message)
            End If

        End Try


    End Function

    ''' <summary>
    ''' Long.Parse trims and then accepts only an optional sign and digits in invariant culture, so
    ''' " 0042 " becomes "42". An empty, non-numeric or out-of-range value throws, which ends the
    ''' run through the Catch below. Only digits ever reach the SQL text.
    ''' </summary>
    Private Function Visma_ToSqlInteger(ByVal sValue As String) As String
        Return Long.Parse(Trim(sValue), NumberStyles.Integer, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function
End Module
