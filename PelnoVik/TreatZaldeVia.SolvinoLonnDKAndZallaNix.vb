' Reshapes parsed payment collections in three separate routines, each walking BabelFiles, then
' Batches, then Payments, and updating the objects in place or replacing them. TreatSolvinoLonn_DK
' fills each payment's receiver data from the Ansatte table in the ERP database. It then picks a
' debit account by bank country and converts Swedish and Norwegian amounts with a rate the user
' types in. TreatZallaNix collapses each file's payments into one payment per invoice currency.
' TreatObbeRenNO pulls an invoice number out of free text, or merges all free text into one
' invoice. Each routine wraps any failure in a PaymentException carrying the file and payment from
' its loops.
Option Strict Off
Option Explicit On

Imports ImportExport
Imports valdeNia
Imports Scripting
Imports valdeNia.BabelFiles.FileType

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Runs two passes over all payments. The first fills receiver data and stops the application
    ''' if any employee is missing. The second sets I_Account and converts amounts, so every payment
    ''' is enriched before any conversion happens.
    ''' </summary>
    Public Function TreatSolvinoLonn_DK(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim sSQL As String = ""
        Dim aConnections As String(,,)
        Dim sConnectionString As String = ""
        Dim sEmployee As String
        Dim sIBAN As String
        Dim sSEKAccount As String = ""
        Dim sNOKAccount As String = ""
        Dim sDKKAccount As String = ""
        Dim bFoundInDB As Boolean = False
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim nNOK_EuroRate As Double = 0
        Dim nSEK_EuroRate As Double = 0
        Dim sNOKRate As String = ""
        Dim bNewAccount As Boolean = False
        Dim sNames As String = ""
        Dim oMyDal As valdeNia.DAL = Nothing

        Try

            ' Fetch ERP-database
            ' always this instance
            aConnections = bb_utils.GetERPDBInfo(oBabelFiles.VB_Profile.Company_ID, 1, -1)
            oMyDal = New valdeNia.DAL
            ' Element (0,0,0) of the ERP info array holds the connection string and element
            ' (0,9,0) holds the provider; the DAL is always set to company 1 and profile 1.
            sConnectionString = aConnections(0, 0, 0)

            oMyDal.Provider = aConnections(0, 9, 0)
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            oMyDal.Company_ID = 1
            oMyDal.DBProfile_ID = 1
            oMyDal.Connectionstring = sConnectionString
            ' A failed connection throws with the DAL's message, and the Catch below turns it into
            ' a PaymentException.
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' The result is set to True before any work; failures throw rather than returning
            ' False.
            TreatSolvinoLonn_DK = True

            'sEmployee, find IBAN and BIC in vbbank
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' REF_Own is matched against the Medarbejder column; the next line doubles
                        ' single quotes so a name like O'Neil stays inside the SQL literal.
                        sEmployee = oPayment.REF_Own

                        sSQL = "SELECT * FROM Ansatte WHERE Medarbejder = '" & Replace(sEmployee, "'", "''") & "'"

                        oMyDal.SQL = sSQL

                        bNewAccount = False
                        ' If Reader_Execute returns False, the employee is neither filled in nor
                        ' listed as missing.
                        If oMyDal.Reader_Execute(-1) Then
                            ' When several rows match, each row overwrites the payment fields, so
                            ' the last row wins.
                            Do While oMyDal.Reader_ReadRecord
                                bNewAccount = True

                                sIBAN = oMyDal.Reader_GetString("IBAN", True)
                                ' Without an IBAN, clearing number and account number are joined
                                ' with no separator, e.g. "1234" and "567890" give "1234567890".
                                If vb_Utils.EmptyOrNullString(sIBAN) Then
                                    sIBAN = oMyDal.Reader_GetString("Regnr/Clearing", True) & oMyDal.Reader_GetString("Kontonummer", True)
                                End If
                                oPayment.E_Account = sIBAN
                                oPayment.BANK_SWIFTCode = oMyDal.Reader_GetString("BIC/SWIFT", True)

                                oPayment.E_Name = oMyDal.Reader_GetString("Förnamn", True) & " " & oMyDal.Reader_GetString("Efternamn", True)
                                oPayment.E_Adr1 = oMyDal.Reader_GetString("Adress", True)
                                oPayment.E_Zip = oMyDal.Reader_GetString("Postnummer", True)
                                oPayment.E_City = oMyDal.Reader_GetString("Stad", True)
                                oPayment.E_CountryCode = oMyDal.Reader_GetString("Landskod_bank", True)

                                ' Landskod_bank feeds both country codes; BANK_CountryCode decides
                                ' the account and currency handling in the second pass.
                                oPayment.BANK_CountryCode = oMyDal.Reader_GetString("Landskod_bank", True)
                            Loop
                            ' Only employees whose query ran but returned no rows are collected,
                            ' each followed by ", ".
                            If Not bNewAccount Then
                                sNames = sNames & sEmployee & ", "
                            End If
                        End If

                    Next
                Next
            Next

            'Fix end handle sNames
            If Len(sNames) > 2 Then
                ' Drops the trailing ", ", so "A1, B2, " becomes "A1, B2".
                sNames = Left$(sNames, Len(sNames) - 2)
                ' After the message, End stops the application at once, so the caller gets no
                ' result and no payment is converted.
                MsgBox("Disse ansatte ble ikke funnet i databasen" & vbCrLf & sNames & vbCrLf & vbCrLf & "PelnoVik avsluttes !", MsgBoxStyle.OkOnly, "Ansatte ikke funnet i database")
                End
            End If


            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Any code other than "NO" or "SE", including an empty one, gets the DKK
                        ' account and keeps its amount and currency.
                        If oPayment.BANK_CountryCode <> "NO" And oPayment.BANK_CountryCode <> "SE" Then
                            'Hvis ikke NO eller SE
                            If sDKKAccount = "" Then
                                'Hent Konto fra filesetup;
                                bFoundInDB = False
                                ' The account is looked up only while sDKKAccount is empty. If no
                                ' client has a DKK account, the search repeats for each such
                                ' payment and I_Account is set to "".
                                oFilesetup = oBabelFile.VB_Profile.FileSetups(iFileSetup_ID)

                                ' The first client holding a DKK account supplies it, and both
                                ' loops are left on that match.
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oaccount.CurrencyCode = "DKK" Then
                                            sDKKAccount = oaccount.Account
                                            bFoundInDB = True
                                            Exit For
                                        End If
                                    Next oaccount
                                    If bFoundInDB Then
                                        Exit For
                                    End If
                                Next oClient
                            End If
                            'Ny konto, sett til sDKKAccount;
                            oPayment.I_Account = sDKKAccount
                        End If

                        If oPayment.BANK_CountryCode = "SE" Then  ' SE
                            ' The SEK rate is asked for once per call, at the first SE payment,
                            ' and reused for every later one.
                            If nSEK_EuroRate = 0 Then
                                sNOKRate = "1,0000"
                                Do While True
                                    ' InputBox returns "" on Cancel, which becomes "0" below.
                                    ' Points are turned into commas, so "0.65" is read as "0,65"
                                    ' by CDbl, which follows the current culture.
                                    sNOKRate = InputBox("Oppgi valutaurs for SEK (1 til 1) mot DKK", "SEK-kurs", sNOKRate)
                                    sNOKRate = Replace(sNOKRate, ".", ",")

                                    If sNOKRate = "" Then
                                        sNOKRate = "0"
                                    End If
                                    ' Text that is not a number makes CDbl throw, which ends the
                                    ' routine through the Catch block.
                                    nSEK_EuroRate = System.Math.Round(CDbl(sNOKRate), 4)
                                    ' Only rates strictly between 0.5 and 2.5 are accepted. Any
                                    ' other non-zero value re-prompts silently with the last entry
                                    ' shown. Zero asks whether to stop: Yes ends the application,
                                    ' No asks again.
                                    If nSEK_EuroRate > 0.5 And nSEK_EuroRate < 2.5 Then
                                        Exit Do
                                    Else
                                        If nSEK_EuroRate = 0 Then
                                            If MsgBox("Avbryt PelnoVik ?", MsgBoxStyle.YesNo, "Avbryt?") = MsgBoxResult.Yes Then
                                                End
                                            End If

                                        End If
                                    End If
                                Loop
                            End If
                            ' The SEK account is cached like the DKK one: first client with a SEK
                            ' account, and the search repeats while none is found.
                            If sSEKAccount = "" Then
                                'Hent Konto fra filesetup;
                                bFoundInDB = False
                                oFilesetup = oBabelFile.VB_Profile.FileSetups(iFileSetup_ID)

                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oaccount.CurrencyCode = "SEK" Then
                                            sSEKAccount = oaccount.Account
                                            bFoundInDB = True
                                            Exit For
                                        End If
                                    Next oaccount
                                    If bFoundInDB Then
                                        Exit For
                                    End If
                                Next oClient

                            End If
                            'Ny konto, sett til sSEKAccount;
                            oPayment.I_Account = sSEKAccount
                            ' The amount is multiplied by the rate and rounded to whole units,
                            ' e.g. 12000 × 0.6543 = 7851.6 gives 7852.
                            oPayment.MON_InvoiceAmount = System.Math.Round(oPayment.MON_InvoiceAmount * nSEK_EuroRate, 0)
                            ' Transferred amount and both currencies are overwritten to match the
                            ' converted invoice amount.
                            oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                            oPayment.MON_InvoiceCurrency = "SEK"
                            oPayment.MON_TransferCurrency = "SEK"
                        End If

                        If oPayment.BANK_CountryCode = "NO" Then  ' NO
                            ' Same prompt rules as for SEK, with its own cached rate; sNOKRate is
                            ' reset to "1,0000" before each prompt.
                            If nNOK_EuroRate = 0 Then
                                sNOKRate = "1,0000"
                                Do While True
                                    sNOKRate = InputBox("Oppgi valutaurs for NOK (1 til 1) mot DKK", "NOK-kurs", sNOKRate)
                                    sNOKRate = Replace(sNOKRate, ".", ",")

                                    If sNOKRate = "" Then
                                        sNOKRate = "0"
                                    End If
                                    nNOK_EuroRate = System.Math.Round(CDbl(sNOKRate), 4)
                                    If nNOK_EuroRate > 0.5 And nNOK_EuroRate < 2.5 Then
                                        Exit Do
                                    Else
                                        If nNOK_EuroRate = 0 Then
                                            If MsgBox("Avbryt PelnoVik ?", MsgBoxStyle.YesNo, "Avbryt?") = MsgBoxResult.Yes Then
                                                End
                                            End If

                                        End If
                                    End If
                                Loop
                            End If
                            If sNOKAccount = "" Then
                                'Hent Konto fra filesetup;
                                bFoundInDB = False
                                oFilesetup = oBabelFile.VB_Profile.FileSetups(iFileSetup_ID)

                                ' Only the account loop is left on a match. The client loop runs
                                ' on, so the last client holding a NOK account supplies it.
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oaccount.CurrencyCode = "NOK" Then ' NOK
                                            sNOKAccount = oaccount.Account
                                            bFoundInDB = True
                                            Exit For
                                        End If
                                    Next oaccount
                                Next oClient
                            End If
                            'Ny konto, sett til sNOKAccount;
                            oPayment.I_Account = sNOKAccount
                            ' Converted and rounded the same way as the SE case, then labelled
                            ' NOK.
                            oPayment.MON_InvoiceAmount = System.Math.Round(oPayment.MON_InvoiceAmount * nNOK_EuroRate, 0)
                            oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                            oPayment.MON_InvoiceCurrency = "NOK"
                            oPayment.MON_TransferCurrency = "NOK"
                        End If
                    Next
                Next
            Next

        Catch ex As System.Exception

            ' The Catch reads oBabelFile and oPayment from the loops to attach the file name and
            ' payment to the exception when a file is known.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally

            ' The DAL is closed on both the normal and the exception path.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

        End Try

    End Function


    ''' <summary>
    ''' Builds a new BabelFiles with one batch per invoice currency in each file. Each batch holds a
    ''' single payment whose invoice amount is the sum over that currency. The new collection
    ''' replaces the caller's through the ByRef argument.
    ''' </summary>
    Public Function TreatZallaNix(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sOldInvoicecurrency As String
        Dim bNewBabelFile As Boolean
        Dim oBabelFiles2 As valdeNia.BabelFiles
        Dim oBabelFile2 As valdeNia.BabelFile
        Dim oNewPayment As valdeNia.Payment
        Dim oBatch2 As valdeNia.Batch
        Dim oBatches As valdeNia.Batches
        Dim oPayments As valdeNia.Payments
        Dim bNewBatch As Boolean

        Try

            'Structured advice
            sOldInvoicecurrency = ""
            bNewBabelFile = False
            'UPGRADE_NOTE: Object oBabelFiles2 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            oBabelFiles2 = New valdeNia.BabelFiles
            ' The new collection shares the source profile, so later steps see the same setup.
            oBabelFiles2.VB_Profile = (oBabelFiles.VB_Profile)
            For Each oBabelFile In oBabelFiles
                'UPGRADE_NOTE: Object oBabelFile2 may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                oBabelFile2 = bb_utils.CopyBabelFileObject(oBabelFile)
                oBabelFiles2.VB_AddWithObject(oBabelFile2)
                ' Whatever batches the copied file holds are dropped, so it ends up with only the
                ' currency batches built below.
                oBabelFile2.Batches = Nothing
                oBatches = New valdeNia.Batches
                oBabelFile2.Batches = oBatches
                For Each oBatch In oBabelFile.Batches
                    'lage en ny Batch
                    For Each oPayment In oBatch.Payments
                        sOldInvoicecurrency = oPayment.MON_InvoiceCurrency
                        bNewBatch = False
                        ' Batches are grouped by the currency of their only payment, and the
                        ' search restarts for each file because the batch list is new per file.
                        For Each oBatch2 In oBabelFile2.Batches
                            If oBatch2.Payments(1).MON_InvoiceCurrency = sOldInvoicecurrency Then
                                ' Only MON_InvoiceAmount is added. The first payment's transferred
                                ' amount, invoices and other fields stay as copied. For example,
                                ' NOK 100, SEK 50, NOK 30 give a NOK payment of 130 and a SEK
                                ' payment of 50.
                                oBatch2.Payments(1).MON_InvoiceAmount = oBatch2.Payments(1).MON_InvoiceAmount + oPayment.MON_InvoiceAmount
                                oBatch2.MON_InvoiceAmount = oBatch2.Payments(1).MON_InvoiceAmount
                                ' MON_BalanceIN counts the payments merged into the batch: 2 for
                                ' NOK and 1 for SEK in the example above.
                                oBatch2.MON_BalanceIN = oBatch2.MON_BalanceIN + 1
                                bNewBatch = True
                                Exit For
                            End If
                        Next oBatch2
                        If Not bNewBatch Then
                            ' new batchcode
                            oBatch2 = New valdeNia.Batch
                            ' The new batch takes its header data from the source batch of the
                            ' first payment seen in that currency.
                            bb_utils.CopyBatchObject(oBatch, oBatch2)
                            oBatch2.Payments = Nothing
                            oBabelFile2.Batches.VB_AddWithObject(oBatch2)
                            oPayments = New valdeNia.Payments
                            oBatch2.Payments = oPayments
                            oNewPayment = oBatch2.Payments.Add("")
                            bb_utils.CopyPaymentObject(oPayment, oNewPayment, -1)
                            oBatch2.MON_InvoiceAmount = oNewPayment.MON_InvoiceAmount
                            oBatch2.MON_BalanceIN = 1
                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile
            ' Reassigning the ByRef parameter hands the rebuilt collection back to the caller.
            oBabelFiles = Nothing
            oBabelFiles = oBabelFiles2

            TreatZallaNix = True

        Catch ex As System.Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Per payment, either sets invoice numbers found after "FAKTURA" in the first free text line,
    ''' or merges all free text of the payment into its first invoice. The merge happens only when
    ''' no number is found and that first invoice has no Unique_Id.
    ''' </summary>
    Public Function TreatObbeRenNO(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sTextline As String
        Dim i As Integer = 0
        Dim bFoundInvoice As Boolean = False

        Try

            TreatObbeRenNO = True

            sTextline = ""

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        bFoundInvoice = False
                        For Each oInvoice In oPayment.Invoices

                            If oInvoice.Freetexts.Count > 0 Then

                                ' Only the first free text line is checked, and the match is
                                ' case-sensitive.
                                If InStr(oInvoice.Freetexts.Item(1).Text, "FAKTURA") > 0 Then

                                    sTextline = oInvoice.Freetexts.Item(1).Text.Trim
                                    ' Skips nine characters from the start of "FAKTURA", i.e. the
                                    ' word plus two more. "FAKTURA: 12345 KID" leaves "12345 KID".
                                    sTextline = Mid$(sTextline, InStr(sTextline, "FAKTURA") + 9, 999).Trim
                                    If InStr(sTextline, " ") > 0 Then
                                        ' The number ends at the first space, so "12345 KID"
                                        ' becomes "12345".
                                        sTextline = Left$(sTextline, InStr(sTextline, " ") - 1)
                                    End If
                                    bFoundInvoice = True

                                    ' assign to invoice
                                    oInvoice.InvoiceNo = sTextline

                                    ' delete text
                                    For i = oInvoice.Freetexts.Count To 1 Step -1
                                        ' Removal runs from the last index down so that earlier
                                        ' indices stay valid while removing.
                                        oInvoice.Freetexts.Remove(i)
                                    Next i

                                End If

                            End If

                        Next oInvoice

                        ' Once a number was found, every invoice whose InvoiceNo is still empty is
                        ' removed, again iterating backwards.
                        If bFoundInvoice Then
                            ' delete any stuctured inviocies
                            For i = oPayment.Invoices.Count To 1 Step -1
                                oInvoice = oPayment.Invoices.Item(i)
                                If oInvoice.InvoiceNo = "" Then
                                    oPayment.Invoices.Remove(i)
                                End If
                            Next i
                        Else
                            ' no invoiceno found in freetext in existing payment
                            ' check if already mergedto onbe payment
                            If Len(oPayment.Invoices.Item(1).Unique_Id) = 0 Then

                                ' merge
                                sTextline = ""
                                ' Trimmed free text of all invoices is joined with no separator,
                                ' so words split across lines run together.
                                For Each oInvoice In oPayment.Invoices

                                    For Each oFreeText In oInvoice.Freetexts
                                        sTextline = sTextline & oFreeText.Text.Trim
                                    Next

                                Next

                                ' remove other invoices
                                For i = oPayment.Invoices.Count To 2 Step -1
                                    ' Only the first invoice is kept, and it receives the
                                    ' payment's amounts so the single invoice balances the
                                    ' payment.
                                    oPayment.Invoices.Remove(i)
                                Next i
                                oInvoice = oPayment.Invoices.Item(1)
                                ' remove existing freetexts
                                For i = oInvoice.Freetexts.Count To 1 Step -1
                                    oInvoice.Freetexts.Remove(i)
                                Next
                                oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                oInvoice.MON_TransferredAmount = oPayment.MON_TransferredAmount

                                ' Splits the merged text into 40-character lines, e.g. 95
                                ' characters give 40, 40 and 15. Empty text still adds one empty
                                ' line.
                                Do While True
                                    oFreeText = oInvoice.Freetexts.Add("")
                                    oFreeText.Text = Left$(sTextline, 40)
                                    If Len(sTextline) < 41 Then
                                        Exit Do
                                    Else
                                        sTextline = Mid$(sTextline, 41)
                                    End If
                                Loop

                            End If

                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As System.Exception
            ' Failures are rethrown as PaymentException, with file name and payment when a file is
            ' at hand.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

    End Function

End Module
