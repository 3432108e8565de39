' Numbers payments in loaded payment files per client, starting from a client's stored voucher
' number or from a value queried in an ERP database, and stores the counter reached back on the
' client. Both public functions walk the BabelFile, Batch and Payment collections in order. Each
' time the first payment of a batch shows a new I_Account, they search the FileSetup matching
' iFileSetup_ID for the client that owns that account. Consecutive batches with the same account,
' and accounts of the same client, share one counter, so batches grouped by account give
' continuous numbering. The final counter is kept on the client and saved through the profile of
' the first BabelFile, or written by SQL through a DAL connection.
Option Strict Off
Option Explicit On

Partial Module AutoMatch

    ''' <summary>
    ''' Gives every payment a sequential number in Unique_PaymentID, continuing from the matched
    ''' client's VoucherNo, and stores the last number back on that client. Returns 1 after normal
    ''' completion and also when the matching FileSetup has AutoMatch off. Any failure is rethrown
    ''' as a PaymentException that carries the payment being processed at that moment, which is
    ''' Nothing if no payment loop had started yet.
    ''' </summary>
    Public Function AddBabelIDOnAllPayments(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short, ByRef lCompanyNo As Integer, ByRef sSpecial As String) As Short
        ' This function is made only because we need a control field.
        ' Used to help to write the BabelID of the payments back to the source DB File, together with
        ' other fields, etc., VoucherNo
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bGetNextClient As Boolean
        Dim sClientNo As String
        Dim i As Integer
        Dim sOldAccountNo As String
        Dim sMySQLClient As String
        Dim bAccountFound As Boolean
        Dim iCounter As Long
        Dim bVoucherNoOK As Boolean
        Dim bNeedWriteToDB As Boolean
        Dim bAllPaymentsAreDeleted As Boolean

        ' Strukturerer payments pr.klient
        ' Find first payment.I_account
        ' Find accountsetup for this account
        ' Find collection of clients for this accountsetup
        ' Find an account for the client
        ' Andre Payments på samme account må være i samme client
        ' Hvis en ny Account, men samme Client, stepp videre på Ciounter.
        Dim sREMATFStart As String

        ' Default result of 1, kept both after full numbering and on the early AutoMatch exit.
        AddBabelIDOnAllPayments = 1

        Try


            ' State shared across all files and batches. bGetNextClient stays False until a client
            ' has been matched, so no payment is numbered before that; once set True it is never
            ' reset.
            bGetNextClient = False
            bVoucherNoOK = True
            i = -1
            bNeedWriteToDB = False
            ' Starting both trackers empty makes the first batch with payments run the account
            ' lookup and client initialisation, unless its I_Account is itself empty.
            sOldAccountNo = ""
            sClientNo = ""

            For Each oBabelFile In oBabelFiles
                If Not oBabelFile.Batches Is Nothing Then
                    If oBabelFile.Batches.Count > 0 Then
                        For Each oBatch In oBabelFile.Batches
                            ' Batches without payments are skipped entirely, so they neither
                            ' trigger a lookup nor advance the counter.
                            If oBatch.Payments.Count > 0 Then
                                bAllPaymentsAreDeleted = False
                                ' Find Account in Client in Profile for this Fileseup
                                If Not sOldAccountNo = oBatch.Payments.Item(1).I_Account Then
                                    sOldAccountNo = Trim(oBatch.Payments.Item(1).I_Account)
                                    ' Before switching accounts, the counter reached so far is
                                    ' stored on the client still held in oClient from the previous
                                    ' lookup; this must happen before the search below reassigns
                                    ' oClient. Example: prefix "" and counter 7 give VoucherNo
                                    ' "7", and the status flags mark the profile for saving.
                                    If bNeedWriteToDB Then
                                        'Update VoucherNo for payments done for current accountno
                                        oClient.VoucherNo = sREMATFStart & iCounter.ToString()
                                        oClient.VoucherNo1Changed = True
                                        bNeedWriteToDB = False
                                        oClient.Status = valdeNia.Profile.CollectionStatus.ChangeOrSaveRecord
                                        oFilesetup.Status = valdeNia.Profile.CollectionStatus.ChangePartOfProfile
                                        oBabelFile.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangePartOfProfile

                                    End If

                                    bAccountFound = False

                                    ' Walks every FileSetup of the file's profile but inspects
                                    ' clients only in the one whose FileSetup_ID equals
                                    ' iFileSetup_ID. Because of the Exit For statements,
                                    ' oFilesetup and oClient keep the matched objects, and later
                                    ' code relies on them.
                                    For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                        If Val(CStr(oFilesetup.FileSetup_ID)) = iFileSetup_ID Then

                                            ' A FileSetup without AutoMatch ends the whole
                                            ' function at once with result 1. Payments numbered so
                                            ' far stay as they are, and the write-back below is
                                            ' skipped.
                                            If Not oFilesetup.AutoMatch Then
                                                Exit Function
                                            End If

                                            For Each oClient In oFilesetup.Clients

                                                For Each oaccount In oClient.Accounts
                                                    ' Both sides are trimmed, so padding in the
                                                    ' profile's account number does not prevent a match;
                                                    ' the first client owning the account wins.
                                                    If Trim(oaccount.Account) = sOldAccountNo Then
                                                        bAccountFound = True
                                                        Exit For
                                                    End If
                                                Next oaccount

                                                If bAccountFound Then
                                                    Exit For
                                                End If
                                            Next oClient
                                        End If
                                        If bAccountFound Then
                                            Exit For
                                        End If
                                    Next oFilesetup
                                    ' Err.Raise throws here, so the Catch below wraps error 15701
                                    ' into a PaymentException.
                                    If Not bAccountFound Then
                                        ' 15701: no client in profile found for account %1
                                        Err.Raise(15701, "AddBabelIDOnAllPayments", LRS(15701, sOldAccountNo, Nothing, Nothing))
                                        AddBabelIDOnAllPayments = -1
                                        Exit Function

                                    Else
                                        ' Counter state is reset only when the matched client
                                        ' differs from the last one. A new account belonging to
                                        ' the same client keeps counting on from where it was.
                                        If sClientNo <> oClient.ClientNo Then

                                            bNeedWriteToDB = False

                                            sMySQLClient = oClient.ClientNo
                                            sClientNo = sMySQLClient
                                            bGetNextClient = True

                                            ' find startpos for counting VoucherNo
                                            If EmptyString(oClient.VoucherNo) Then
                                                ' An empty stored VoucherNo starts numbering with no
                                                ' prefix and counter 1, so the first payment gets 2,
                                                ' the next 3, and so on.
                                                sREMATFStart = ""
                                                ' 05.12.2018
                                                iCounter = 1
                                            Else
                                                ' Otherwise the trimmed VoucherNo is passed to
                                                ' FindNumericPartOfString. After the call, iCounter
                                                ' and sREMATFStart serve as the start value and text
                                                ' prefix, and the Boolean result is kept in
                                                ' bVoucherNoOK.
                                                If FindNumericPartOfString(Trim(oClient.VoucherNo), iCounter, sREMATFStart) Then
                                                    bVoucherNoOK = True
                                                Else
                                                    bVoucherNoOK = False
                                                End If
                                            End If

                                        End If
                                    End If

                                End If

                                ' Every payment of the batch gets its own number: the counter is
                                ' raised first and then assigned. With a starting counter of 10,
                                ' three payments receive 11, 12 and 13, and the counter ends at
                                ' 13. bNeedWriteToDB records that the counter has moved and must
                                ' be stored.
                                For Each oPayment In oBatch.Payments
                                    If bGetNextClient Then
                                        iCounter = iCounter + 1 'Counts lines, being used for fields like VoucherNo
                                        bAllPaymentsAreDeleted = True
                                        bNeedWriteToDB = True
                                        oPayment.Unique_PaymentID = iCounter
                                    End If
                                Next oPayment
                            End If
                        Next oBatch
                    End If
                End If
            Next oBabelFile
            ' After all files are processed, the counter is persisted using oClient and oFilesetup
            ' as left by the most recent lookup. Only the client of the final account group is
            ' written here; earlier clients were updated in memory at each account switch.
            If bNeedWriteToDB Then
                ' Only for this sSpecial value is the new VoucherNo also written straight to the
                ' Client table, through a separate DAL connection for the client's DBProfile_ID.
                ' Single quotes are doubled in the text values, and a failed connect or update
                ' throws an exception that the Catch wraps.
                If sSpecial = "EVDEMEX_FASE2" Then
                    oMyBBDal = New valdeNia.DAL
                    oMyBBDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                    oMyBBDal.Company_ID = lCompanyNo
                    oMyBBDal.DBProfile_ID = oClient.DBProfile_ID
                    If oMyBBDal.ConnectToDB() = False Then
                        Throw New Exception(oMyBBDal.ErrorMessage)
                    End If

                    Dim sMySQL As String
                    Dim lRecordsAffected As Long

                    sMySQL = "Update Client Set VoucherNo = '" & Replace(sREMATFStart & iCounter.ToString(), "'", "''") & "'"
                    sMySQL = sMySQL & " WHERE ClientNo = '" & Replace(oClient.ClientNo, "'", "''") & "'"
                    sMySQL = sMySQL & " AND Company_Id = " & lCompanyNo.ToString()
                    'Execute the SQL
                    oMyBBDal.SQL = sMySQL
                    If oMyBBDal.ExecuteNonQuery Then
                        lRecordsAffected = oMyBBDal.RecordsAffected
                    Else
                        Dim sDalError As String = oMyBBDal.ErrorMessage
                        ' The connection is closed and released before throwing, since the Finally
                        ' block does no cleanup.
                        oMyBBDal.Close()
                        oMyBBDal = Nothing
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & sDalError)
                    End If

                    oMyBBDal.Close()
                    oMyBBDal = Nothing
                End If
                ' Stored in the same prefix-plus-counter form as at each account switch.
                oClient.VoucherNo = sREMATFStart & iCounter.ToString()

                ' The statuses are raised to change/save values just for the Save call on the
                ' first file's profile, then set back to UnGetRead afterwards.
                oClient.Status = valdeNia.Profile.CollectionStatus.ChangeOrSaveRecord
                oFilesetup.Status = valdeNia.Profile.CollectionStatus.ChangePartOfProfile
                oBabelFiles.Item(1).VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangePartOfProfile

                oBabelFiles.Item(1).VB_Profile.Save(1)
                oClient.Status = valdeNia.Profile.CollectionStatus.UnGetRead
                oFilesetup.Status = valdeNia.Profile.CollectionStatus.UnGetRead
                oBabelFiles.Item(1).VB_Profile.Status = valdeNia.Profile.CollectionStatus.UnGetRead

            End If


        Catch ex As Exception

            ' Every exception, including those from Err.Raise above, is rethrown with the function
            ' name prefixed to its message and the current payment attached.
            Throw New valdeNia.Payment.PaymentException("Function: AddBabelIDOnAllPayments" & vbCrLf & ex.Message, ex, oPayment, "", "")

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Assigns voucher numbers and the client's VoucherType to payments of clients set up with
    ''' AddVoucherNoBeforeOCR. The starting number comes from an ERP query or from the client's
    ''' stored VoucherNo, depending on HowToAddVoucherNo. A first pass decides whether any such
    ''' client is involved; the second pass repeats the account-to-client lookup but numbers per
    ''' batch, then stores the counter by a custom ERP statement or a profile save.
    ''' </summary>
    Public Function AddVoucherOnAllPayments(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short, ByRef lCompanyNo As Integer) As Short
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bGetNextClient As Boolean
        Dim sClientNo As String
        Dim sOldAccountNo As String
        Dim sMySQLClient As String
        Dim sREMATFStart As String
        Dim bAccountFound As Boolean
        Dim iClientDBProfile As Short
        Dim bAddVoucherNo As Boolean
        Dim bOCR As Boolean
        Dim sOCR As String
        Dim sVoucherNo As String
        Dim lCounter As Long
        Dim bVoucherNoOK As Boolean
        Dim bNeedWriteToDB As Boolean
        Dim bAllPaymentsAreDeleted As Boolean

        Dim sMySQL As String
        Dim i As Integer
        Dim bCreditAccount As Boolean
        Dim bContinue As Boolean
        Dim lArrayNo As Integer
        Dim aERPArray(,,) As String
        Dim sVoucherString As String
        Dim iBuntNo As Short
        Dim sVoucherType As String
        Dim sOffsetAccountType As String
        Dim nNoOfRecords As Integer
        Dim sClientVoucherNo As String
        Dim iVoucherCounter As Integer = 0
        Dim sVoucherNo2 As String = ""
        Dim bIsAddVoucherNoOK As Boolean

        ' The result stays 1 on every path that does not throw.
        AddVoucherOnAllPayments = 1

        Try

            sREMATFStart = "" ' start with blank each time
            bGetNextClient = False
            bVoucherNoOK = True
            lArrayNo = -1
            sOldAccountNo = ""
            sClientNo = ""

            ' First pass: stops at the first batch whose leading account belongs to a client with
            ' AddVoucherNoBeforeOCR set, within the FileSetup matching iFileSetup_ID. An account
            ' with no owning client is passed over here, not treated as an error.
            bIsAddVoucherNoOK = False
            If oBabelFiles.Count > 0 Then
                For Each oBabelFile In oBabelFiles
                    If Not oBabelFile.Batches Is Nothing Then
                        If oBabelFile.Batches.Count > 0 Then
                            For Each oBatch In oBabelFile.Batches
                                If Not oBatch.Payments Is Nothing Then
                                    If oBatch.Payments.Count > 0 Then
                                        If Not sOldAccountNo = oBatch.Payments.Item(1).I_Account Then
                                            sOldAccountNo = Trim(oBatch.Payments.Item(1).I_Account)

                                            bAccountFound = False

                                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                                If Val(CStr(oFilesetup.FileSetup_ID)) = iFileSetup_ID Then
                                                    For Each oClient In oFilesetup.Clients
                                                        For Each oaccount In oClient.Accounts
                                                            If Trim(oaccount.Account) = sOldAccountNo Then
                                                                ' An account owned by a client without the flag does
                                                                ' not end the search, so another client owning the
                                                                ' same account can still be found.
                                                                If oClient.AddVoucherNoBeforeOCR Then
                                                                    bIsAddVoucherNoOK = True
                                                                    Exit For
                                                                End If
                                                            End If
                                                        Next oaccount

                                                        If bIsAddVoucherNoOK Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                End If
                                                If bIsAddVoucherNoOK Then
                                                    Exit For
                                                End If
                                            Next oFilesetup
                                        End If
                                    End If
                                End If
                                If bIsAddVoucherNoOK Then
                                    Exit For
                                End If
                            Next oBatch
                        End If
                    End If
                    If bIsAddVoucherNoOK Then
                        Exit For
                    End If
                Next oBabelFile

            End If

            ' Without a flagged client the function returns 1 and leaves every payment and client
            ' untouched.
            If bIsAddVoucherNoOK Then

                ' The returned three-dimensional array is read below by position. The first index
                ' selects a row per ERP profile, (row, 3, 0) holds its DBProfile_ID, and (row, 1,
                ' 0) and (row, 2, 0) hold further per-row values. For positions 1 upward in the
                ' third index, (row, 0, n) holds an SQL text and (row, 1, n) its kind code.
                aERPArray = GetERPDBInfo(lCompanyNo, 3, -1)

                ' Caches the DBProfile_ID whose ERP settings are loaded; 0 means none, so the
                ' first flagged client always loads them.
                iClientDBProfile = 0

                bAllPaymentsAreDeleted = False
                bNeedWriteToDB = False
                bContinue = False
                sOldAccountNo = ""
                sClientNo = ""

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then

                            ' Reset for each batch. In the payment loop below, this flag records
                            ' that the counter has already been raised for the batch, so each
                            ' numbered batch consumes exactly one number.
                            bAllPaymentsAreDeleted = False
                            ' Find Account in Client in Profile for this Fileseup
                            If Not sOldAccountNo = oBatch.Payments.Item(1).I_Account Then
                                sOldAccountNo = Trim(oBatch.Payments.Item(1).I_Account)
                                ' On an account switch, the pending counter is stored on the
                                ' previous client and VoucherNo1Changed is set. That client can
                                ' then continue from it when met again on the same ERP profile,
                                ' and the final ERP update includes it. Only for HowToAddVoucherNo
                                ' 2 are the statuses raised so that the profile save covers it.
                                If bNeedWriteToDB Then
                                    'Update VoucherNo for payments done for current accountno
                                    oClient.VoucherNo = sREMATFStart & lCounter.ToString()
                                    oClient.VoucherNo1Changed = True
                                    bNeedWriteToDB = False
                                    'External Voucher
                                    If oClient.HowToAddVoucherNo = 2 Then
                                        oClient.Status = valdeNia.Profile.CollectionStatus.ChangeOrSaveRecord
                                        oFilesetup.Status = valdeNia.Profile.CollectionStatus.ChangePartOfProfile
                                        oBabelFile.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangePartOfProfile
                                    End If
                                End If

                                bAccountFound = False

                                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                    If Val(CStr(oFilesetup.FileSetup_ID)) = iFileSetup_ID Then
                                        For Each oClient In oFilesetup.Clients
                                            For Each oaccount In oClient.Accounts
                                                If Trim(oaccount.Account) = sOldAccountNo Then
                                                    bAccountFound = True
                                                    Exit For
                                                End If
                                            Next oaccount

                                            If bAccountFound Then
                                                Exit For
                                            End If
                                        Next oClient
                                    End If
                                    If bAccountFound Then
                                        Exit For
                                    End If
                                Next oFilesetup
                                ' In this pass an account with no owning client is an error, so
                                ' each new leading account must be present in the FileSetup.
                                If Not bAccountFound Then
                                    ' 15701: no client in profile found for account %1
                                    Err.Raise(15701, "AddVoucherNoOnAllPayments", LRS(15701, sOldAccountNo, Nothing, Nothing))
                                    AddVoucherOnAllPayments = -1
                                    Exit Function
                                End If

                                ' Client-level settings are rebuilt only when the client changes.
                                ' A client without AddVoucherNoBeforeOCR switches numbering off,
                                ' and sClientNo is not updated, so the next batch repeats this
                                ' check.
                                If Not sClientNo = oClient.ClientNo Then
                                    'New client, reset some variables
                                    If oClient.AddVoucherNoBeforeOCR Then
                                        bNeedWriteToDB = False
                                        sMySQLClient = oClient.ClientNo
                                        sClientNo = sMySQLClient

                                        ' ERP settings are reloaded only when the DBProfile_ID
                                        ' differs from the cached one. Any open ERP connection is
                                        ' closed, the array row for this profile is found, and the
                                        ' kind-coded SQL texts are read again.
                                        If Not iClientDBProfile = oClient.DBProfile_ID Then
                                            bOCR = False
                                            bAddVoucherNo = False
                                            sVoucherString = ""
                                            sOCR = ""

                                            'Find correct dbprofile
                                            If Not oMyERPDal Is Nothing Then
                                                oMyERPDal.Close()
                                                oMyERPDal = Nothing
                                            End If
                                            iClientDBProfile = oClient.DBProfile_ID
                                            bCreditAccount = False
                                            ' bCreditAccount only means a row for this
                                            ' DBProfile_ID exists, and iBuntNo keeps that row. If
                                            ' no row matches, iBuntNo keeps its earlier value (0
                                            ' at first), and the scan below reads that row.
                                            For i = 0 To UBound(aERPArray, 1)
                                                If oClient.DBProfile_ID = Val(aERPArray(i, 3, 0)) Then
                                                    bCreditAccount = True
                                                    iBuntNo = i
                                                    Exit For
                                                End If
                                            Next i


                                            ' A connection is opened only when a row was found and
                                            ' numbering comes from the ERP numerator; a missing
                                            ' row with HowToAddVoucherNo 1 raises 19503.
                                            If bCreditAccount And oClient.HowToAddVoucherNo = 1 Then

                                                ' i still equals iBuntNo here, because the search
                                                ' loop exited on the match.
                                                sVoucherType = aERPArray(i, 1, 0)
                                                sOffsetAccountType = aERPArray(i, 2, 0)
                                                oMyERPDal = New valdeNia.DAL
                                                oMyERPDal.TypeOfMatching = valdeNia.DAL.MatchingType.Automatic
                                                oMyERPDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB

                                                oMyERPDal.CreateArrayForReturnvalues(aERPArray)
                                                oMyERPDal.Company_ID = lCompanyNo
                                                oMyERPDal.DBProfile_ID = oClient.DBProfile_ID

                                                If oMyERPDal.ConnectToDB() = False Then
                                                    Throw New Exception(oMyERPDal.ErrorMessage)
                                                End If
                                            Else
                                                If oClient.HowToAddVoucherNo = 1 Then
                                                    Err.Raise(19503, "AddVoucherNoOnAllPayments", LRS(19503, oClient.Name, Nothing, Nothing))
                                                End If
                                            End If

                                            ' Scans the row's SQL entries from position 1,
                                            ' skipping empty texts. For kind "6" with
                                            ' HowToAddVoucherNo 1, only a text containing
                                            ' BBRET_VoucherNo is run, and it is kept in
                                            ' sVoucherString for later clients on the same
                                            ' profile. Kind "10" supplies sOCR, the statement used
                                            ' for the final update.
                                            For i = 1 To UBound(aERPArray, 3)
                                                If Len(aERPArray(iBuntNo, 0, i)) > 0 Then
                                                    Select Case aERPArray(iBuntNo, 1, i)
                                                        Case "6" ' OCR
                                                            If oClient.HowToAddVoucherNo = 1 Then
                                                                If InStr(aERPArray(iBuntNo, 0, i), "BBRET_VoucherNo") Then
                                                                    sVoucherString = aERPArray(iBuntNo, 0, i)
                                                                    ' Placeholders are replaced with quote-doubled
                                                                    ' values. BB_ClientNo is matched case-sensitively
                                                                    ' and BB_VoucherType without regard to case; every
                                                                    ' occurrence is replaced in both.
                                                                    sMySQL = Replace(sVoucherString, "BB_ClientNo", Replace(Trim(oClient.ClientNo), "'", "''"))
                                                                    sMySQL = Replace(sMySQL, "BB_VoucherType", Replace(oClient.VoucherType, "'", "''"), 1, , CompareMethod.Text)

                                                                    oMyERPDal.SQL = sMySQL
                                                                    ' The query must return exactly one row: reading
                                                                    ' stops at a second row, and any count other than
                                                                    ' one, zero included, raises 19905. The single
                                                                    ' BBRET_VoucherNo value then goes to
                                                                    ' FindNumericPartOfString, after which sREMATFStart
                                                                    ' and lCounter serve as prefix and counter.
                                                                    If oMyERPDal.Reader_Execute(-1) Then
                                                                        iVoucherCounter = 0
                                                                        Do While oMyERPDal.Reader_ReadRecord
                                                                            iVoucherCounter = iVoucherCounter + 1
                                                                            If iVoucherCounter > 1 Then
                                                                                Exit Do
                                                                            End If
                                                                            sVoucherNo2 = oMyERPDal.Reader_GetString("BBRET_VoucherNo", True)
                                                                        Loop
                                                                        If iVoucherCounter = 1 Then
                                                                            bVoucherNoOK = FindNumericPartOfString(sVoucherNo2, lCounter, sREMATFStart)
                                                                        Else
                                                                            Err.Raise(19905, "AddVoucherNoOnAllPayments", LRS(19905, oClient.Name, Nothing, Nothing))
                                                                        End If

                                                                    Else
                                                                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                                                    End If
                                                                Else
                                                                    'Do nothing
                                                                End If
                                                            End If
                                                        Case "10" ' Custom
                                                            bOCR = True
                                                            sOCR = aERPArray(iBuntNo, 0, i)
                                                        Case Else
                                                            ' Do nothing
                                                    End Select
                                                End If
                                            Next i
                                        Else

                                            ' Same ERP profile as before, so the connection and
                                            ' sVoucherString loaded earlier are reused. If this
                                            ' client's VoucherNo was already advanced in this run,
                                            ' counting continues from it; otherwise the cached
                                            ' query runs again under the same one-row rule.
                                            If oClient.HowToAddVoucherNo = 1 Then
                                                If oClient.VoucherNo1Changed Then
                                                    bVoucherNoOK = FindNumericPartOfString(oClient.VoucherNo, lCounter, sREMATFStart)
                                                Else
                                                    sMySQL = Replace(sVoucherString, "BB_ClientNo", Replace(Trim(oClient.ClientNo), "'", "''"))
                                                    sMySQL = Replace(sMySQL, "BB_VoucherType", Replace(oClient.VoucherType, "'", "''"), 1, , CompareMethod.Text)

                                                    oMyERPDal.SQL = sMySQL
                                                    If oMyERPDal.Reader_Execute(-1) Then
                                                        iVoucherCounter = 0
                                                        Do While oMyERPDal.Reader_ReadRecord
                                                            iVoucherCounter = iVoucherCounter + 1
                                                            If iVoucherCounter > 1 Then
                                                                Exit Do
                                                            End If
                                                            sVoucherNo2 = oMyERPDal.Reader_GetString("BBRET_VoucherNo", True)
                                                        Loop
                                                        If iVoucherCounter = 1 Then
                                                            bVoucherNoOK = FindNumericPartOfString(sVoucherNo2, lCounter, sREMATFStart)
                                                        Else
                                                            Err.Raise(19905, "AddVoucherNoOnAllPayments", LRS(19905, oClient.Name, Nothing, Nothing))
                                                        End If

                                                    Else
                                                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                                    End If
                                                End If

                                            End If

                                        End If
                                        ' Decides for the newly matched client whether its
                                        ' payments get voucher numbers and where the starting
                                        ' value comes from.
                                        Select Case oClient.HowToAddVoucherNo
                                            Case 0 'No, never
                                                bAddVoucherNo = False
                                            Case 1 'Grab from numerator in ERP
                                                If EmptyString(sVoucherString) Then
                                                    ' 19904: ERP system doesn't contain a Voucherfield for client %1
                                                    Err.Raise(19904, "AddVoucherNoOnAllPayments", LRS(19904, oClient.Name, Nothing, Nothing))
                                                End If
                                                ' Str puts a leading space before positive numbers,
                                                ' hence the Trim; prefix "V" with counter 41 gives
                                                ' "V41". This value only serves the emptiness check.
                                                sVoucherNo = sREMATFStart & Trim(Str(lCounter))
                                                If EmptyString(sVoucherNo) Then
                                                    '19903: no Voucher available for import to ERP
                                                    Err.Raise(19903, "AddVoucherNoOnAllPayments", LRS(19903, oClient.Name, Nothing, Nothing))
                                                Else
                                                    bAddVoucherNo = True
                                                End If
                                            Case 2 ' Find in Client.VoucherNo = External Voucher
                                                ' 19.04.2018 - New - Add
                                                bAddVoucherNo = True
                                                ' For an external voucher the client's own VoucherNo
                                                ' is the starting point, passed trimmed to
                                                ' FindNumericPartOfString; an empty one raises
                                                ' 19902.
                                                If EmptyString(oClient.VoucherNo) Then
                                                    ' 19902: External Voucher is not set for client %1
                                                    Err.Raise(19902, "AddVoucherNoOnAllPayments", LRS(19902, oClient.Name, Nothing, Nothing))
                                                Else
                                                    sClientVoucherNo = Trim(oClient.VoucherNo)
                                                    bVoucherNoOK = FindNumericPartOfString(sClientVoucherNo, lCounter, sREMATFStart)
                                                End If
                                        End Select
                                    Else
                                        bAddVoucherNo = False
                                    End If
                                End If
                            End If

                            ' All payments in a batch get the same number, because the counter is
                            ' raised only at the batch's first payment. With prefix "V" and
                            ' counter 41, the batch gets "V42", or with AddCounterToVoucherNo
                            ' "V42-1" and "V42-2" for payments with Index 1 and 2.
                            For Each oPayment In oBatch.Payments
                                If bAddVoucherNo Then

                                    If Not bAllPaymentsAreDeleted Then
                                        lCounter = lCounter + 1 'Counts lines, being used for fields like VoucherNo
                                        bAllPaymentsAreDeleted = True
                                        bNeedWriteToDB = True
                                    End If

                                    If oClient.AddCounterToVoucherNo Then
                                        oPayment.VoucherNo = Trim(sREMATFStart & lCounter.ToString & "-" & Trim(Str(oPayment.Index)))
                                    Else
                                        oPayment.VoucherNo = Trim(sREMATFStart & lCounter.ToString)
                                    End If
                                    oPayment.VoucherType = oClient.VoucherType

                                End If
                            Next oPayment
                        End If
                    Next oBatch
                Next oBabelFile
                ' The final store uses the client left in oClient by the last lookup, so that
                ' client's HowToAddVoucherNo decides how the counter is persisted.
                If bNeedWriteToDB Then
                    'Update VoucherNo for payments done for current accountno
                    '14.02.2019 - Check if to write to DB based on setup for HowToAddVoucherNo
                    Select Case oClient.HowToAddVoucherNo
                        Case 1
                            ' Runs only when a kind "10" statement was loaded. Every client in the
                            ' first file's profile marked VoucherNo1Changed, including those
                            ' updated at account switches, gets the statement run with its own
                            ' VoucherNo and ClientNo. The statement is upper-cased before
                            ' substitution, and the second UCase also upper-cases the inserted
                            ' voucher number.
                            If bOCR Then
                                oClient.VoucherNo = sREMATFStart & lCounter
                                oClient.VoucherNo1Changed = True
                                For Each oFilesetup In oBabelFiles.Item(1).VB_Profile.FileSetups
                                    For Each oClient In oFilesetup.Clients
                                        If oClient.VoucherNo1Changed Then
                                            sMySQL = Replace(UCase(sOCR), "BB_VOUCHERNO", Replace(oClient.VoucherNo, "'", "''"), 1, -1, CompareMethod.Binary)
                                            sMySQL = Replace(UCase(sMySQL), "BB_CLIENTNO", Replace(oClient.ClientNo, "'", "''"), 1, -1, CompareMethod.Binary)

                                            oMyERPDal.SQL = sMySQL
                                            If oMyERPDal.ExecuteNonQuery Then
                                                nNoOfRecords = oMyERPDal.RecordsAffected
                                            Else
                                                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyERPDal.ErrorMessage)
                                            End If
                                        End If
                                    Next oClient
                                Next oFilesetup
                            End If
                        ' External voucher numbers live in the profile: the statuses are raised
                        ' only for the Save call, then dropped back to UnGetRead.
                        Case 2
                            oClient.VoucherNo = sREMATFStart & lCounter.ToString()

                            oClient.Status = valdeNia.Profile.CollectionStatus.ChangeOrSaveRecord
                            oFilesetup.Status = valdeNia.Profile.CollectionStatus.ChangePartOfProfile
                            oBabelFiles.Item(1).VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangePartOfProfile

                            oBabelFiles.Item(1).VB_Profile.Save(1)

                            oClient.Status = valdeNia.Profile.CollectionStatus.UnGetRead
                            oFilesetup.Status = valdeNia.Profile.CollectionStatus.UnGetRead
                            oBabelFiles.Item(1).VB_Profile.Status = valdeNia.Profile.CollectionStatus.UnGetRead

                    End Select
                End If

            End If

        Catch ex As Exception

            ' Same wrapping as in AddBabelIDOnAllPayments, naming this function and attaching the
            ' current payment.
            Throw New valdeNia.Payment.PaymentException("Function: AddVoucherOnAllPayments" & vbCrLf & ex.Message, ex, oPayment, "", "")

        Finally

        End Try

    End Function
    ''' <summary>
    ''' Returns True as soon as one payment has a StatusCode other than "-1". An empty batch, or one
    ''' where every payment has "-1", gives False.
    ''' </summary>
    Private Function CheckOmitted(ByVal oBatch As valdeNia.Batch) As Boolean
        Dim bReturnValue As Boolean
        Dim oPayment As valdeNia.Payment

        bReturnValue = False

        For Each oPayment In oBatch.Payments
            If Not oPayment.StatusCode = "-1" Then
                bReturnValue = True
                Exit For
            End If
        Next oPayment

        CheckOmitted = bReturnValue

    End Function

End Module
