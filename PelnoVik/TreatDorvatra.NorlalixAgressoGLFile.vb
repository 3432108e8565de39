' Writes Agresso general-ledger lines for bank payments into a timestamped text file. For one
' import format it also tags OCR payments and sets their pay code. The GL routine makes two passes
' over the same BabelFiles tree. The first writes a debit and contra pair for each payment tied to
' one fixed account; the second writes one debit line per batch and a single negated contra line
' each time the bank account changes. Both passes share running state (voucher number, type,
' division, GL and contra accounts, last account and client seen), so file and batch order decide
' which client settings each line gets. Voucher numbers used in the run are saved to the profile
' only when the second pass wrote lines; otherwise the output file is deleted.
Option Strict Off
Option Explicit On

Partial Module TreatDorvatra


    ''' <summary>
    ''' Returns True whenever it finishes; any failure is rethrown as a PaymentException instead of
    ''' returning False. sGLFileFixed is the file name given to ReplaceDateTimeStamp, iFileSetup_ID
    ''' is passed only to TreatFilter, and oFilesetup only supplies the file setup ID for the
    ''' backup.
    ''' </summary>
    Public Function TreatNORLALIX_Agresso_GLFile(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sGLFileFixed As String, ByVal iFileSetup_ID As Integer, ByVal oFilesetup As valdeNia.FileSetup) As Boolean

        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim bFileStarted As Boolean
        Dim sLine As String
        Dim sNewFileName As String
        Dim oProfileFilesetup As valdeNia.FileSetup
        Dim oFileHandling As valdeNia.BabelFileHandling
        Dim bOK As Boolean
        Dim nAmount As Double
        Dim sVoucherNo As String
        Dim bNumericFound As Boolean
        Dim iAccountNo As Long
        Dim bAllAmountsZero As Boolean
        ' Filled by GetAccounts; element (1, i) holds the account number compared with a payment's
        ' I_Account, and the upper bound of the second dimension sizes nTotalGL.
        Dim aBankAccounts(,) As String
        Dim nTotalGL() As Double
        Dim bGLLine As Boolean
        Dim sOldAccount As String
        Dim bFoundBalanceLines As Boolean
        Dim sVoucherType As String
        Dim sOneSpecialReportName As String = "E_ACCOUNT"
        Dim sOneAccount As String = "15038828875"
        Dim sAnotherAccount As String = "15038828876"
        Dim sContraAccount As String
        Dim bFromAccountFound As Boolean
        Dim bCheckAccountOK As Boolean
        Dim sStatus1 As String
        Dim sPayDate As String
        Dim sYear As String
        Dim sClientID As String
        Dim sDebetGLAccount As String
        Dim sCurrency As String
        Dim nNextTempNumber As Long
        Dim sVoucherPrefix As String
        Dim sDivision As String
        Dim sPrevclientNo As String
        Dim sAccountNo As String
        Dim lArrayCounter As Long
        Dim sTekst As String
        ' Maps client number to the voucher number computed for it in this run; a later
        ' computation for the same client overwrites the entry, and only the final value is saved
        ' to the profile.
        Dim aUsedClients As New System.Collections.Generic.Dictionary(Of String, String)


        Try

            sStatus1 = "BB"
            sYear = "BB"
            sVoucherType = "BB"
            sDivision = ""
            sClientID = CStr(True)
            sPayDate = ""
            ' Timestamped default voucher number, used only until a payment matches a client
            ' account, which replaces it with that client's next number.
            sVoucherNo = sStatus1 & Format(Now, "yyyyMMddHHmmss")

            ' Cleared after building the default, so the sStatus1 prefix added in every write call
            ' contributes nothing.
            sStatus1 = ""

            nAmount = 0
            sDebetGLAccount = ""
            sContraAccount = ""
            bFromAccountFound = False
            bCheckAccountOK = False
            sOldAccount = ""
            sPrevclientNo = ""
            bFileStarted = False
            bGLLine = False
            bFoundBalanceLines = False
            bAllAmountsZero = True


            ' ----- Make one single "batch" for each bank account -------

            ' Open textfile;
            sNewFileName = ReplaceDateTimeStamp(sGLFileFixed, False)
            ' Opened for appending and created if absent, so lines from both passes follow any
            ' content already in a file of that name; TristateFalse writes it as ASCII.
            oFile = oFs.OpenTextFile(sNewFileName, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            bFileStarted = True

            ' Array for storing total by account
            aBankAccounts = GetAccounts(oBabelFiles.VB_Profile.Company_ID, 0)
            ' One running total per account column: an upper bound of 3 gives four slots, indexed
            ' by iAccountNo.
            ReDim Preserve nTotalGL(UBound(aBankAccounts, 2))


            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' First pass: only payments whose trimmed receiver name or receiver
                        ' account equals sOneAccount are written here, each as its own debit and
                        ' contra pair.
                        If oPayment.E_Name.Trim = sOneAccount Or oPayment.E_Account.Trim = sOneAccount Then

                            sContraAccount = Nothing
                            bFromAccountFound = False
                            ' When the profile is not in use or no client account equals
                            ' I_Account, the voucher type, division, debit GL account and voucher
                            ' number stay as set by the previous match, while the contra account
                            ' stays Nothing.
                            If oPayment.VB_ProfileInUse Then
                                'Then use the account found in Profile to find account to use by this client
                                sAccountNo = oPayment.I_Account
                                bCheckAccountOK = False
                                For Each oProfileFilesetup In oBabelFile.VB_Profile.FileSetups
                                    For Each oClient In oProfileFilesetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If sAccountNo = oaccount.Account Then
                                                sOldAccount = oPayment.I_Account
                                                bCheckAccountOK = True
                                                ' The voucher type is re-read only when the client
                                                ' changes; division, GL and contra accounts and the
                                                ' voucher number below are refreshed on every match.
                                                If Not sPrevclientNo = oClient.ClientNo Then
                                                    If oBatch.VB_ProfileInUse Then
                                                        ' VoucherType2 takes priority over VoucherType; when
                                                        ' both are empty the previous type is kept.
                                                        If Not EmptyString(oClient.VoucherType2) Then
                                                            sVoucherType = Trim$(oClient.VoucherType2)
                                                        Else
                                                            If Not EmptyString(oClient.VoucherType) Then
                                                                sVoucherType = Trim$(oClient.VoucherType)
                                                            End If
                                                        End If
                                                    End If
                                                    sPrevclientNo = oClient.ClientNo
                                                End If

                                                If Not EmptyString(oClient.Division) Then
                                                    sDivision = Trim$(oClient.Division)
                                                Else
                                                    sDivision = ""
                                                End If

                                                sDebetGLAccount = Trim$(oaccount.GLAccount)

                                                ' Only the company and client IDs are passed; every
                                                ' other criterion is an empty string.
                                                sContraAccount = GetNoMatchAccount(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")

                                                ' Stored number plus one: "1234" gives Val 1234,
                                                ' plus one 1235, and Trim strips the leading space
                                                ' Str adds to positive numbers.
                                                If vbIsNumeric(oClient.VoucherNo.Trim, "0123456789") Then
                                                    sVoucherNo = Trim(Str(Val(oClient.VoucherNo) + 1))
                                                Else
                                                    ' For a value with non-digits, the prefix and number
                                                    ' from FindNumericPartOfString are rejoined with the
                                                    ' number raised by one and unpadded, so a returned
                                                    ' 99 becomes 100 after the prefix.
                                                    bNumericFound = FindNumericPartOfString(oClient.VoucherNo.Trim, nNextTempNumber, sVoucherPrefix)
                                                    sVoucherNo = sVoucherPrefix & (nNextTempNumber + 1).ToString
                                                End If
                                                ' The base is always the stored profile value, which
                                                ' is not updated until the end, so every match for
                                                ' the same client in this run yields the same
                                                ' number.
                                                aUsedClients(oClient.ClientNo) = sVoucherNo


                                                ' find index in array
                                                For lArrayCounter = 0 To UBound(aBankAccounts, 2)
                                                    ' If no column matches, iAccountNo keeps its
                                                    ' previous value (initially 0), so the amount is
                                                    ' totalled in that slot.
                                                    If oPayment.I_Account = aBankAccounts(1, lArrayCounter) Then
                                                        iAccountNo = lArrayCounter
                                                        Exit For
                                                    End If
                                                Next lArrayCounter

                                                ' Leaves the account loop at the first match; the
                                                ' bCheckAccountOK tests below then leave the client
                                                ' and file setup loops, so the first matching client
                                                ' in profile order wins.
                                                Exit For
                                            End If
                                        Next
                                        If bCheckAccountOK Then
                                            Exit For
                                        End If
                                    Next
                                    If bCheckAccountOK Then
                                        Exit For
                                    End If
                                Next
                            End If


                            ' Find date:
                            If Not EmptyString(oPayment.DATE_Payment) Then
                                ' Only an eight-character payment date is used, cut to its first
                                ' six characters; any other length leaves sPayDate empty, since it
                                ' is cleared after each pair.
                                If oPayment.DATE_Payment.Length = 8 Then
                                    sPayDate = oPayment.DATE_Payment.Substring(0, 6)
                                End If
                            End If

                            sTekst = ""
                            ' 04.07.2018
                            For Each oInvoice In oPayment.Invoices
                                For Each oFreeText In oInvoice.Freetexts
                                    ' Check on length
                                    ' Don't store lines as :"Beløp: xxxx"
                                    If oFreeText.Text.Length > 8 Then
                                        ' Texts longer than eight characters that start with
                                        ' "BELØP:" in any case are dropped; shorter ones are kept
                                        ' even if they start that way, so "Beløp: 1500" is dropped
                                        ' but "Beløp: 5" is kept.
                                        If oFreeText.Text.Substring(0, 6).ToUpper = "BELØP:" Then
                                            ' Don't store
                                        Else
                                            ' Free texts from all invoices are joined without
                                            ' separators.
                                            sTekst = sTekst & oFreeText.Text
                                        End If
                                    Else
                                        sTekst = sTekst & oFreeText.Text
                                    End If
                                Next oFreeText
                            Next oInvoice

                            ' Debit on the client's GL account for the payment's invoice amount;
                            ' the next line writes the same amount negated to the contra account,
                            ' so each pair nets to zero.
                            sLine = WriteAgresso_NORLALIXAgresso_GL(sStatus1 & sVoucherNo, sYear, sVoucherType, sDivision, sDebetGLAccount, sTekst, sPayDate, oPayment.MON_InvoiceCurrency, oPayment.MON_InvoiceAmount, oPayment.DATE_Value, False, " ", " ", " ", " ", " ", " ", " ")
                            oFile.WriteLine(sLine)
                            sLine = WriteAgresso_NORLALIXAgresso_GL(sStatus1 & sVoucherNo, sYear, sVoucherType, sDivision, sContraAccount, sTekst, sPayDate, oPayment.MON_InvoiceCurrency, oPayment.MON_InvoiceAmount * (-1), oPayment.DATE_Value, False, " ", " ", " ", " ", " ", " ", " ")
                            oFile.WriteLine(sLine)
                            ' Cleared so a later payment without an eight-character date does not
                            ' reuse this one.
                            sPayDate = ""
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' Called between the passes; the empty branch means a False result does not stop the
            ' second pass.
            If Not TreatFilter(oBabelFiles, iFileSetup_ID, False, _
            sOneSpecialReportName, sOneAccount, "") Then


            End If

            For Each oBabelFile In oBabelFiles
                ' Second pass: ISO 20022 files are skipped, and each other batch is represented by
                ' its first payment, whose account, dates, currency and name stand for the whole
                ' batch while the amount is the batch total.
                If Not oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.ISO20022 Then
                    'Can't use dbs with .. please use batch.payments(1);
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then
                            ' Payments is indexed from 1 here.
                            oPayment = oBatch.Payments.Item(1)
                            sCurrency = oPayment.MON_InvoiceCurrency

                            'Check if we are into a new account
                            If oPayment.I_Account <> sOldAccount Then
                                'Check if there is something to write to previous voucher
                                If bFromAccountFound Then
                                    sLine = WriteAgresso_NORLALIXAgresso_GL(sStatus1 & sVoucherNo, sYear, sVoucherType, sDivision, sContraAccount, sTekst, sPayDate, sCurrency, nAmount * (-1), oPayment.DATE_Value, False, " ", " ", " ", " ", " ", " ", " ")
                                    oFile.WriteLine(sLine)
                                End If
                                'Reset contra variables
                                sContraAccount = Nothing
                                nAmount = 0
                                bFromAccountFound = False

                                ' The lookup runs only when the account changes. sOldAccount is
                                ' updated only on a successful match, so an unmatched account is
                                ' looked up again for each batch; it and sPrevclientNo also carry
                                ' over from the first pass.
                                If oPayment.VB_ProfileInUse Then
                                    'Then use the account found in Profile to find account to use by this client
                                    sAccountNo = oPayment.I_Account
                                    bCheckAccountOK = False
                                    For Each oProfileFilesetup In oBabelFile.VB_Profile.FileSetups
                                        For Each oClient In oProfileFilesetup.Clients
                                            For Each oaccount In oClient.Accounts
                                                If sAccountNo = oaccount.Account Then
                                                    sOldAccount = oPayment.I_Account
                                                    bCheckAccountOK = True
                                                    ' Unlike the first pass, the voucher number here is
                                                    ' recomputed only when the client changes, so
                                                    ' consecutive accounts of one client share it.
                                                    If Not sPrevclientNo = oClient.ClientNo Then
                                                        If oBatch.VB_ProfileInUse Then
                                                            If Not EmptyString(oClient.VoucherType2) Then
                                                                sVoucherType = Trim$(oClient.VoucherType2)
                                                            Else
                                                                If Not EmptyString(oClient.VoucherType) Then
                                                                    sVoucherType = Trim$(oClient.VoucherType)
                                                                End If
                                                            End If
                                                        End If
                                                        sPrevclientNo = oClient.ClientNo

                                                        If vbIsNumeric(oClient.VoucherNo.Trim, "0123456789") Then
                                                            sVoucherNo = Trim(Str(Val(oClient.VoucherNo) + 1))
                                                        Else
                                                            bNumericFound = FindNumericPartOfString(oClient.VoucherNo.Trim, nNextTempNumber, sVoucherPrefix)
                                                            sVoucherNo = sVoucherPrefix & (nNextTempNumber + 1).ToString
                                                        End If
                                                        aUsedClients(oClient.ClientNo) = sVoucherNo
                                                    End If

                                                    If Not EmptyString(oClient.Division) Then
                                                        sDivision = Trim$(oClient.Division)
                                                    Else
                                                        sDivision = ""
                                                    End If

                                                    sDebetGLAccount = Trim$(oaccount.GLAccount)

                                                    sContraAccount = GetNoMatchAccount(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")

                                                    ' find index in array
                                                    For lArrayCounter = 0 To UBound(aBankAccounts, 2)
                                                        If oPayment.I_Account = aBankAccounts(1, lArrayCounter) Then
                                                            iAccountNo = lArrayCounter
                                                            Exit For
                                                        End If
                                                    Next lArrayCounter

                                                    Exit For
                                                End If
                                            Next
                                            If bCheckAccountOK Then
                                                Exit For
                                            End If
                                        Next
                                        If bCheckAccountOK Then
                                            Exit For
                                        End If
                                    Next
                                End If


                            End If


                            ' Find date:
                            If Not EmptyString(oPayment.DATE_Payment) Then
                                If oPayment.DATE_Payment.Length = 8 Then
                                    sPayDate = oPayment.DATE_Payment.Substring(0, 6)
                                End If
                            End If

                            ' 04.07.2018
                            sTekst = ""
                            ' Only for this Special value and import format, and payees whose name
                            ' contains FJORDKRAFT, the text is built from free texts containing
                            ' LEVERANDØR, trimmed and joined without separators.
                            If oBabelFile.Special = "NORLALIX_AGRESSO" Then
                                If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Telepay2PlussGarnoto Then
                                    If oPayment.E_Name.ToUpper.Contains("FJORDKRAFT") Then
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreeText In oInvoice.Freetexts
                                                If oFreeText.Text.ToUpper.Contains("LEVERANDØR") Then
                                                    sTekst = sTekst & oFreeText.Text.Trim
                                                End If
                                            Next oFreeText
                                        Next oInvoice
                                    End If
                                End If
                            End If
                            ' Any other batch, or one with no such text, uses the batch's bank
                            ' reference.
                            If sTekst.Length <= 0 Then
                                sTekst = oBatch.REF_Bank
                            End If

                            ' Debit for the batch total, not the first payment's amount, on the
                            ' client's GL account.
                            sLine = WriteAgresso_NORLALIXAgresso_GL(sStatus1 & sVoucherNo, sYear, sVoucherType, sDivision, sDebetGLAccount, sTekst, sPayDate, oPayment.MON_InvoiceCurrency, oBatch.MON_InvoiceAmount, oPayment.DATE_Value, False, " ", " ", " ", " ", " ", " ", " ")


                            oFile.WriteLine(sLine)

                            bFileStarted = True

                            ' Marks an open voucher so the next account change or the final step
                            ' writes its contra line.
                            bFromAccountFound = True
                            ' Accumulate;
                            nAmount = nAmount + oBatch.MON_InvoiceAmount
                            ' Per-account total; iAccountNo comes from the last lookup that
                            ' matched a column.
                            nTotalGL(iAccountNo) = nTotalGL(iAccountNo) + oBatch.MON_InvoiceAmount

                            bGLLine = True
                            ' Only second-pass lines set this, so first-pass pairs alone do not
                            ' keep the file.
                            bFoundBalanceLines = True


                        End If
                    Next oBatch
                End If
            Next oBabelFile

            ' Last voucher
            If bFromAccountFound Then
                ' The last open voucher has no following account change, so its contra line is
                ' written here with the last batch's currency and value date.
                sLine = WriteAgresso_NORLALIXAgresso_GL(sStatus1 & sVoucherNo, sYear, sVoucherType, sDivision, sContraAccount, sTekst, sPayDate, sCurrency, nAmount * (-1), oPayment.DATE_Value, False, " ", " ", " ", " ", " ", " ", " ")
                oFile.WriteLine(sLine)
            End If


            If Not bFoundBalanceLines Then
                ' Match on actual account, but no payments !!!;
                If Not oFile Is Nothing Then
                    ' The file must be closed before it can be deleted; clearing bFileStarted
                    ' keeps the Finally block from closing it again.
                    If bFileStarted Then
                        oFile.Close()
                        bFileStarted = False
                    End If

                    oFile = Nothing
                End If
                If Not oFs Is Nothing Then
                    oFs = Nothing
                End If

                ' A new FileSystemObject is created because the earlier one was released above.
                ' Since the file was opened for appending, deleting it also removes any first-pass
                ' lines and earlier content.
                oFs = New Scripting.FileSystemObject
                If oFs.FileExists(sNewFileName) Then
                    oFs.DeleteFile(sNewFileName, True)
                End If
            Else

                ' increase voucherno, for each client that took a number in this run, in every
                ' file setup that holds it; the other clients keep theirs
                For Each oProfileFilesetup In oBabelFile.VB_Profile.FileSetups
                    For Each oClient In oProfileFilesetup.Clients
                        ' A used client is updated in every file setup that holds it, so a client
                        ' present in several setups ends with the same number.
                        If aUsedClients.ContainsKey(oClient.ClientNo) Then
                            oClient.VoucherNo = aUsedClients(oClient.ClientNo)
                            oClient.Status = valdeNia.Profile.CollectionStatus.Changed
                        End If
                    Next oClient

                    ' Each setup is flagged ChangeUnder whether or not any of its clients changed,
                    ' and the profile is flagged the same way before Save(1) persists it.
                    oProfileFilesetup.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                Next
                oBabelFiles.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                oBabelFiles.VB_Profile.Save(1)

                oFileHandling = New valdeNia.BabelFileHandling
                oFileHandling.BackupPath = oBabelFiles.VB_Profile.BackupPath
                oFileHandling.SourceFile = sNewFileName
                oFileHandling.DeleteOriginalFile = False
                oFileHandling.FilesetupID = CShort(oFilesetup.FileSetup_ID)
                oFileHandling.InOut = "O"
                oFileHandling.Client = Nothing
                oFileHandling.TheFilenameHasACounter = False
                ' Copies the written output file to the profile's backup path as an outgoing file,
                ' keeping the original.
                bOK = oFileHandling.CreateBackup
                oFileHandling = Nothing
            End If
        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                ' Wraps the error with the current payment and input file name once a BabelFile
                ' has been reached.
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally

            If Not oFile Is Nothing Then
                ' Closes only if still open; the no-lines branch has already closed it.
                If bFileStarted Then oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try
        ' Reached only without an exception, so the result is always True.
        Return True

    End Function

    ''' <summary>
    ''' For QuaneRiaBgMax files, OCR payments get an "ID: " free text per invoice that has a
    ''' Unique_Id. Every payment in those files is then given PayCode 601.
    ''' </summary>
    Public Function Treat_QuaneRiaBGMax(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Try
            For Each oBabelFile In oBabelFiles
                If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.QuaneRiaBgMax Then
                    For Each oBatch In oBabelFile.Batches
                        ' The OCR test reads the payment's original PayCode before it is
                        ' overwritten with 601 below, so those two steps must stay in this order.
                        For Each oPayment In oBatch.Payments
                            ' sjekk om utbetaling (OCR-giro)
                            If IsOCR(oPayment.PayCode) Then
                                For Each oInvoice In oPayment.Invoices
                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                        ' Add("") creates an empty free text that is filled right
                                        ' after; invoices with an empty Unique_Id get none.
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        oFreeText.Text = "ID: " & Trim(oInvoice.Unique_Id)
                                    End If
                                Next
                            End If
                            ' overstyre betalingstype 601
                            oPayment.PayCode = "601"
                        Next oPayment
                    Next oBatch
                End If
            Next oBabelFile
        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try
        ' Returns True unless an exception is raised, in which case it is rethrown as a
        ' PaymentException.
        Return True
    End Function

End Module
