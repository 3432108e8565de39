' Moves matched bank payments from oBabelFiles into the ERP table J_Buntdata by building and
' running one SQL INSERT per posting, all inside a single transaction. WriteIxnevia runs two
' passes per file. The first decides whether any payment passes the account and client filter and
' opens the transaction once. The second writes one bank record per batch, then one record per
' final invoice. Each record's VALUES part comes from a builder chosen by match status, appended
' to WriteIxneviaInsertPart's column list, with numeric fields checked by IxneviaNumericValue. A
' bundle ID read through a second connection tags every row, and any failure rolls everything back
' and is rethrown as a PaymentException.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml.XPath
Imports valdeNia.BabelFiles
Imports valdeNia.DAL
Imports valdeNia.Scripting
Imports System.Data.OleDb
Partial Module WriteSpecificERP
	' XokNET 07.09.2012
    Function WriteIxnevia(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean

        Dim oPayment As valdeNia.Payment
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim lCounter As Double
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        ' Counts free-text rows with qualifier below 3 across all original-match invoices of a
        ' payment; only the first two counted rows end up in sFreetext1.
        Dim iFreeTextQualifier As Short
        Dim sFreetext1 As String
        Dim sFreetext2 As String
        Dim sMySQL As String ' XokNET 29.06.2011

        ' Variables used for writing out to DB
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim oMyDalSelect As valdeNia.DAL = Nothing
        Dim oFileSetup As valdeNia.FileSetup


        Dim bExportoBabel As Boolean
        Dim bExportoClient As Boolean
        Dim bProfilefound As Boolean ' If we find a profile, no need to look for default profile
        ' Stays True until the transaction is begun on the first qualifying batch, so it decides
        ' both whether to commit at the end and whether the Catch block must roll back.
        Dim bFirstpayment As Boolean
        Dim bBatchesexported As Boolean

        Dim sClientNumber As String
        Dim sOldClientNo As String
        Dim sCreditAccount As String
        Dim sOldCreditAccount As String
        Dim bCreditAccountFound As Boolean
        Dim sCompany_Account As String
        ' The account lookup runs only when a payment's I_Account differs from this value.
        ' Consecutive payments on the same account therefore reuse sCreditAccount, sClientNumber,
        ' oClient and bCreditAccountFound from the earlier lookup.
        Dim sOldCompany_Account As String
        Dim oClientAccount As Account

        ' stuff for new table
        Dim sBuntID As String
        Dim iCount As Integer
        Dim lBundID As Long
        Dim iSequence As Integer
        Dim bFirstRecord As Boolean
        ' True means lBundID already holds a bundle ID fetched for the current sClientNumber; it
        ' is cleared when the client number changes so the next final invoice fetches a fresh one.
        Dim bFirstInvoice As Boolean
        Dim sMySelectQuery As String
        Dim bFoundBundID As Boolean
        Dim iTempcounter As Integer
        Dim sTemp As String
        Dim bContinue As Boolean
        Dim oERPInfo As String(,,)
        Dim sUIDERP As String, sPWDERP As String
        Dim lCompany_ID As Integer
        '6.0.01.07.2013

        Try

            sOldClientNo = ""
            bFirstInvoice = False
            bFirstpayment = True
            ' The same company id feeds GetERPDBInfo and both DAL connections below.
            lCompany_ID = 1

            ' XNET 01.07.2013
            ' Hente frem UID og PWD fra basisoppsettet
            oERPInfo = GetERPDBInfo(lCompany_ID, 5, -1)
            sTemp = sFilenameOut
            ' oERPInfo is indexed here as (0, field, entry): field 1 and 2 of entry 0 give UID and
            ' PWD, field 4 names an entry and field 0 holds its SQL.
            sUIDERP = oERPInfo(0, 1, 0)
            sPWDERP = oERPInfo(0, 2, 0)
            ' UCase upper-cases the whole string before each substitution, so every occurrence of
            ' the placeholder is replaced whatever its original case.
            sTemp = Replace(UCase(sTemp), "=UID", "=" & sUIDERP, 1, , CompareMethod.Text)
            sTemp = Replace(UCase(sTemp), "=PWD", "=" & sPWDERP, 1, , CompareMethod.Text)

            ' Two connections with the same profile are opened: oMyDalSelect runs the bundle-ID
            ' query and is handed to the record builders, while oMyDal carries the transacted
            ' inserts, keeping reads apart from the insert connection.
            oMyDalSelect = New valdeNia.DAL
            oMyDalSelect.TypeOfDB = DAL.DatabaseType.ERPDB
            oMyDalSelect.Company_ID = lCompany_ID
            oMyDalSelect.DBProfile_ID = 1

            If oMyDalSelect.ConnectToDB() = False Then
                Throw New Exception(oMyDalSelect.ErrorMessage)
            End If

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.ERPDB
            oMyDal.Company_ID = lCompany_ID
            oMyDal.DBProfile_ID = 1

            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If
            ' Hent SQL for å plukke BuntID fra Visma
            ' Finn Sequence i config
            sMySelectQuery = ""
            ' Takes the SQL of the first entry tagged RETRIEVE_BUNTID; if none exists the export
            ' stops here, before any transaction or insert.
            For iCount = 0 To oERPInfo.GetUpperBound(2)
                If oERPInfo(0, 4, iCount) = "RETRIEVE_BUNTID" Then
                    ' SQL
                    sMySelectQuery = oERPInfo(0, 0, iCount)
                    Exit For
                End If
            Next iCount
            If EmptyString(sMySelectQuery) Then
                Throw New Exception("Det må angis en SQL for å hente ut Bunt-ID fra Visma.")
            End If

            ' First pass over the file: only decides whether any payment in it qualifies, so that
            ' files with nothing to export are skipped entirely.
            For Each oBabelFile In oBabelFiles

                bBatchesexported = False

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments
                        ' Filter rule used in all three passes: without bMultiFiles every payment
                        ' qualifies; otherwise I_Account must equal sI_Account (or sI_Account is
                        ' empty) and, if the payment has a client number, it must equal sClientNo.
                        ' With Option Compare Text these string comparisons ignore case. Example:
                        ' sClientNo "12" accepts client "12" or an empty client number, but
                        ' rejects "13".
                        If Not bMultiFiles Then
                            bBatchesexported = True
                        Else
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bBatchesexported = True
                                    End If
                                Else
                                    bBatchesexported = True
                                End If
                            End If
                        End If
                        If bBatchesexported Then
                            Exit For
                        End If
                    Next oPayment
                    ' bBatchesexported is not reset per batch, so once one batch qualifies the
                    ' whole file is exported in the second pass.
                    If bBatchesexported Then
                        If bFirstpayment Then
                            ' Masse ting det bare skal gjøres første gang
                            ' Start a transaction
                            oMyDal.TEST_UseCommitFromOutside = True
                            ' The transaction is started once for the whole call, on the first
                            ' qualifying batch across all files; later files reuse it.
                            oMyDal.TEST_BeginTrans()
                            bFirstpayment = False
                            Exit For
                        End If
                    End If
                Next oBatch
                If bBatchesexported Then
                    lCounter = 0

                    ' Second pass: the same filter picks which batches are written, and
                    ' bFirstRecord is reset per batch so each gets its own bank record.
                    For Each oBatch In oBabelFile.Batches
                        bExportoClient = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoClient = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoClient = True
                                        End If
                                    Else
                                        bExportoClient = True
                                    End If
                                End If
                            End If
                            If bExportoClient Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoClient Then
                            bFirstRecord = False
                            For Each oPayment In oBatch.Payments
                                'XNET 06.02.2014 - New behaviour, do a check on invoiceamount before exporting. If it's 0 (most likely is) then do not export
                                bExportoBabel = False
                                ' Payments already flagged Exported, by an earlier call or by the
                                ' zero-amount rule below, are never written again.
                                If Not oPayment.Exported Then
                                    If Not bMultiFiles Then
                                        bExportoBabel = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportoBabel = True
                                                End If
                                            Else
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If
                                End If  ' If not oPayment.Exported

                                If bExportoBabel Then
                                    ' A payment with zero invoice amount that is not matched is
                                    ' flagged Exported without any row being written, so it is
                                    ' also skipped on later calls.
                                    If IsEqualAmount(0, oPayment.MON_InvoiceAmount) Then
                                        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
                                            bExportoBabel = False  ' do not export this payment
                                            oPayment.Exported = True
                                        End If
                                    End If
                                End If

                                If bExportoBabel Then
                                    sMySQL = "Function: WriteIxnevia"
                                    sMySQL = "Beneficiary's name: " & oPayment.E_Name & vbCrLf
                                    sMySQL = sMySQL & "Beneficiary's account: " & oPayment.E_Account & vbCrLf
                                    sMySQL = sMySQL & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                                    sMySQL = sMySQL & "Payer's account: " & oPayment.I_Account

                                    ' Looks the payer account up through the profile's FileSetups,
                                    ' Clients and Accounts; the first Account equal to I_Account
                                    ' supplies the GL account for the bank record and the client
                                    ' number. After the Exit For statements oClient still points
                                    ' at the matching client, which is what the builders receive.
                                    ' If VB_ProfileInUse is False, or no account matches,
                                    ' bCreditAccountFound stays False and error 12003 is raised.
                                    If oPayment.I_Account <> sOldCompany_Account Then
                                        bCreditAccountFound = False
                                        ' 03.07.2018 - have to fetch clientnumber also
                                        If oPayment.VB_ProfileInUse Then
                                            ' 18.03.2020 - ClientNo in the ERP-system are connected to SWIFT-accounts, not IBAN.
                                            ' Have changed to check Accounts.Account below
                                            bCreditAccountFound = False
                                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                'inner for-loop
                                                For Each oClient In oFileSetup.Clients
                                                    'most inner for-loop
                                                    For Each oaccount In oClient.Accounts

                                                        If oPayment.I_Account = oaccount.Account Then
                                                            ' Must have ClientNumber, do not use the one on the payment-level, but
                                                            ' the client-object we are in now
                                                            sCreditAccount = Trim$(oaccount.GLAccount)
                                                            sOldCompany_Account = oPayment.I_Account
                                                            sClientNumber = oClient.ClientNo
                                                            ' A new client number clears bFirstInvoice, forcing
                                                            ' a new bundle ID before the next final invoice is
                                                            ' written.
                                                            If sClientNumber <> sOldClientNo Then
                                                                sOldClientNo = sClientNumber
                                                                bFirstInvoice = False
                                                            End If
                                                            bCreditAccountFound = True
                                                            Exit For

                                                        End If
                                                    Next oaccount
                                                    If bCreditAccountFound Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bCreditAccountFound Then
                                                    Exit For
                                                End If
                                            Next oFileSetup
                                        End If

                                    End If
                                    If Not bCreditAccountFound Then
                                        ' Err.Raise throws, so control goes to the Catch block and
                                        ' the transaction is rolled back.
                                        Err.Raise(12003, "WriteIxnevia", LRS(12003))
                                    Else
                                        ' Write to J_Buntdata (Buntid i Visma)

                                        iFreeTextQualifier = 0
                                        ' sFreetext1 joins the first two low-qualifier rows of the
                                        ' original-match invoices with a space. Example: rows "Inv
                                        ' A", "Inv B", "Inv C" give "Inv A Inv B". The Exit For
                                        ' ends only the current invoice's row loop, but the
                                        ' counter already stops any further rows.
                                        sFreetext1 = ""
                                        ' New 03.02.2017 - use Matched ERP to specify freetext1 and 2
                                        For Each oInvoice In oPayment.Invoices
                                            ' Matched ERP, not SG or other bank-freetext
                                            If oInvoice.MATCH_Original Then
                                                For Each oFreeText In oInvoice.Freetexts
                                                    ' Only for BETFOR00
                                                    If oFreeText.Qualifier < 3 Then
                                                        iFreeTextQualifier = iFreeTextQualifier + 1
                                                        If iFreeTextQualifier = 1 Then
                                                            ' Fetch first freetext-row
                                                            sFreetext1 = RTrim$(oFreeText.Text)
                                                        ElseIf iFreeTextQualifier = 2 Then
                                                            ' Fetch second freetext-row
                                                            sFreetext1 = sFreetext1 & " " & RTrim$(oFreeText.Text)
                                                        Else
                                                            Exit For
                                                        End If
                                                    End If
                                                Next oFreeText
                                            End If
                                        Next oInvoice

                                        ' Only invoices flagged MATCH_Final produce rows; the
                                        ' payment is flagged Exported afterwards even if none of
                                        ' its invoices were final.
                                        For Each oInvoice In oPayment.Invoices
                                            ' First - write out
                                            If oInvoice.MATCH_Final Then
                                                If Not bFirstInvoice Then
                                                    ' Fetch next bundID
                                                    oMyDalSelect.SQL = sMySelectQuery.Replace("@BB_ClientNo", sClientNumber)

                                                    bFoundBundID = False
                                                    lBundID = -1
                                                    If oMyDalSelect.Reader_Execute(-1) Then
                                                        If oMyDalSelect.Reader_HasRows Then
                                                            Do While oMyDalSelect.Reader_ReadRecord
                                                                sBuntID = oMyDalSelect.Reader_GetField(0)
                                                                lBundID = CLng(sBuntID)
                                                                bFoundBundID = True
                                                                Exit Do
                                                            Loop
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & oMyDalSelect.ErrorMessage)
                                                    End If
                                                    ' No row, or a value below 1, aborts the export, so
                                                    ' every inserted row carries a positive bundle ID.
                                                    If lBundID < 1 Or Not bFoundBundID Then
                                                        Throw New Exception("PelnoVik har ikke funnet korrekt Bunt-ID.")
                                                    Else
                                                        bFirstInvoice = True
                                                    End If

                                                End If ' If Not bFirstInvoice Then

                                                ' The bank record is written once per batch, just
                                                ' before the first final invoice row of that batch,
                                                ' using the batch totals together with the current
                                                ' payment and client.
                                                If Not bFirstRecord Then
                                                    ' Add data from Payment
                                                    sMySQL = WriteIxneviaInsertPart()
                                                    ' Write the bankinformation which always are given only one time per batch
                                                    sMySQL = sMySQL & WriteIxneviaBankRecord(oBatch, oPayment, oClient, sCreditAccount, lBundID)

                                                    oMyDal.SQL = sMySQL
                                                    ' Each insert must report exactly one affected row;
                                                    ' a failed execute or any other count raises an
                                                    ' exception, which rolls back the whole transaction.
                                                    If oMyDal.ExecuteNonQuery Then
                                                        If oMyDal.RecordsAffected = 1 Then
                                                            ' OK
                                                        Else
                                                            Err.Raise(34222, "WriteIxnevia", "En uventet feil oppstod ved skriving av post til Ixnevia." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                                                    End If
                                                    bFirstRecord = True
                                                End If

                                                ' sFreetext2 starts from the payment-level text, and
                                                ' each row of this invoice with qualifier above 2 is
                                                ' put in front of it. Example: sFreetext1 "A" with
                                                ' rows "X" then "Y" gives "Y X A".
                                                sFreetext2 = sFreetext1

                                                For Each oFreeText In oInvoice.Freetexts
                                                    If oFreeText.Qualifier > 2 Then
                                                        sFreetext2 = RTrim$(oFreeText.Text) & " " & sFreetext2
                                                    End If
                                                Next oFreeText

                                                ' Builder choice: matched on invoice with a nonzero
                                                ' amount uses the detail record; open invoices write
                                                ' nothing; matched on GL uses the GL record; any
                                                ' other match type uses the customer record;
                                                ' unmatched invoices use the not-matched record. An
                                                ' empty sMySQL means no insert.
                                                sMySQL = ""
                                                ' Add matched/unmatched data from export file
                                                ' --------------------------------------------
                                                If oInvoice.MATCH_Matched Then
                                                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                        If Not IsEqualAmount(oInvoice.MON_InvoiceAmount, 0) Then
                                                            sMySQL = WriteIxneviaInsertPart()
                                                            sMySQL = sMySQL & WriteIxneviaDetailRecord(oPayment, oInvoice, BabelFiles.TypeofRecords.OCRonly, Trim$(Str(iTempcounter)), sFreetext2, oClient, oBabelFile.EDI_MessageNo, oMyDalSelect, lBundID)
                                                        End If
                                                    ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                        ' Do nothing
                                                    Else
                                                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                            sMySQL = WriteIxneviaInsertPart()
                                                            sMySQL = sMySQL & WriteIxneviaGLRecord(oPayment, oInvoice, BabelFiles.TypeofRecords.OCRonly, Trim$(Str(iTempcounter)), sFreetext2, oClient, oBabelFile.EDI_MessageNo, oMyDalSelect, lBundID)
                                                        Else
                                                            sMySQL = WriteIxneviaInsertPart()
                                                            sMySQL = sMySQL & WriteIxneviaCustomerRecord(oPayment, oInvoice, BabelFiles.TypeofRecords.OCRonly, Trim$(Str(iTempcounter)), sFreetext2, oClient, oBabelFile.EDI_MessageNo, oMyDalSelect, lBundID)
                                                        End If
                                                    End If
                                                Else
                                                    ' unmatched rows
                                                    sMySQL = WriteIxneviaInsertPart()
                                                    sMySQL = sMySQL & WriteIxneviaNotMatchedRecord(oPayment, oInvoice, BabelFiles.TypeofRecords.OCRonly, Trim$(Str(iTempcounter)), sFreetext2, oClient, oBabelFile.EDI_MessageNo, oMyDalSelect, lBundID)
                                                End If
                                                If Not EmptyString(sMySQL) Then
                                                    oMyDal.SQL = sMySQL
                                                    If oMyDal.ExecuteNonQuery Then
                                                        If oMyDal.RecordsAffected = 1 Then
                                                            ' OK
                                                        Else
                                                            Err.Raise(34222, "WriteIxnevia", "En uventet feil oppstod ved skriving av post til Ixnevia." & vbCrLf & "SQL: " & sMySQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                                        End If
                                                    Else
                                                        Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                                                    End If
                                                End If

                                            End If ' If oInvoice.MATCH_Final Then
                                        Next oInvoice

                                        '------------------------------------------

                                        oPayment.Exported = True
                                    End If
                                End If
                            Next oPayment ' End loop in Payment, SEQ:05
                        End If
                    Next oBatch 'End loop in Batch, SEQ:04

                End If
            Next oBabelFile

            ' Commit only when a transaction was actually begun; if nothing qualified, no
            ' transaction exists.
            If bFirstpayment Then
                ' Do nothing
            Else
                oMyDal.TEST_CommitTrans()
            End If


        Catch ex As Exception
            ' The rollback mirrors the commit condition. oPayment in the rethrown PaymentException
            ' is the payment being handled when the failure occurred.
            If bFirstpayment = False Then
                oMyDal.TEST_Rollback()
            End If
            Throw New Payment.PaymentException("Function: WriteIxnevia" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs after both success and failure, so both connections are always closed.
            If Not oClient Is Nothing Then
                oClient = Nothing
            End If
            If Not oaccount Is Nothing Then
                oaccount = Nothing
            End If
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            If Not oMyDalSelect Is Nothing Then
                oMyDalSelect.Close()
                oMyDalSelect = Nothing
            End If

        End Try

        ' True is only reached when no exception escaped; failures leave the function by the
        ' rethrow.
        Return True

    End Function
    ''' <summary>
    ''' Returns the fixed INSERT head with 22 columns, ending in "VALUES(". Every record builder
    ''' must supply exactly 22 values in this order and close the parenthesis.
    ''' </summary>
    Private Function WriteIxneviaInsertPart() As String
        Dim sMySQL As String = ""

        sMySQL = "INSERT INTO [Kontorer].[dbo].[J_Buntdata] ("
        sMySQL = sMySQL & "[Buntid] "
        sMySQL = sMySQL & ",[Belop] "
        sMySQL = sMySQL & ",[Tekst] "
        sMySQL = sMySQL & ",[Motpost] "
        sMySQL = sMySQL & ",[Posteringsdato] "
        sMySQL = sMySQL & ",[Bilagsdato] "
        sMySQL = sMySQL & ",[Forfallsdato] "
        sMySQL = sMySQL & ",[Bilagsart] "
        sMySQL = sMySQL & ",[Debet] "
        sMySQL = sMySQL & ",[Kredit] "
        sMySQL = sMySQL & ",[Bilagsnummer] "
        sMySQL = sMySQL & ",[Saksnummer] "
        sMySQL = sMySQL & ",[Kontraktid] "
        sMySQL = sMySQL & ",[MVAKode] "
        sMySQL = sMySQL & ",[MeglerId] "
        sMySQL = sMySQL & ",[Extracost1] "
        sMySQL = sMySQL & ",[Extracost2] "
        sMySQL = sMySQL & ",[Extracost3] "
        sMySQL = sMySQL & ",[Extracost4] "
        sMySQL = sMySQL & ",[KID] "
        sMySQL = sMySQL & ",[Behandlet] "
        sMySQL = sMySQL & ",[Buntstatus] "
        sMySQL = sMySQL & ") VALUES("

        WriteIxneviaInsertPart = sMySQL

    End Function
    '********************************** Banktransaksjon  *********************************
    Private Function WriteIxneviaBankRecord(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oClient As Client, ByVal sGLAccount As String, ByVal lBuntID As Long) As String
        ' Builds the VALUES part of the batch-level bank row. The amount is the absolute batch
        ' MON_InvoiceAmount from ConvertFromAmountToString with "." as decimal separator, followed
        ' by four literal zeros. The GL account goes into Debet unquoted, and Kredit is 0.
        Dim sMySQL As String

        sMySQL = ""

        ' Buntid
        sMySQL = lBuntID.ToString & ", "
        ' Beløp på buntnivå, men ikke poster uten betaling
        sMySQL = sMySQL & ConvertFromAmountToString(System.Math.Abs(oBatch.MON_InvoiceAmount), "", ".") & "0000, "
        ' 1 - Tekst
        If Len(oBatch.REF_Bank) > 40 Then
            sMySQL = sMySQL & "'Bankref.: " & Replace(Left(oBatch.REF_Bank, 40), "'", "''") & "', "
        Else
            sMySQL = sMySQL & "'Bankref.: " & Replace(Trim(oBatch.REF_Bank), "'", "''") & "', "
        End If
        ' Motpost
        sMySQL = sMySQL & "0, "
        ' 6 Dato posteringsdato - dd.mm.yyyy - strict format
        If RunTime() Then
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
            ' Dato Bilag
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
            ' Dato  Forfall
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
        Else
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099', "
            ' Dato Bilag
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099', "
            ' Dato  Forfall
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099', "
        End If
        ' Bilagsart
        sMySQL = sMySQL & "109, "
        ' Debit - er alltid satt
        sMySQL = sMySQL & sGLAccount & ", "
        ' Kredit - settes ikke
        sMySQL = sMySQL & "0, "
        ' Bilagsnummer
        sMySQL = sMySQL & IxneviaNumericValue(oPayment.VoucherNo) & ", "
        ' Saksnummer
        sMySQL = sMySQL & "0, "
        ' Kontraktid
        sMySQL = sMySQL & "0, "
        ' MVAKode
        sMySQL = sMySQL & "0, "
        ' MeglerID
        sMySQL = sMySQL & "0, "
        ' Extracost1
        sMySQL = sMySQL & "0, "
        ' Extracost2
        sMySQL = sMySQL & "6, "
        ' Extracost3
        sMySQL = sMySQL & "0, "
        ' Extracost4
        sMySQL = sMySQL & "0, "
        ' KID
        sMySQL = sMySQL & "'',"
        ' Behandlet
        sMySQL = sMySQL & "0, "
        ' Buntstatus
        sMySQL = sMySQL & "-1)"

        WriteIxneviaBankRecord = sMySQL

    End Function
    ''' <summary>
    ''' Builds the VALUES part for an invoice matched on invoice. The amount is written as an
    ''' absolute value, so its sign is carried only by which of Debet or Kredit gets the customer
    ''' number.
    ''' </summary>
    Private Function WriteIxneviaDetailRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal eTypeofRecords As BabelFiles.TypeofRecords, ByVal sInvoiceCounter As String, ByVal sFreetext As String, ByVal oClient As Client, ByVal sMessageID As String, ByVal oMySelectDAL As DAL, ByVal lBuntID As Long) As String
        ' Returns one InvoiceRecord for Ixnevia BankAccess

        Dim sMySQL As String
        ' Positions of the first and second "#" in MyField, used to cut out Saksnummer. Example:
        ' "AB#123#X" gives iStartPos 3 and iNextPos 7, so Mid(MyField, 4, 3) yields "123". With no
        ' "#" both stay 0 and the whole field is used; with one, as in "#55", the text after it
        ' ("55") is used.
        Dim iStartPos As Short
        Dim iNextPos As Short

        iStartPos = 0
        iNextPos = 0
        If InStr(1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
            iStartPos = CShort(InStr(1, oInvoice.MyField, "#", CompareMethod.Text))
        End If

        If InStr(iStartPos + 1, oInvoice.MyField, "#", CompareMethod.Text) > 0 Then
            iNextPos = CShort(InStr(iStartPos + 1, oInvoice.MyField, "#", CompareMethod.Text))
        End If

        sMySQL = ""

        ' Buntid
        sMySQL = lBuntID.ToString & ", "
        ' Beløp på fakturanivå
        sMySQL = sMySQL & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & "0000, "
        ' 1 - Tekst 50T
        If Len(sFreetext) > 50 Then
            sMySQL = sMySQL & "'" & Replace(Left(sFreetext, 50), "'", "''") & "', "
        Else
            sMySQL = sMySQL & "'" & Replace(Trim(sFreetext), "'", "''") & "', "
        End If
        ' Motpost
        sMySQL = sMySQL & IxneviaNumericValue(oInvoice.MATCH_ID) & ", "
        ' 6 Dato posteringsdato - dd.mm.yyyy - strict format
        If RunTime() Then
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
            ' Dato bilag
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
            ' Dato  Forfall
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & "', "
        Else
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099', "
            ' Dato bilag
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099', "
            ' Dato  Forfall
            sMySQL = sMySQL & "'" & Format(StringToDate(oPayment.DATE_Payment), "dd.MM") & ".2099', "
        End If
        ' Bilagsart
        sMySQL = sMySQL & "109, "
        ' Debet / Kredit
        If oInvoice.MON_InvoiceAmount < 0 Then
            ' Negativt beløp - kundenr i debet
            sMySQL = sMySQL & IxneviaNumericValue(oInvoice.CustomerNo) & ", "
            sMySQL = sMySQL & "0, "
        Else
            ' Positivt beløp - kundenr i kredit
            sMySQL = sMySQL & "0, "
            sMySQL = sMySQL & IxneviaNumericValue(oInvoice.CustomerNo) & ", "
        End If
        ' Bilagsnummer
        sMySQL = sMySQL & IxneviaNumericValue(oPayment.VoucherNo) & ", "
        ' Saksnummer
        If iStartPos > 0 Then
            If iNextPos > 0 Then
                ' Extract sublines
                sMySQL = sMySQL & IxneviaNumericValue(Mid(oInvoice.MyField, iStartPos + 1, iNextPos - iStartPos - 1)) & ", "
            Else
                sMySQL = sMySQL & IxneviaNumericValue(Mid(oInvoice.MyField, iStartPos + 1)) & ", "
            End If
        Else
            sMySQL = sMySQL & IxneviaNumericValue(oInvoice.MyField) & ", "
        End If
        ' Kontraktid
        If Not EmptyString(oInvoice.MyField3) Then
            sMySQL = sMySQL & IxneviaNumericValue(oInvoice.MyField3) & ", "
        Else
            If Not EmptyString(oInvoice.CustomerNo) Then
                If oInvoice.CustomerNo.Trim.Length > 2 Then
                    If oInvoice.CustomerNo.Trim.Substring(0, 1) = "1" Then
                        sMySQL = sMySQL & IxneviaNumericValue(Mid(oInvoice.CustomerNo.Trim, 2)) & ","
                    ElseIf oInvoice.CustomerNo.Trim.Substring(0, 1) = "5" Then
                        sMySQL = sMySQL & "1" & IxneviaNumericValue(Mid(oInvoice.CustomerNo.Trim, 2)) & ","
                    Else
                        sMySQL = sMySQL & IxneviaNumericValue(oInvoice.CustomerNo) & ","
                    End If
                Else
                    sMySQL = sMySQL & IxneviaNumericValue(oInvoice.CustomerNo) & ","
                End If

            Else
                sMySQL = sMySQL & ","
            End If
        End If
        ' MVAKode
        sMySQL = sMySQL & "0, "
        ' MeglerID
        sMySQL = sMySQL & "0, "
        ' Extracost1
        sMySQL = sMySQL & "0, "
        ' Extracost2
        sMySQL = sMySQL & "6, "
        ' Extracost3
        sMySQL = sMySQL & "0, "
        ' Extracost4
        sMySQL = sMySQL & "0, "
        ' KID
        If IsOCR(oPayment.PayCode) Then
            sMySQL = sMySQL & "'" & Replace(Trim(oInvoice.Unique_Id), "'", "''") & "', "
        Else
            sMySQL = sMySQL & "'', "
        End If
        ' Behandlet
        sMySQL = sMySQL & "0, "
        ' Buntstatus
        sMySQL = sMySQL & "-1)"

        WriteIxneviaDetailRecord = sMySQL

    End Function
    ''' <summary>
    ''' Checks that a field is a plain invariant-culture number, allowing only a leading sign and a
    ''' decimal point, and returns the trimmed text itself rather than a reformatted value, so "007"
    ''' stays "007".
    ''' </summary>
    Private Function IxneviaNumericValue(ByVal sValue As String) As String
        Dim sTrimmed As String = Trim(sValue)
        Dim dValue As Decimal
        ' Empty input fails the parse, as do thousands separators or a comma decimal. Examples: "
        ' -12.5 " returns "-12.5", while "1,5", "1e3" and "" throw. The exception reaches
        ' WriteIxnevia's Catch block and rolls back the transaction.
        If Not Decimal.TryParse(sTrimmed, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, System.Globalization.CultureInfo.InvariantCulture, dValue) Then
            Throw New Exception("Ugyldig tallverdi: " & sTrimmed)
        End If
        Return sTrimmed
    End Function

End Module
