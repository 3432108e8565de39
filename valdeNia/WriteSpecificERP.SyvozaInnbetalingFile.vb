' Writes a semicolon-separated journal import for the Navision_SyvozaJalnevo format from the
' matched payments in a BabelFiles tree, appending it to the output file as UTF-8.
' WriteSyvoza_InnbetalingFile first scans the tree, without writing, to learn whether any final
' invoice it will export has a negative amount, because that one flag empties the document-type
' column on every line. A second pass writes one bank line per selected batch, followed by one
' line per final invoice, choosing the line writer from the invoice's match state and match type.
' When any looked-up account has country code NO, a third pass runs a configured ERP query for
' each invoice-matched invoice and sends customer-number mismatches to a special report. Accounts
' are mapped to clients through the profile's file setups, both inline and through
' FindSyvozaClient.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia.BabelFiles
Imports valdeNia.DAL
Imports System.Text

Partial Module WriteSpecificERP
    ''' <summary>
    ''' Returns True only after every selected payment is written and the optional check has run.
    ''' Any failure, including the raised account and sequence-type errors, reaches the caller as a
    ''' Payment.PaymentException instead. In multi-file mode, sI_Account and sClientNo limit which
    ''' payments are written. iFormat_ID indexes the profile file setup whose sequence data is
    ''' updated. The call also changes the passed tree and profile: payments are marked Exported,
    ''' and the profile, file setup or client status flags are set to changed.
    ''' </summary>
    Public Function WriteSyvoza_InnbetalingFile(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef iFormat As BabelFiles.FileType) As Boolean
        ' Exportfile with one record pr invoice (Customer and GL)
        Dim oFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim bx As Boolean
        Dim bNegativeAmountsExists As Boolean
        Dim sLine As String
        Dim n As Double
        Dim iCounter As Short
        Dim sTxt1 As String
        Dim oFs As FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bExportoInvoice As Boolean
        Dim sGLAccount As String
        Dim bGLExported As Boolean
        Dim sOldI_Account As String
        Dim nSequenceNumber As Double
        Dim sNewVoucherNo As String
        Dim iSeqnoLengde As Short
        Dim sFreetextText As String
        Dim nBankExchangeRate As Double
        Dim bRegularInvoicesExists As Boolean
        ' Set only during the account lookup and never cleared, so one account with country code
        ' NO is enough to run the customer-number check at the end.
        Dim bUseIBAN As Boolean = False
        Dim sERP_CheckAccountno As String = ""

        ' Starts as Nothing so the Finally block can tell whether an ERP connection was ever
        ' created.
        Dim oERPDB As valdeNia.DAL = Nothing
        Dim sSQL As String
        Dim z As Boolean

        Dim sOldCustomerNo As String

        'One GL for the whole import
        Dim bLiability As Boolean
        Dim sOldClientNo As String

        'UTF8 without BOM
        Dim oEncoding As System.Text.Encoding
        ' Passing False suppresses the byte order mark, so nothing is placed before the first date
        ' column, including when lines are appended to an existing file.
        oEncoding = New UTF8Encoding(False)
        Dim swOUT As System.IO.StreamWriter

        Try
            bLiability = False
            bGLExported = False
            bRegularInvoicesExists = True
            sOldI_Account = ""
            sOldCustomerNo = ""
            sOldI_Account = ""
            bNegativeAmountsExists = False

            'First check if there are any negative amounts to export
            For Each oFile In oBabelFiles
                ' This first pass writes nothing. It repeats the selection used by the writing
                ' pass and stops at the first final invoice with a negative amount, because
                ' bNegativeAmountsExists must be known before the first line is written.
                bExportoBatch = False
                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' A StatusCode of -1 excludes a payment in both passes. Without
                        ' bMultiFiles every other payment qualifies. With it, the payment's
                        ' I_Account must equal sI_Account (or sI_Account must be empty), and a
                        ' payment carrying a client number must also match sClientNo.
                        If oPayment.StatusCode <> "-1" Then
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                ' Option Compare Text makes these string equalities
                                ' case-insensitive. A payment with no VB_ClientNo passes on the
                                ' account test alone: with sClientNo "7", client "7" or a blank
                                ' client is accepted, but "8" is not.
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                            ' The file is processed as soon as any one of its payments qualifies,
                            ' so the search stops at the first match.
                            If bExportoBatch = True Then Exit For
                        End If
                    Next oPayment
                    If bExportoBatch = True Then Exit For
                Next oBatch

                If bExportoBatch = True Then
                    n = 0
                    For Each oBatch In oFile.Batches
                        ' Batches are then tested on their own, so inside a qualifying file a
                        ' batch with no qualifying payment contributes nothing.
                        bExportoPayment = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.StatusCode <> "-1" Then
                                If Not bMultiFiles Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment
                        If bExportoPayment Then
                            bGLExported = False
                            nBankExchangeRate = 0

                            For Each oPayment In oBatch.Payments
                                bExportoInvoice = False

                                If oPayment.StatusCode <> "-1" Then
                                    If Not bMultiFiles Then
                                        bExportoInvoice = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportoInvoice = True
                                                End If
                                            Else
                                                bExportoInvoice = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportoInvoice Then
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final Then
                                            ' Only MATCH_Final invoices count, which are the same
                                            ' ones the writing pass turns into lines. A single
                                            ' negative one, such as -250 among many positives,
                                            ' switches the flag for the whole output.
                                            If oInvoice.MON_InvoiceAmount < 0 Then
                                                bNegativeAmountsExists = True
                                                Exit For
                                            End If
                                        End If
                                    Next oInvoice
                                End If
                                ' Once set, the flag cannot change, so each enclosing loop exits
                                ' at once.
                                If bNegativeAmountsExists Then Exit For
                            Next oPayment
                        End If
                        If bNegativeAmountsExists Then Exit For
                    Next oBatch
                End If
                If bNegativeAmountsExists Then Exit For
            Next oFile

            ' The file is created when missing and then opened for appending, so content already
            ' in a file of this name is kept and the new lines follow it.
            If Not File.Exists(sFilenameOut) Then
                File.Create(sFilenameOut).Dispose()
            End If
            swOUT = New StreamWriter(sFilenameOut, True, oEncoding)

            'Loop through each payment-record
            For Each oFile In oBabelFiles
                ' Second pass: the same file, batch and payment selection as the first pass, now
                ' producing lines.
                bExportoBatch = False
                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.StatusCode <> "-1" Then
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If

                                End If
                            End If
                            If bExportoBatch = True Then Exit For
                        End If
                    Next oPayment
                    If bExportoBatch = True Then Exit For
                Next oBatch

                If bExportoBatch = True Then
                    n = 0
                    For Each oBatch In oFile.Batches
                        bExportoPayment = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.StatusCode <> "-1" Then
                                If Not bMultiFiles Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment
                        If bExportoPayment Then
                            ' bGLExported is reset per batch, so each selected batch gets one bank
                            ' line, written just before the lines of its first exported payment.
                            bGLExported = False
                            nBankExchangeRate = 0

                            For Each oPayment In oBatch.Payments
                                bExportoInvoice = False

                                If oPayment.StatusCode <> "-1" Then
                                    If Not bMultiFiles Then
                                        bExportoInvoice = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportoInvoice = True
                                                End If
                                            Else
                                                bExportoInvoice = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportoInvoice Then

                                    ' The lookup runs only when I_Account differs from the last
                                    ' successfully looked-up account. Otherwise sGLAccount,
                                    ' oClient and bx keep their values from that lookup, and
                                    ' consecutive payments on the same account rely on this.
                                    If oPayment.I_Account <> sOldI_Account Then

                                        'Retrieve gl-account from client-object in profile
                                        If oPayment.VB_ProfileInUse Then
                                            bx = False
                                            ' The first account, across all file setups, whose
                                            ' number equals I_Account supplies the GL account and
                                            ' the client. Exit For at each level leaves oClient on
                                            ' that client for the line writers and the sequence
                                            ' update.
                                            For Each oFs In oFile.VB_Profile.FileSetups
                                                For Each oClient In oFs.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If oPayment.I_Account = oaccount.Account Then
                                                            sGLAccount = Trim$(oaccount.GLAccount)
                                                            sOldI_Account = oPayment.I_Account
                                                            bx = True
                                                            ' Any matched account with country code NO enables
                                                            ' the ERP customer-number check for the rest of the
                                                            ' call.
                                                            If oaccount.DebitAccountCountryCode = "NO" Then
                                                                bUseIBAN = True
                                                            End If
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bx Then Exit For
                                                Next oClient
                                                If bx Then Exit For
                                            Next oFs
                                        End If
                                    End If

                                    'If the one and only account is not found, issue an errormessage about it
                                    If Not bx Then
                                        ' Raised when the latest lookup found no matching account,
                                        ' or when no lookup has yet succeeded. The Catch below
                                        ' rewraps it as a PaymentException that names this
                                        ' payment.
                                        Err.Raise(12003, "WriteGenericPelnoVik_InnbetalingsFile", LRS(12003, oPayment.I_Account, Nothing, Nothing))
                                    End If

                                    ' The bank line uses the GL account of the batch's first
                                    ' exported payment and the batch total, not this payment's
                                    ' amount.
                                    If Not bGLExported Then
                                        'Write one Bank record for the batch
                                        sLine = WriteSyvozaGLBankRecord(oBatch, oPayment, oClient, sGLAccount, iFormat, bNegativeAmountsExists)
                                        swOUT.WriteLine(sLine)

                                        bGLExported = True
                                    End If

                                    ' Collects text from invoices flagged MATCH_Original: the
                                    ' first freetext line, then a space and the second. iCounter
                                    ' runs across all such invoices, so at most two lines are kept
                                    ' in total, and every later freetext loop exits at once. The
                                    ' payer name is then put in front, so name "A" with lines "x"
                                    ' and "y" gives "A x y".
                                    iCounter = 0
                                    sFreetextText = ""
                                    ' Fetch all freetextlines, concatenate:
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                iCounter = CShort(iCounter + 1)
                                                If iCounter = 1 Then
                                                    sFreetextText = RTrim$(oFreetext.Text)
                                                ElseIf iCounter = 2 Then
                                                    sFreetextText = sFreetextText & " " & RTrim$(oFreetext.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreetext
                                        End If
                                    Next oInvoice
                                    sFreetextText = Trim$(oPayment.E_Name) & " " & sFreetextText

                                    ' Loop again to check if matched:
                                    For Each oInvoice In oPayment.Invoices
                                        ' Only final invoices produce lines. A payment with none
                                        ' is still marked Exported below.
                                        If oInvoice.MATCH_Final Then
                                            ' For Navision_SyvozaJalnevo the line text starts
                                            ' from the payer name alone, without the collected
                                            ' freetext.
                                            If iFormat = valdeNia.BabelFiles.FileType.Navision_SyvozaJalnevo Then
                                                sTxt1 = Trim(oPayment.E_Name)
                                            Else
                                                sTxt1 = sFreetextText
                                            End If

                                            ' Each freetext with Qualifier above 2 is put in front
                                            ' of the text built so far. With such lines "p" and
                                            ' then "q", the text starts "q p ".
                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier > 2 Then
                                                    sTxt1 = RTrim$(oFreetext.Text) & " " & sTxt1
                                                End If

                                            Next oFreetext

                                            ' Matched invoices are routed by match type, and any
                                            ' other type falls back to the customer writer.
                                            ' Unmatched final invoices go to
                                            ' WriteSyvozaNotMatchedRecord. Every writer receives
                                            ' the output-wide negative-amount flag, which empties
                                            ' the document-type column.
                                            If oInvoice.MATCH_Matched Then
                                                ' Export based on MATCH_MatchType
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    sLine = WriteSyvozaInvoiceRecord(oPayment, oInvoice, oClient, sTxt1, iFormat, bNegativeAmountsExists)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    sLine = WriteSyvozaCustomerRecord(oPayment, oInvoice, oClient, sTxt1, iFormat, bNegativeAmountsExists)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    sLine = WriteSyvozaGLRecord(oPayment, oInvoice, oClient, sTxt1, iFormat, bNegativeAmountsExists)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier Then
                                                    sLine = WriteSyvozaSupplierRecord(oPayment, oInvoice, oClient, sTxt1, iFormat, bNegativeAmountsExists)
                                                Else
                                                    'Could be several reasons to report as unmatched cust. (where CustomerNo is missing)
                                                    sLine = WriteSyvozaCustomerRecord(oPayment, oInvoice, oClient, sTxt1, iFormat, bNegativeAmountsExists)
                                                End If
                                            Else
                                                sLine = WriteSyvozaNotMatchedRecord(oPayment, oInvoice, oClient, sTxt1, iFormat, bNegativeAmountsExists)
                                            End If

                                            ' One line per final invoice, written in the invoice
                                            ' order of the payment.
                                            swOUT.WriteLine(sLine)

                                        End If
                                    Next oInvoice

                                    ' Set on every selected payment after its lines are written,
                                    ' whether or not it had final invoices.
                                    oPayment.Exported = True
                                End If
                            Next oPayment

                        End If

                        'Updating ERPSequenceNumbers
                        If bExportoPayment AndAlso oBatch.VB_ProfileInUse Then
                            ' Runs once per selected batch whose profile is in use. The SeqnoType
                            ' of file setup iFormat_ID decides what is stored: PerFilesetup puts
                            ' nSequenceNumber into SeqNoTotal and flags the setup, and PerClient
                            ' stores a new voucher number on the current oClient. Any other type
                            ' raises error 12002, which the Catch rewraps.
                            Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                Case BabelFiles.SeqnoType.PerFilesetup
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNumber
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
                                Case BabelFiles.SeqnoType.PerClient
                                    ' Str puts a leading space before a positive number, which
                                    ' Trim removes before padding. PadLeft then fills with "0" to
                                    ' iSeqnoLengde characters, so 42 at width 5 becomes "00042",
                                    ' appended after sOldClientNo.
                                    sNewVoucherNo = sOldClientNo & PadLeft(Trim(Str(nSequenceNumber)), iSeqnoLengde, "0")
                                    oClient.VoucherNo = sNewVoucherNo
                                    oClient.Status = Profile.CollectionStatus.Changed
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                                Case Else
                                    Err.Raise(12002, "WriteGenericPelnoVik_InnbetalingsFile", LRS(12002, "Navision", sFilenameOut, Nothing))
                            End Select
                        End If

                    Next oBatch
                End If

            Next oFile

            ' Runs only after the whole file is written, so mismatches found here affect only the
            ' special report, never the exported lines.
            If bUseIBAN Then

                sERP_CheckAccountno = ""

                Dim iERP_ID As Integer = 1
                Dim iDBProfile_ID As Short = 5
                Dim aERP_Arr(,,) As String
                Dim lNoOfERPCodes As Long
                Dim bDoCheck_Accountno As Boolean
                Dim bExportCheck_Accountno As Boolean

                ' What we want to dig out from the ER Special table, is the Check_Accountno ERP function
                aERP_Arr = GetERPDBInfo(iERP_ID, iDBProfile_ID, -1)
                bExportCheck_Accountno = False
                bDoCheck_Accountno = False
                ' Scans the third dimension of the returned array for the first entry whose
                ' [0,2,i] reads CHECK_ACCOUNTNO, and takes its [0,0,i] text as the SQL to run.
                ' With no such entry, both the check and the report are skipped.
                For lNoOfERPCodes = 0 To UBound(aERP_Arr, 3)
                    If aERP_Arr(0, 2, lNoOfERPCodes).ToUpper = "CHECK_ACCOUNTNO" Then
                        sERP_CheckAccountno = Trim(aERP_Arr(0, 0, lNoOfERPCodes))
                        bDoCheck_Accountno = True
                        Exit For
                    End If
                Next

                If bDoCheck_Accountno Then
                    ' The connection uses the Company_ID of the profile attached to oFile and DB
                    ' profile 1. A failed connect throws, and the Finally block closes the object
                    ' in either case.
                    oERPDB = New valdeNia.DAL
                    oERPDB.TypeOfDB = DAL.DatabaseType.ERPDB

                    oERPDB.Company_ID = oFile.VB_Profile.Company_ID

                    oERPDB.DBProfile_ID = 1
                    If Not oERPDB.ConnectToDB() Then
                        Throw New Exception(oERPDB.ErrorMessage)
                    End If

                    ' This pass covers every payment in every file, without the StatusCode or
                    ' multi-file filters used above. Only OCR payments are left out.
                    For Each oFile In oBabelFiles
                        For Each oBatch In oFile.Batches
                            For Each oPayment In oBatch.Payments
                                ' OCR payments are not checked
                                If Not IsOCR(oPayment.PayCode) Then
                                    ' FindSyvozaClient falls back to the client from the previous
                                    ' payment, so oClient changes only when this payment's account
                                    ' is found in the profile.
                                    oClient = FindSyvozaClient(oFile, oPayment, oClient)
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final Then

                                            If oInvoice.MATCH_Matched Then
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    sSQL = sERP_CheckAccountno
                                                    ' PrepareSQL fills the configured SQL text from the
                                                    ' payment, the client number and name, and the
                                                    ' payment's MON_InvoiceAmount. The query is then run
                                                    ' once per final invoice matched on invoice.
                                                    sSQL = PrepareSQL(sSQL, oPayment, oClient.ClientNo, oPayment.MON_InvoiceAmount, "", oClient.Name)

                                                    oERPDB.SQL = sSQL
                                                    If Not oERPDB.Reader_Execute(-1) Then
                                                        Throw New Exception(oERPDB.ErrorMessage)
                                                    End If
                                                    z = False
                                                    ' Reads result rows until one has a BBRET_CustomerNo
                                                    ' equal to the invoice's CustomerNo. An empty result
                                                    ' counts as a mismatch.
                                                    Do While oERPDB.Reader_ReadRecord
                                                        If oERPDB.Reader_GetString("BBRET_CustomerNo", True) = oInvoice.CustomerNo Then
                                                            z = True
                                                            Exit Do
                                                        End If
                                                    Loop
                                                    If z Then
                                                        ' OK, thats what we normally want, CustomerNo from file are the same as current one in our system
                                                    Else
                                                        ' Both the payment and the invoice are flagged.
                                                        ' bExportCheck_Accountno records that at least one
                                                        ' mismatch exists, so the report runs once, after
                                                        ' all payments are checked.
                                                        oPayment.ToSpecialReport = True
                                                        oInvoice.ToSpecialReport = True
                                                        bExportCheck_Accountno = True
                                                    End If
                                                End If ' if matched on invoice
                                            End If 'If oInvoice.MATCH_Matched Then

                                        End If
                                    Next
                                End If
                            Next
                        Next
                    Next

                    If bExportCheck_Accountno Then
                        Dim oSpecialVBReport As valdeNia.BabelReport
                        oSpecialVBReport = New valdeNia.BabelReport

                        ' The report receives the whole BabelFiles tree and, with
                        ' ReportOnSelectedItems, reports on the items flagged above. It runs
                        ' silently, and its RunReports(2) result does not change what this method
                        ' returns.
                        oSpecialVBReport.Special = ""
                        ' Tell the reportclass to return the BabelFile tree from BB
                        oSpecialVBReport.BabelFiles = oBabelFiles

                        oSpecialVBReport.VB_ReportTime = BabelFiles.ReportTime.Inside_SpecialRoutines
                        oSpecialVBReport.BBIsInSilentMode()
                        oSpecialVBReport.ReportOnSelectedItems = True
                        If Not oSpecialVBReport.RunReports(2) Then
                        End If
                        oSpecialVBReport = Nothing

                        ' Afterwards ToSpecialReport is cleared on every invoice and payment in
                        ' the tree, flagged or not, so no flag remains set once this call returns.
                        For Each oFile In oBabelFiles
                            For Each oBatch In oFile.Batches
                                For Each oPayment In oBatch.Payments
                                    For Each oInvoice In oPayment.Invoices
                                        oInvoice.ToSpecialReport = False
                                    Next
                                    oPayment.ToSpecialReport = False
                                Next
                            Next
                        Next
                    End If

                End If ' bDoCheck_Accountno
            End If 'If bUseIBAN Then


        Catch ex As Exception

            ' Every error inside the Try, including Err.Raise and failed database calls, is
            ' rethrown as a PaymentException carrying the current oPayment and the output file
            ' name.
            Throw New Payment.PaymentException("Function: WriteSyvoza_InnbetalingFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Runs on success and on failure: the ERP connection is closed, and closing the writer
            ' flushes the appended lines to the file.
            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If
            If Not swOUT Is Nothing Then
                swOUT.Close()
            End If
            swOUT = Nothing

        End Try

        ' Reached only when nothing threw, so callers never receive False from this method.
        Return True

    End Function 'WriteSyvoza_InnbetalingFile
    ''' <summary>
    ''' Returns the client that owns the first account, across all file setups of the file's
    ''' profile, whose number equals the payment's I_Account. When the payment's profile is not in
    ''' use, or no account matches, oDefaultClient is returned unchanged.
    ''' </summary>
    Private Function FindSyvozaClient(ByVal oFile As valdeNia.BabelFile, ByVal oPayment As valdeNia.Payment, ByVal oDefaultClient As valdeNia.Client) As valdeNia.Client
        Dim oFs As FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        If oPayment.VB_ProfileInUse Then
            For Each oFs In oFile.VB_Profile.FileSetups
                For Each oClient In oFs.Clients
                    For Each oaccount In oClient.Accounts
                        If oPayment.I_Account = oaccount.Account Then
                            Return oClient
                        End If
                    Next oaccount
                Next oClient
            Next oFs
        End If
        Return oDefaultClient
    End Function
    ''' <summary>
    ''' Builds the bank line of a batch for Navision_SyvozaJalnevo and returns an empty string for
    ''' any other iFormat. The date and document-type columns follow the same rules as the invoice
    ''' lines. The debit column holds the batch total, and credit is fixed at 0.00.
    ''' </summary>
    Private Function WriteSyvozaGLBankRecord(ByRef oBatch As valdeNia.Batch, ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef sGLAccount As String, ByRef iFormat As BabelFiles.FileType, ByRef bNegativeAmountsExists As Boolean) As String
        'Bank part of G/L-session
        '   Col	Description	                    Value
        '   A	Dato	                        *
        '   B	Radnavn	                        *
        '   C	Dokumentype	                    *
        '   D	Type	                        *
        '   E	Nr.	                            *
        '   F	Tekst	                        *
        '   G	Debet	                        *
        '   H	Kredit	                        *
        '   I	Prosjektnr	                    Should never be exported
        '   J	Akt	                            Should never be exported

        Dim sLine As String = ""
        Dim sDate As String
        Dim sText As String = ""

        sLine = "" ' Bank postings

        Select Case iFormat ' If extended to other formats in the future

            Case valdeNia.BabelFiles.FileType.Navision_SyvozaJalnevo

                ' A date equal to the unset sentinel is skipped, so the payment date wins, then
                ' the value date, then today. The YYYYMMDD string is then rebuilt from its last
                ' two, middle two and first four characters as DD.MM.YYYY.
                If oPayment.DATE_Payment <> "19900101" Then    'Use DATE_Payment if it is set
                    sDate = oPayment.DATE_Payment
                ElseIf oPayment.DATE_Value <> "19900101" Then    'Use DATE_Value if it is set
                    sDate = oPayment.DATE_Value
                Else 'no dates are set, use "today"
                    sDate = DateToString(Date.Today)
                End If
                'Make it day, month, year
                sDate = Right$(sDate, 2) & "." & Mid$(sDate, 5, 2) & "." & Left$(sDate, 4)
                sLine = sLine & sDate & ";" ' Date format in NAV is DD.MM.YYYY

                ' Empty when any exported invoice in the whole output is negative, not just on
                ' negative lines; otherwise PAYMENT.
                If bNegativeAmountsExists Then
                    sLine = sLine & ";" 'Dokumenttype
                Else
                    sLine = sLine & "PAYMENT;" 'Dokumenttype
                End If

                sLine = sLine & "BANK;"

                'Nr (Dett er kontonr. i reskontroen, IKKE fakturanr.
                sLine = sLine & Trim$(sGLAccount) & ";"

                ' The text column depends on the profile's company name in upper case. It falls
                ' back to "Payment" when the profile is not in use or the name is not listed.
                If oPayment.VB_ProfileInUse Then
                    'Specify text according to language
                    Select Case oPayment.VB_Profile.CompanyName.ToUpper
                        Case "SYVOZA_NO"
                            sText = "Bankpostering innbetalinger"
                        Case "SYVOZA_SE"
                            sText = "Inbetalning"
                        Case "SYVOZA_SF"
                            sText = "Saapuvat suoritukset"

                        Case Else
                            sText = "Payment"
                    End Select
                Else
                    sText = "Payment"
                End If

                sLine = sLine & sText & ";"

                'Amount without "."
                sLine = sLine & ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ".") & ";"

                ' The bank line always puts the batch total in debit and 0.00 in credit, whatever
                ' the sign of the individual invoice lines.
                sLine = sLine & "0.00;"

                sLine = sLine & ";" ' Leave column I empty.

            Case Else
                'Should never end here

        End Select

        ' The caller writes the result as one line even when it is empty.
        WriteSyvozaGLBankRecord = sLine

    End Function
    ''' <summary>
    ''' Builds a FINANS line whose account column is the invoice's MATCH_ID, with the same date and
    ''' document-type rules as the bank line. The text is cut to 50 characters before semicolons are
    ''' removed, so it can end up shorter than 50 but never adds column separators.
    ''' </summary>
    Private Function WriteSyvozaGLRecord(ByRef oPayment As valdeNia.Payment, ByRef oInvoice As valdeNia.Invoice, ByRef oClient As valdeNia.Client, ByRef sFreetext As String, ByRef iFormat As BabelFiles.FileType, ByRef bNegativeAmountsExists As Boolean) As String
        'Show negative amounts in debet (no sign) and positive amounts as credit.
        'Show only total amounts
        Dim sLine As String = ""
        Dim sDate As String

        Select Case iFormat ' If extended to other formats in the future

            Case valdeNia.BabelFiles.FileType.Navision_SyvozaJalnevo

                If oPayment.DATE_Payment <> "19900101" Then    'Use DATE_Payment if it is set
                    sDate = oPayment.DATE_Payment
                ElseIf oPayment.DATE_Value <> "19900101" Then    'Use DATE_Value if it is set
                    sDate = oPayment.DATE_Value
                Else 'no dates are set, use "today"
                    sDate = DateToString(Date.Today)
                End If
                'Make it day, month, year
                sDate = Right$(sDate, 2) & "." & Mid$(sDate, 5, 2) & "." & Left$(sDate, 4)
                sLine = sLine & sDate & ";" ' Date format in NAV is DD.MM.YYYY

                If bNegativeAmountsExists Then
                    sLine = sLine & ";" 'Dokumenttype
                Else
                    sLine = sLine & "PAYMENT;" 'Dokumenttype
                End If

                sLine = sLine & "FINANS;" ' Bilagstype

                'Nr (Dett er kontonr. i reskontroen, IKKE fakturanr.
                sLine = sLine & Trim$(oInvoice.MATCH_ID) & ";"

                'Freetext
                sLine = sLine & Replace(Left$(sFreetext, 50), ";", "", 1, -1, CompareMethod.Text) & ";" ' Text from payment

                ' The sign decides the column. A negative amount such as -75 goes to debit as 75,
                ' with credit 0.00; a positive or zero amount goes to credit, with debit 0.00.
                If oInvoice.MON_InvoiceAmount < 0 Then
                    sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & ";" ' Amount without "."
                    sLine = sLine & "0.00;"
                Else
                    sLine = sLine & "0.00;"
                    sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & ";" ' Amount without "."
                End If

                sLine = sLine & ";" ' Last column is always empty

            Case Else
                'Should never end here

        End Select

        WriteSyvozaGLRecord = sLine

    End Function
    Private Function WriteSyvozaSupplierRecord(ByRef oPayment As valdeNia.Payment, ByRef oInvoice As valdeNia.Invoice, ByRef oClient As valdeNia.Client, ByRef sFreetext As String, ByRef iFormat As BabelFiles.FileType, ByRef bNegativeAmountsExists As Boolean) As String
        'Show negative amounts in debet (no sign) and positive amounts as credit.
        'Show only total amounts

        Dim sLine As String = ""

        Return sLine
    End Function
    ''' <summary>
    ''' Same layout as the GL line, but tagged KUNDE, with the invoice's CustomerNo in the account
    ''' column. The caller uses it for open-invoice matches and for matched invoices of any unlisted
    ''' match type.
    ''' </summary>
    Private Function WriteSyvozaCustomerRecord(ByRef oPayment As valdeNia.Payment, ByRef oInvoice As valdeNia.Invoice, ByRef oClient As valdeNia.Client, ByRef sFreetext As String, ByRef iFormat As BabelFiles.FileType, ByRef bNegativeAmountsExists As Boolean) As String
        'Show negative amounts in debet (no sign) and positive amounts as credit.
        'Show only total amounts
        Dim sLine As String = ""
        Dim sDate As String

        Select Case iFormat ' If extended to other formats in the future

            Case valdeNia.BabelFiles.FileType.Navision_SyvozaJalnevo

                ' The same date fallback and DD.MM.YYYY rebuilding as in the bank and GL writers.
                If oPayment.DATE_Payment <> "19900101" Then    'Use DATE_Payment if it is set
                    sDate = oPayment.DATE_Payment
                ElseIf oPayment.DATE_Value <> "19900101" Then    'Use DATE_Value if it is set
                    sDate = oPayment.DATE_Value
                Else 'no dates are set, use "today"
                    sDate = DateToString(Date.Today)
                End If
                'Make it day, month, year
                sDate = Right$(sDate, 2) & "." & Mid$(sDate, 5, 2) & "." & Left$(sDate, 4)
                sLine = sLine & sDate & ";" ' Date format in NAV is DD.MM.YYYY

                If bNegativeAmountsExists Then
                    sLine = sLine & ";" 'Dokumenttype
                Else
                    sLine = sLine & "PAYMENT;" 'Dokumenttype
                End If

                sLine = sLine & "KUNDE;" ' Bilagstype

                'Nr (Dett er kontonr. i reskontroen, IKKE fakturanr.
                sLine = sLine & Trim$(oInvoice.CustomerNo) & ";"

                'Freetext
                sLine = sLine & Replace(Left$(sFreetext, 50), ";", "", 1, -1, CompareMethod.Text) & ";" ' Text from payment

                ' Negative amounts go to debit as absolute values and all others to credit,
                ' exactly as in WriteSyvozaGLRecord.
                If oInvoice.MON_InvoiceAmount < 0 Then
                    sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & ";" ' Amount without "."
                    sLine = sLine & "0.00;"
                Else
                    sLine = sLine & "0.00;"
                    sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & ";" ' Amount without "."
                End If

                sLine = sLine & ";" ' Last column is always empty

            Case Else
                'Should never end here

        End Select

        WriteSyvozaCustomerRecord = sLine

    End Function

End Module
