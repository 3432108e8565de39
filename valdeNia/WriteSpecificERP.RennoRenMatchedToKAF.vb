' Writes already matched payments into the PreMatchImport table of an ERP database: at most one
' bank record per batch, plus one customer record for each matched invoice. The public function
' first loads all currency rates, using an SQL taken from the database profile. If no account is
' passed in, it then checks that the receiving account of every payment exists in the profile's
' file setups. Next it walks files, batches and payments for the given client, finds the GL
' account and rate for each payment, and runs the INSERT strings built by the two private builders
' inside one transaction. Payments and invoices are flagged exported as they are handled, and any
' failure rolls the transaction back and is rethrown as a PaymentException.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports valdeNia.Invoice
Imports valdeNia.BabelFile
Imports valdeNia.DataAccess

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Write KAF records for payments already matched
    ''' Data is written to tmp2 in KAF2006 in table PreMatchImport
    ''' </summary>
    ''' <param name="oBabelFiles">Collection of BabelFile objects which holds data for payments, invoices etc</param>
    ''' <param name="iFormat_ID">Internal format ID</param>
    ''' <param name="sI_Account">Our account number</param>
    ''' <param name="sClientNo">ClientNumber. Only used to secure uniqueness of voucherno</param>
    ''' <returns>Boolean. True if evrything is ok. If not an Error is raised som goes up to Main</returns>
    ''' <remarks></remarks>
    Public Function WriteRennoRen_MatchedToKAF(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim oFileSetup As valdeNia.FileSetup
        ' Used as the loop counter when scanning the profile info array, and reset again before
        ' the batch loop.
        Dim i As Double
        Dim ii As Integer
        Dim bContinue As Boolean
        Dim bAccountFound As Boolean
        Dim bFileSetupFound As Boolean
        Dim bBatchFound As Boolean
        Dim bPaymentFound As Boolean
        Dim sVoucherNo As String
        Dim sAccount As String
        Dim sGLAccount As String
        Dim iFreetextNumber As Short
        Dim sFreetext As String
        Dim sPaymentText As String
        Dim nVoucherNo As Double
        Dim sLastUsedKAFAccount As String
        Dim bFirstRecordWritten As Boolean
        Dim bTransactionIsStarted As Boolean
        Dim sTmpString As String
        ' In-memory rate table with three rows: currency code, rate, and date with its dashes
        ' removed. It starts with a single empty column, and the reader loop below grows it.
        Dim aExchRate(2, 0) As Object
        Dim nExchRate As Double
        ' Two separate connections are used: the rate connection only reads, while the payment
        ' connection carries the transaction holding every INSERT.
        Dim DALzenreVik_Exch As DAL = Nothing
        Dim DALzenreVik_Pay As DAL = Nothing
        Dim sLocateString As String
        Dim nFoundPosition As Double
        Dim sSQL As String
        Dim sExchrateSQL As String = ""

        Try

            bFirstRecordWritten = False
            bFileSetupFound = True
            sLastUsedKAFAccount = Nothing

            ' Set up database
            DALzenreVik_Exch = New DAL()
            DALzenreVik_Exch.TypeOfDB = DAL.DatabaseType.ERPDB
            DALzenreVik_Exch.Company_ID = "1"
            DALzenreVik_Exch.DBProfile_ID = 1
            If DALzenreVik_Exch.ConnectToDB() = False Then
                Throw New Exception(DALzenreVik_Exch.ErrorMessage)
            End If

            ' The scan below looks along the third dimension for the entry whose index-4 field is
            ' KAF_CURRENCY, and takes the SQL text from index 0 of that entry.
            Dim aERPDBInfo(,,) As String = bb_utils.GetERPDBInfo(1, 5, -1)
            ' Get DaLAYER / DBaccess Infor from DBProfile
            For i = 0 To aERPDBInfo.GetUpperBound(2)
                If aERPDBInfo(0, 4, i) = "KAF_CURRENCY" Then
                    sExchrateSQL = aERPDBInfo(0, 0, i)
                    Exit For
                End If
            Next i
            ' The run cannot go on without a rate query, so a missing entry stops it before any
            ' row is written.
            If vb_Utils.EmptyString(sExchrateSQL) Then
                Throw New Exception("Det må angis en SQL for å hente ut valutakurser ")
            End If

            DALzenreVik_Exch.SQL = sExchrateSQL
            ' Reader or execute failure throws, and the Catch turns it into a PaymentException. No
            ' transaction has been started yet, so there is nothing to roll back.
            If DALzenreVik_Exch.Reader_Execute(-1) Then
                If DALzenreVik_Exch.Reader_HasRows Then
                    ' Fill an array with all currencies and excahnge rates;
                    Do While DALzenreVik_Exch.Reader_ReadRecord
                        ' The array starts with one unfilled column. The first row fills it, and
                        ' each later row appends a column. With no rows it stays unfilled, and
                        ' no lookup finds a rate.
                        If aExchRate(0, 0) <> "" Then
                            ReDim Preserve aExchRate(2, UBound(aExchRate, 2) + 1)
                        End If
                        aExchRate(0, UBound(aExchRate, 2)) = DALzenreVik_Exch.Reader_GetString("valutakod", True)
                        aExchRate(1, UBound(aExchRate, 2)) = DALzenreVik_Exch.Reader_GetString("kurs", True)
                        ' Dates are stored without dashes, so a value in the form YYYY-MM-DD is
                        ' kept as YYYYMMDD for later lookups.
                        aExchRate(2, UBound(aExchRate, 2)) = Replace(DALzenreVik_Exch.Reader_GetString("datum", True), "-", "")
                    Loop
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & DALzenreVik_Exch.ErrorMessage)
            End If

            ' Find the account in setup that is connected to this receiving account
            ' If sI_Account is not given in, then verify that the account
            ' exists in this format:
            If vb_Utils.EmptyString(sI_Account) Then
                ' Check pass, run only when the caller gives no account. Every payment's I_Account
                ' must match an Account under some client of some file setup in the file's
                ' profile, otherwise error 12003 is raised with that account in the message.
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments

                            ' sLastUsedKAFAccount caches the last account found, so a run of
                            ' payments on the same account is searched only once. Under Option
                            ' Compare Text this comparison ignores case.
                            If oPayment.I_Account <> sLastUsedKAFAccount Then
                                bAccountFound = False
                                ' First time we find the account, test if it exists in this format
                                For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                    For Each oClient In oFileSetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If oPayment.I_Account = oaccount.Account Then
                                                sLastUsedKAFAccount = oPayment.I_Account
                                                bAccountFound = True
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bAccountFound Then
                                            Exit For
                                        End If
                                    Next oClient
                                    If bAccountFound Then
                                        Exit For
                                    End If
                                Next oFileSetup
                            End If
                            If Not bAccountFound Then
                                'XNET 22.09.2010 - Added sI_Account in message
                                Err.Raise(12003, "WriteRennoRen_MatchedToKAF", LRS(12003, oPayment.I_Account, Nothing, Nothing))

                                ' 13.02.2018 not sure we can do more control over nr of payments in each file

                            End If

                        Next oPayment ' payment
                    Next oBatch ' batch
                Next oBabelFile
            End If

            ' The cache is cleared so that the first payment of the writing pass always performs
            ' its own GL account lookup.
            sLastUsedKAFAccount = Nothing
            bTransactionIsStarted = False
            'Get a connection to the database
            DALzenreVik_Pay = New DAL()
            DALzenreVik_Pay.TypeOfDB = DAL.DatabaseType.ERPDB
            DALzenreVik_Pay.Company_ID = "1"
            DALzenreVik_Pay.DBProfile_ID = 1

            If DALzenreVik_Pay.ConnectToDB() = False Then
                Throw New Exception(DALzenreVik_Pay.ErrorMessage)
            End If

            ' bContinue marks whether this file holds at least one payment for sClientNo. A
            ' payment with an empty VB_ClientNo counts as belonging to any client. Once set, the
            ' flag stays True for the rest of the file.
            For Each oBabelFile In oBabelFiles
                bContinue = False
                ' Sjekk om vi har batch(es) som er lik BreakField
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Len(oPayment.VB_ClientNo) > 0 Then
                            If oPayment.VB_ClientNo = sClientNo Then
                                bContinue = True
                            End If
                        Else
                            bContinue = True
                        End If
                        If bContinue Then
                            Exit For
                        End If
                    Next oPayment
                    If bContinue Then
                        If bTransactionIsStarted = False Then
                            ' The transaction is opened only once, on the first file that has a
                            ' qualifying payment. Every INSERT from all later files joins it and
                            ' is committed at the end or rolled back in the Catch.
                            DALzenreVik_Pay.TEST_UseCommitFromOutside = True
                            DALzenreVik_Pay.TEST_BeginTrans()
                            bTransactionIsStarted = True
                            Exit For
                        End If
                    End If
                Next oBatch
                If bContinue Then
                    i = 0

                    For Each oBatch In oBabelFile.Batches
                        '-----------------------------
                        bBatchFound = False
                        ' Same client test as above, but per batch. Batches without a payment for
                        ' this client get no records, though they still reach the sequence-number
                        ' step further down.
                        For Each oPayment In oBatch.Payments
                            If Len(oPayment.VB_ClientNo) > 0 Then
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bBatchFound = True
                                End If
                            Else
                                bBatchFound = True
                            End If
                            If bBatchFound Then
                                Exit For
                            End If
                        Next oPayment
                        '---- end new code for UseBatchID
                        If bBatchFound Then
                            ' Resetting this flag per batch means each qualifying batch gets one
                            ' bank record, written when its first qualifying payment is handled.
                            bFirstRecordWritten = False

                            For Each oPayment In oBatch.Payments
                                bPaymentFound = False
                                ' Payments already flagged exported are skipped, so a repeated run
                                ' does not insert their rows again.
                                If Not oPayment.Exported Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bPaymentFound = True
                                        End If
                                    Else
                                        bPaymentFound = True
                                    End If
                                End If

                                If bPaymentFound Then
                                    'Collect payment information as a text
                                    sPaymentText = "Function: WriteZenreVik_MatchedToKAF"
                                    ' Summary of the payment with the amount in major units and a
                                    ' decimal comma. For example, 123456 gives Str " 1234.56",
                                    ' which LTrim and Replace turn into "1234,56".
                                    sPaymentText = "Beneficiary's name: " & oPayment.E_Name & vbCrLf
                                    sPaymentText = sPaymentText & "Beneficiary's account: " & oPayment.E_Account & vbCrLf
                                    sPaymentText = sPaymentText & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                                    sPaymentText = sPaymentText & "Payer's account: " & oPayment.I_Account


                                    ' For each payment, find GLAccount:
                                    ' KAF is booked into the account used for exporting KAF:
                                    ' Check if stored account against current account

                                    'Added the test on Accountno. 21.07.2016
                                    If oPayment.I_Account <> sLastUsedKAFAccount Then

                                        ' A lookup only happens when the account differs from the
                                        ' cached one. Otherwise sGLAccount and bAccountFound keep
                                        ' the values of the previous payment. Because sI_Account
                                        ' is ByRef, the caller's variable ends up holding the last
                                        ' account looked up.
                                        If oPayment.VB_ProfileInUse Then
                                            'Bruke profile
                                            sI_Account = oPayment.I_Account

                                            ' Find GLAccount
                                            bAccountFound = False
                                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If sI_Account = oaccount.Account Then
                                                            ' The GL account is trimmed here, and the bank
                                                            ' record stores it in kontonr.
                                                            sGLAccount = Trim(oaccount.GLAccount)
                                                            sLastUsedKAFAccount = oPayment.I_Account
                                                            bAccountFound = True
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bAccountFound Then
                                                    Exit For
                                                End If
                                            Next oFileSetup

                                        End If

                                    End If

                                    ' Error 12003 again, this time without the account in the
                                    ' message, when no setup account matches the payment's
                                    ' account.
                                    If Not bAccountFound Then
                                        Err.Raise(12003, "WriteRennoRen_MatchedToKAF", LRS(12003, Nothing, Nothing, Nothing))
                                    End If

                                    ' The rate is fetched per payment from the rate table and the
                                    ' payment. The same rate is used for the bank record and all
                                    ' customer records of this payment.
                                    nExchRate = RennoRenExchRate(aExchRate, oPayment)


                                    If Not bFirstRecordWritten Then

                                        'Send the KAFGLBankRecord to the database
                                        sSQL = WriteRennoRen_KAFGLBankRecord(oBatch, oPayment, sVoucherNo, sGLAccount, nExchRate)
                                        DALzenreVik_Pay.SQL = sSQL
                                        ' Two kinds of failure are handled differently. A failed
                                        ' execute throws the DAL error message, while a row count
                                        ' other than 1 raises error 34222 with the SQL text. Both
                                        ' reach the Catch and roll everything back.
                                        If DALzenreVik_Pay.ExecuteNonQuery Then
                                            If DALzenreVik_Pay.RecordsAffected = 1 Then

                                                'All is well so far
                                            Else
                                                Err.Raise(34222, "WriteEroFinans_MatchedToKAF", "SQL: Could not INSERT into KAF (GLBankRecord)" & vbCrLf & "SQL: " & sSQL & vbCrLf & vbCrLf & "PelnoVik avbryts!")

                                            End If
                                        Else
                                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & DALzenreVik_Pay.ErrorMessage)
                                        End If
                                        '-----------------------

                                        bFirstRecordWritten = True
                                    End If


                                    'Send one KAFCustomerRecord for each unpaid invoice
                                    iFreetextNumber = 0
                                    ' Always use first two qualifiers as Freetext (max 60 characters)
                                    sFreetext = ""
                                    ' Text collection goes across all invoices flagged
                                    ' MATCH_Original. Only the first two texts with qualifier
                                    ' below 3 are used, joined by a space. For example, "A  ", "B"
                                    ' and "C" give "A B". Exit For leaves only the current
                                    ' invoice's loop, but the counter keeps later invoices from
                                    ' adding text.
                                    For Each oInvoice In oPayment.Invoices
                                        'If we have several invoices, use only Matched invoices in line above
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier < 3 Then
                                                    iFreetextNumber = iFreetextNumber + 1
                                                    If iFreetextNumber = 1 Then
                                                        sFreetext = RTrim$(oFreetext.Text)
                                                    ElseIf iFreetextNumber = 2 Then
                                                        sFreetext = sFreetext & " " & RTrim$(oFreetext.Text)
                                                    Else
                                                        Exit For
                                                    End If
                                                End If
                                            Next oFreetext
                                        End If
                                    Next oInvoice
                                    ' A payment with a zero amount gets no customer records, and
                                    ' its Exported flag is left as it was.
                                    If oPayment.MON_InvoiceAmount <> 0 Then


                                        For Each oInvoice In oPayment.Invoices
                                            'Solution 1.a :
                                            'Differences and roundings are not written

                                            If oInvoice.MATCH_Final And oInvoice.MATCH_Matched Then
                                                ' Difference and rounding lines get no row but are
                                                ' flagged exported, so they do not keep the payment
                                                ' unexported.
                                                If oInvoice.MATCH_ID.ToUpper = "DIFFERENCER" Or oInvoice.MATCH_ID.ToUpper = "AVRUNDNING" Then
                                                    oInvoice.Exported = True
                                                Else
                                                    'Solution 1.b :
                                                    If oInvoice.MATCH_ID = "EJAVSTEMDA" Then
                                                        ' Don't write it
                                                    Else
                                                        ' Don't use all freetexts, only those > qualifier 2
                                                        sTmpString = sFreetext ' initialize sTmp with all qualifier 1 and 2
                                                        ' Each text with qualifier above 2 is put in front
                                                        ' of the string built so far, so they end up in
                                                        ' reverse order. For example, base "A B" with texts
                                                        ' "X" then "Y" gives "Y X A B".
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If oFreetext.Qualifier > 2 Then
                                                                sTmpString = RTrim$(oFreetext.Text) & " " & sTmpString
                                                            End If
                                                        Next oFreetext

                                                        If oInvoice.MATCH_Matched Then
                                                            'Write the record
                                                            sSQL = WriteRennoRen_KAFCustomerRecord(oPayment, oInvoice, sGLAccount, sTmpString, sVoucherNo, nExchRate)
                                                            ' write to KAF2006
                                                            DALzenreVik_Pay.SQL = sSQL
                                                            ' Same checks as for the bank record: an execute
                                                            ' failure throws, and a row count other than 1
                                                            ' raises 34222, so a failed invoice insert undoes
                                                            ' the whole run.
                                                            If DALzenreVik_Pay.ExecuteNonQuery Then
                                                                If DALzenreVik_Pay.RecordsAffected = 1 Then

                                                                    'All is well so far
                                                                Else
                                                                    'xnet 26.08.2010
                                                                    Err.Raise(34222, "WriteRennoRen_MatchedToKAF", "SQL: Could not INSERT into KAF (CustomerRecord)" & vbCrLf & "SQL: " & sSQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                                                End If
                                                            Else
                                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & DALzenreVik_Pay.ErrorMessage)
                                                            End If
                                                        End If
                                                    End If
                                                End If 'Not exportet
                                                ' Reached by every final matched invoice, whether it
                                                ' was written, skipped as unmatched, or treated as a
                                                ' difference or rounding line.
                                                oInvoice.Exported = True
                                            End If

                                        Next oInvoice
                                        ' The payment counts as exported only if every one of its
                                        ' final invoices was marked exported. One final invoice
                                        ' that is not matched leaves the payment unexported.
                                        oPayment.Exported = True
                                        ' at last - make sure the payment is set to exported
                                        For Each oInvoice In oPayment.Invoices
                                            ' A single final invoice still not flagged exported
                                            ' clears the payment flag. Non-final invoices are
                                            ' ignored in this check.
                                            If oInvoice.MATCH_Final And Not oInvoice.Exported Then
                                                oPayment.Exported = False
                                                Exit For
                                            End If
                                        Next oInvoice
                                    End If

                                End If
                            Next oPayment
                        End If
                        ' then we have to apply the new seqno etc.
                        If oBatch.VB_ProfileInUse Then
                            'Bruker profile:
                            Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                ' This step runs per batch, for every batch whose profile is in
                                ' use. It picks the behaviour from the SeqnoType of file setup
                                ' iFormat_ID. In this branch nVoucherNo is stored as SeqNoTotal,
                                ' and the profile and setup are flagged so the change can be
                                ' saved.
                                Case BabelFiles.SeqnoType.PerFilesetup
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nVoucherNo
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
                                Case BabelFiles.SeqnoType.PerClient
                                    ' The number is padded with zeros to five digits, so 42
                                    ' becomes "00042". It is stored on oClient, which holds
                                    ' whichever client the latest account search left in it.
                                    ' Nothing is stored when that variable is Nothing.
                                    sVoucherNo = PadLeft(Trim(Str(nVoucherNo)), 5, "0")
                                    If Not oClient Is Nothing Then
                                        oClient.VoucherNo = sVoucherNo
                                        oClient.Status = Profile.CollectionStatus.Changed
                                        oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                        oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                                    End If
                                ' Any other sequence type stops the run with error 12002, and the
                                ' Catch rolls the transaction back.
                                Case Else
                                    Err.Raise(12002, "WriteRennoRen_MatchedToKAF", LRS(12002, "", "", Nothing))
                            End Select
                        End If
                    Next oBatch

                End If
            Next oBabelFile

            ' If no file had a payment for this client, no transaction was opened, nothing was
            ' inserted and nothing is committed.
            If bTransactionIsStarted = True Then
                DALzenreVik_Pay.TEST_CommitTrans()
            End If

        Catch ex As Exception

            If bTransactionIsStarted = True Then
                DALzenreVik_Pay.TEST_Rollback()
            End If

            ' Err.Raise errors land here too, since they are thrown as exceptions. oPayment is the
            ' last payment visited and is Nothing if the failure came before any payment loop.
            Throw New Payment.PaymentException("WriteRennoRen_MatchedToKAF" & vbCrLf & ex.Message, ex, oPayment, "", "")

        Finally

            If Not oClient Is Nothing Then
                oClient = Nothing
            End If
            If Not oaccount Is Nothing Then
                oaccount = Nothing
            End If
            ' Both connections are closed on success and on failure. The rate connection stays
            ' open for the whole run even though it is only read at the start.
            If Not DALzenreVik_Pay Is Nothing Then
                DALzenreVik_Pay.Close()
                DALzenreVik_Pay = Nothing
            End If
            If Not DALzenreVik_Exch Is Nothing Then
                DALzenreVik_Exch.Close()
                DALzenreVik_Exch = Nothing
            End If

        End Try


        ' Only reached on success. Every failure leaves the function through the rethrow in the
        ' Catch.
        Return True

    End Function

    ''Outdated, but keep for now
    Private Function WriteRennoRenInsertPart() As String
        ' Column header for PreMatchImport that also lists status_datum and status_tilgodo. The
        ' two record builders below leave those columns out, so this text does not match their
        ' value lists.
        Dim sSQL As String = ""
        sSQL = "INSERT INTO [PreMatchImport] ("
        sSQL = sSQL & "[lopnummer] "
        sSQL = sSQL & ",[kontokod] "
        sSQL = sSQL & ",[manuell] "
        sSQL = sSQL & ",[avstamt] "
        sSQL = sSQL & ",[vernr] "
        sSQL = sSQL & ",[bokf_datum] "
        sSQL = sSQL & ",[kontonr] " 'Gl-konto
        sSQL = sSQL & ",[belopp_valuta] "
        sSQL = sSQL & ",[belopp] "
        sSQL = sSQL & ",[fortecken] "
        sSQL = sSQL & ",[fakturanr] "
        sSQL = sSQL & ",[kid] "
        sSQL = sSQL & ",[text1] "
        sSQL = sSQL & ",[namn] "
        sSQL = sSQL & ",[text2] "
        sSQL = sSQL & ",[extra] "
        sSQL = sSQL & ",[ack] "
        sSQL = sSQL & ",[aek] "
        sSQL = sSQL & ",[acd] "
        sSQL = sSQL & ",[bet_kontonr] "
        sSQL = sSQL & ",[status] "
        sSQL = sSQL & ",[status_datum] "
        sSQL = sSQL & ",[status_tilgodo] "
        sSQL = sSQL & ",[betalsatt] "
        sSQL = sSQL & ",[belopp_ursprung] "
        sSQL = sSQL & ",[valutakod] "
        sSQL = sSQL & ",[kurs] "
        sSQL = sSQL & ") VALUES("
        Return sSQL
    End Function

    ''' <summary>
    ''' Builds the INSERT for the bank side of a batch: kontokod B, lopnummer 0, the batch total
    ''' converted with the payment's rate, and empty invoice and name fields. Values are written as
    ''' literals in the SQL text, with single quotes doubled inside text values.
    ''' </summary>
    Private Function WriteRennoRen_KAFGLBankRecord(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal sVoucherNo As String, ByVal sGLAccount As String, ByRef nExchRate As Double) As String
        Dim sSQL As String = ""
        Dim nAmount As Double = 0
        Dim sPaymentType As String = ""
        Dim sAccountField As String = ""

        '----------------------------------------------------------------
        ' ----- INITIALIZE THE SQL STRING -----
        ' ------------------------------------
        sSQL = "INSERT INTO [PreMatchImport] ("
        sSQL = sSQL & "[lopnummer] "
        sSQL = sSQL & ",[kontokod] "
        sSQL = sSQL & ",[manuell] "
        sSQL = sSQL & ",[avstamt] "
        sSQL = sSQL & ",[vernr] "
        sSQL = sSQL & ",[bokf_datum] "
        sSQL = sSQL & ",[kontonr] " 'Gl-konto
        sSQL = sSQL & ",[belopp_valuta] "
        sSQL = sSQL & ",[belopp] "
        sSQL = sSQL & ",[fortecken] "
        sSQL = sSQL & ",[fakturanr] "
        sSQL = sSQL & ",[kid] "
        sSQL = sSQL & ",[text1] "
        sSQL = sSQL & ",[namn] "
        sSQL = sSQL & ",[text2] "
        sSQL = sSQL & ",[extra] "
        sSQL = sSQL & ",[ack] "
        sSQL = sSQL & ",[aek] "
        sSQL = sSQL & ",[acd] "
        sSQL = sSQL & ",[bet_kontonr] "
        sSQL = sSQL & ",[status] "
        sSQL = sSQL & ",[betalsatt] "
        sSQL = sSQL & ",[belopp_ursprung] "
        sSQL = sSQL & ",[valutakod] "
        sSQL = sSQL & ",[kurs] "
        sSQL = sSQL & ") VALUES("

        ' ----- Each line of data into a field -----
        '---------------------------------------------------------------
        sSQL = sSQL & "0" '[lopnummer]
        sSQL = sSQL & ", 'B'"  '[kontokod]
        sSQL = sSQL & ", ''"  '[manuell]
        sSQL = sSQL & ", ''"  '[avstamt]
        ' An empty voucher number passed in falls back to the payment's own VoucherNo, trimmed.
        If vb_Utils.EmptyString(sVoucherNo) Then
            sSQL = sSQL & ", '" & Replace(oPayment.VoucherNo.Trim, "'", "''") & "'" '[vernr]
        Else
            sSQL = sSQL & ",'" & Replace(sVoucherNo.Trim, "'", "''") & "'" '[vernr]
        End If

        sAccountField = ""
        ' "19900101" is treated as an unset date. The value date is preferred, then the payment
        ' date, then today. The customer record tries these two dates in the opposite order.
        If oPayment.DATE_Value <> "19900101" Then
            sAccountField = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            sAccountField = oPayment.DATE_Payment
        Else
            sAccountField = DateToString(Now)
        End If
        sSQL = sSQL & ", '" & Replace(sAccountField, "'", "''") & "'" '[bokf_datum]
        sSQL = sSQL & ", '" & Replace(sGLAccount, "'", "''") & "'" ' [kontonr] 'Gl-konto
        ' Amount in major units with a decimal point, followed directly by the currency code with
        ' no separator. For example, 123456 and EUR give "1234.56EUR".
        sSQL = sSQL & ", '" & Replace((oBatch.MON_InvoiceAmount / 100).ToString, ",", ".") & Replace(oPayment.MON_InvoiceCurrency, "'", "''") & "'" ' [belopp_valuta]
        ' Converted amount written as an unquoted number. For example, 123456 at rate 10.5 gives
        ' 123456 * 10.5 / 100 = 12962.88.
        sSQL = sSQL & ", " & Replace((oBatch.MON_InvoiceAmount * nExchRate / 100).ToString, ",", ".") ' [belopp] SEK
        ' added 28.10.2016
        ' If negative amount, placa in Kredit
        If oBatch.MON_InvoiceAmount < 0 Then
            ' Negative totals are booked as K and all others as D, so a zero total is written as
            ' D.
            sSQL = sSQL & ", 'K'"  '[fortecken]
        Else
            sSQL = sSQL & ", 'D'"  '[fortecken]
        End If
        '[fakturanr]
        '[kid]
        '[text1]
        '[namn]
        '[text2]
        '[extra]
        '[ack]
        '[aek]
        '[acd]
        '[bet_kontonr]

        sSQL = sSQL & ", ''"
        ' Together with the line above, ten empty strings fill the ten columns from fakturanr to
        ' bet_kontonr, in header order.
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"

        sSQL = sSQL & ", 0" ' [status]
        ' betalt, ikke betalt, delbetalt
        If oPayment.MON_InvoiceCurrency = "SEK" Then
            sPaymentType = "PG"
        Else
            sPaymentType = "IBAN"
        End If
        sSQL = sSQL & ", '" & sPaymentType & "'"  '[betalsatt]
        ' The same major-unit amount as belopp_valuta, but as a number and without the currency
        ' suffix.
        sSQL = sSQL & ", " & Replace((oBatch.MON_InvoiceAmount / 100).ToString, ",", ".") '[belopp_ursprung]
        ' A currency code that is not exactly three characters long, an empty one for example, is
        ' stored as SEK.
        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sSQL = sSQL & ", '" & Replace(oPayment.MON_InvoiceCurrency, "'", "''") & "'" '[valutakod]
        Else
            sSQL = sSQL & ", 'SEK'" '[valutakod]
        End If
        ' The rate is written with its decimal comma turned into a point, so the SQL reads it as
        ' one number.
        sSQL = sSQL & ", " & Replace(nExchRate.ToString, ",", ".") ' [kurs] in SEK
        sSQL = sSQL & ")"

        Return sSQL

    End Function

    ''' <summary>
    ''' Builds the INSERT for one invoice: kontokod K, with the invoice number in lopnummer,
    ''' fakturanr and kid, the payer's account in kontonr and bet_kontonr, and the invoice amount
    ''' converted with the payment's rate.
    ''' </summary>
    Private Function WriteRennoRen_KAFCustomerRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal sGLAccount As String, ByVal sFreetext As String, ByVal sVoucherNo As String, ByRef nExchRate As Double) As String

        Dim sSQL As String = ""
        Dim sPaymentType As String = ""
        Dim sAccountField As Object

        '----------------------------------------------------------------
        ' ----- INITIALIZE THE SQL STRING -----
        ' ------------------------------------
        sSQL = "INSERT INTO [PreMatchImport] ("
        sSQL = sSQL & "[lopnummer] "
        sSQL = sSQL & ",[kontokod] "
        sSQL = sSQL & ",[manuell] "
        sSQL = sSQL & ",[avstamt] "
        sSQL = sSQL & ",[vernr] "
        sSQL = sSQL & ",[bokf_datum] "
        sSQL = sSQL & ",[kontonr] " 'Gl-konto
        sSQL = sSQL & ",[belopp_valuta] "
        sSQL = sSQL & ",[belopp] "
        sSQL = sSQL & ",[fortecken] "
        sSQL = sSQL & ",[fakturanr] "
        sSQL = sSQL & ",[kid] "
        sSQL = sSQL & ",[text1] "
        sSQL = sSQL & ",[namn] "
        sSQL = sSQL & ",[text2] "
        sSQL = sSQL & ",[extra] "
        sSQL = sSQL & ",[ack] "
        sSQL = sSQL & ",[aek] "
        sSQL = sSQL & ",[acd] "
        sSQL = sSQL & ",[bet_kontonr] "
        sSQL = sSQL & ",[status] "
        sSQL = sSQL & ",[betalsatt] "
        sSQL = sSQL & ",[belopp_ursprung] "
        sSQL = sSQL & ",[valutakod] "
        sSQL = sSQL & ",[kurs] "
        sSQL = sSQL & ") VALUES("

        ' ----- Each line of data into a field -----
        '---------------------------------------------------------------
        sSQL = sSQL & "'" & Replace(oInvoice.InvoiceNo, "'", "''") & "'" '[lopnummer]
        sSQL = sSQL & ", 'K'"  '[kontokod]
        sSQL = sSQL & ", ''"  '[manuell]
        sSQL = sSQL & ", ''"  '[avstamt]
        If vb_Utils.EmptyString(sVoucherNo) Then
            sSQL = sSQL & ", '" & Replace(oPayment.VoucherNo.Trim, "'", "''") & "'" '[vernr]
        Else
            sSQL = sSQL & ", '" & Replace(sVoucherNo.Trim, "'", "''") & "'" '[vernr]
        End If

        sAccountField = ""
        ' The payment date is preferred here, then the value date, then today. "19900101" again
        ' counts as unset.
        If oPayment.DATE_Payment <> "19900101" Then
            sAccountField = oPayment.DATE_Payment
        ElseIf oPayment.DATE_Value <> "19900101" Then
            sAccountField = oPayment.DATE_Value
        Else
            sAccountField = DateToString(Now)
        End If

        sSQL = sSQL & ", '" & Replace(sAccountField, "'", "''") & "'" '[bokf_datum]

        'Alternative to sGLAccount is that the customeraccount is placed here ??? XNET 09.11.2011
        sSQL = sSQL & ", '" & Replace(oPayment.E_Account, "'", "''") & "'" ' [kontonr]

        ' XNET 25.08.2010
        sSQL = sSQL & ", '" & Replace((oInvoice.MON_InvoiceAmount / 100).ToString, ",", ".") & Replace(oPayment.MON_InvoiceCurrency, "'", "''") & "'" ' [belopp_valuta]
        ' Same conversion as the bank record, but per invoice. For example, 5000 at rate 10 gives
        ' 500.
        sSQL = sSQL & ", " & Replace((oInvoice.MON_InvoiceAmount * nExchRate / 100).ToString, ",", ".") ' [belopp] SEK
        ' added 28.10.2016
        ' If negative amount, placa in Kredit
        If oInvoice.MON_InvoiceAmount < 0 Then
            sSQL = sSQL & ", 'K'"  '[fortecken]
        Else
            sSQL = sSQL & ", 'D'"  '[fortecken]
        End If
        ' The invoice number is written both as fakturanr and as kid.
        sSQL = sSQL & ", '" & Replace(oInvoice.InvoiceNo, "'", "''") & "'" ' fakturanr
        sSQL = sSQL & ", '" & Replace(oInvoice.InvoiceNo, "'", "''") & "'" ' kid
        ' 03.02.2015  - text1 is a free field, not necessary the KID
        ' Not opostam in namn field; E_Name is for the visible account
        ' 01.01.2018
        ' Must also be padded
        sSQL = sSQL & ", ''" '[text1]
        ' Single quotes are removed rather than doubled before the 30-character cut, so "O'Brien"
        ' becomes "OBrien" and the limit counts the cleaned text.
        sSQL = sSQL & ", '" & Left$(Replace(oPayment.E_Name, "'", ""), 30) & "'"  '[namn]
        sSQL = sSQL & ", ''" '[text2]

        ' 01.01.2018
        ' Store our invoicenumber, not their seqenceno
        sSQL = sSQL & ", '" & Replace(oInvoice.MyField2, "'", "''") & "'" '[extra]


        '[ack]
        '[aek]
        '[acd]
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"
        sSQL = sSQL & ", ''"

        ' 16.01;2018
        sSQL = sSQL & ", '" & Replace(Left(oPayment.E_Account, 35), "'", "''") & "'" '[bet_kontonr]
        ' betalt, ikke betalt, delbetalt
        sSQL = sSQL & ", 0 " ' [status]
        ' Same rule as the bank record: SEK in any case gives PG, and every other currency gives
        ' IBAN.
        If oPayment.MON_InvoiceCurrency = "SEK" Then
            ' 16.01.2018 Both 'TRFD' IBAN and 'CMSA' PG is valid
            sPaymentType = "PG"
        Else
            ' 16.01.2018 Both 'TRFD' IBAN and 'CMSA' PG is valid
            sPaymentType = "IBAN"
        End If
        sSQL = sSQL & ", '" & sPaymentType & "'" '[betalsatt]
        sSQL = sSQL & ", " & Replace((oInvoice.MON_InvoiceAmount / 100).ToString, ",", ".") ' [belopp_ursprung]
        ' The currency code is written as given. This builder has no three-character check and no
        ' SEK fallback.
        sSQL = sSQL & ", '" & Replace(oPayment.MON_InvoiceCurrency, "'", "''") & "'" '[valutakod]
        sSQL = sSQL & ", " & Replace(nExchRate.ToString, ",", ".") ' [kurs]
        sSQL = sSQL & ")"

        Return sSQL

    End Function

End Module
