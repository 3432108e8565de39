' Turns matched payment data into semicolon-separated voucher lines for a GL import file and looks
' up related data in ERP databases. TreatIxdedorGLFile_TripleText walks every BabelFile, batch,
' payment and invoice. It takes the voucher number, voucher type and accounts from the filesetup
' client whose account matches the batch's first payment, and appends pairs of opposite-signed
' lines to the output file. It then backs the file up and saves the advanced voucher numbers
' through the profile. The two Gardavex helpers open an ERP connection from the rows GetERPDBInfo
' returns and read a VoNo value through it. TreatTorsatia_Feilfakt runs a configured check query
' for single-invoice OCR payments, rewrites the account and client number of each payment the
' query finds, and, like the other three routines, rethrows any failure as a PaymentException.
Option Strict Off
Option Explicit On

Imports Scripting
Imports valdeNia

Partial Module TreatDorvatra

    ''' <summary>
    ''' Returns True whenever it runs to the end, because every failure leaves through the Catch as
    ''' a PaymentException. bGLBank chooses between two modes. Bank mode writes one pair of lines
    ''' per batch that holds payments. Matching mode writes one pair per final invoice matched on
    ''' GL. Both modes share the closing step, which backs the file up and stores voucher numbers.
    ''' </summary>
    Public Function TreatIxdedorGLFile_TripleText(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sFilenameOut As String, ByVal bGLBank As Boolean, ByVal iFilesetup_ID As Integer, ByVal oFilesetup As valdeNia.FileSetup, ByVal sSpecial As String) As Boolean
        Dim oFileSystemObject As New Scripting.FileSystemObject
        Dim oFs As Scripting.TextStream
        Dim bFileOpen As Boolean = False
        Dim nBatchNoInFileCounter As Double = 0
        ' Holds the account of the last batch whose client was found. It starts empty, so the
        ' first batch with a non-empty account always triggers a client lookup.
        Dim sOldAccountNo As String = ""
        Dim oClient As valdeNia.Client
        Dim oAccount As valdeNia.Account
        Dim bAccountFound As Boolean
        Dim sVoucherNo As String
        Dim sLine As String = ""
        ' Every field, the last one included, is followed by this separator, so each written line
        ' ends with ';'.
        Dim sFN As String = ";" ' Fieldnames separated with ;
        Dim nAmount As Double
        Dim sMyText As String
        Dim sClientNo As String
        Dim bLinesAdded As Boolean = False
        Dim BabelFileHandling As valdeNia.BabelFileHandling
        Dim bAddClient As Boolean = True
        Dim bExported As Boolean
        Dim sNextVoucherNo As String
        Dim oVismaDal As valdeNia.DAL = Nothing
        Dim sSQL As String
        Dim nVoucherNo As Double
        Dim sDim1 As String
        Dim bCorrectString As Boolean
        Dim sTmp As String
        Dim bFileExisted As Boolean = False
        ' Maps each client looked up in this run to the voucher number given to it. The key is the
        ' client object itself, so a client met again overwrites its entry instead of adding one.
        ' The values reach VoucherNo2 only after lines were written.
        Dim aUsedClients As New System.Collections.Generic.Dictionary(Of valdeNia.Client, String)

        Try
            ' Variables used to sum up GLBank vouchers
            Dim nTotalAmount As Double = 0
            ' Holds the I_Account of the last payment whose invoice amount went into nTotalAmount,
            ' and is passed on to dbUpDayTotals.
            Dim sOldCurrency As String

            If bGLBank Then
                ' In bank mode "_Bank" is put into the name before the date/time stamp is
                ' replaced, so bank lines go to a file apart from the matching-mode file.
                sFilenameOut = vb_Utils.AddTextToFilename(sFilenameOut, "_Bank", True, False)
                sFilenameOut = vb_Utils.ReplaceDateTimeStamp(sFilenameOut, False)
                ' Existence is recorded before opening because OpenTextFile with create set to
                ' True makes the file. The cleanup on a run without lines deletes only a file this
                ' run created. ForAppending keeps earlier content and adds lines at the end, and
                ' TristateFalse opens the file as ASCII.
                bFileExisted = oFileSystemObject.FileExists(sFilenameOut)
                oFs = oFileSystemObject.OpenTextFile(sFilenameOut, IOMode.ForAppending, True, Tristate.TristateFalse)
            Else
                sFilenameOut = vb_Utils.ReplaceDateTimeStamp(sFilenameOut, False)
                bFileExisted = oFileSystemObject.FileExists(sFilenameOut)
                oFs = oFileSystemObject.OpenTextFile(sFilenameOut, IOMode.ForAppending, True, Tristate.TristateFalse)
            End If

            If bGLBank Then
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        ' Batches without payments are skipped, because every line reads
                        ' Payments(1).
                        If oBatch.Payments.Count > 0 Then

                            ' REF_Bank is forced to exactly 10 characters and written back to the
                            ' batch. A longer value keeps its last 10 characters ("ABCDEFGHIJKL"
                            ' becomes "CDEFGHIJKL"), and a shorter one goes through PadRight with
                            ' "0". The result ends up in the bank line's text field.
                            If Len(oBatch.REF_Bank) > 10 Then
                                oBatch.REF_Bank = Right$(oBatch.REF_Bank, 10)
                            ElseIf Len(oBatch.REF_Bank) < 10 Then
                                oBatch.REF_Bank = PadRight(oBatch.REF_Bank, 10, "0")
                            End If

                            ' The client lookup runs only when the first payment's account differs
                            ' from the last one found, so consecutive batches on one account reuse
                            ' the voucher number, type and accounts. If no client account matches,
                            ' bAccountFound stays False and sOldAccountNo is not updated. The line
                            ' fields then keep the values of the previous lookup.
                            If sOldAccountNo <> oBatch.Payments(1).I_Account Then
                                ' get new voucherno
                                bAccountFound = False
                                For Each oClient In oFilesetup.Clients
                                    For Each oAccount In oClient.Accounts
                                        If oBatch.Payments(1).I_Account = oAccount.Account Then
                                            sDim1 = Trim(oAccount.GLAccount)
                                            sMyText = Trim(oAccount.GLResultsAccount)
                                            sOldAccountNo = oBatch.Payments(1).I_Account
                                            bAccountFound = True
                                            ' The voucher number is the client's stored VoucherNo2
                                            ' plus one, so "1200" gives "1201". VoucherNo2 itself
                                            ' changes only after the loops, so every lookup of the
                                            ' same client in one run yields the same number, and
                                            ' all that client's lines share it.
                                            nVoucherNo = CDbl(oClient.VoucherNo2) + 1
                                            sNextVoucherNo = nVoucherNo.ToString
                                            sVoucherNo = oClient.VoucherType2
                                            aUsedClients(oClient) = sNextVoucherNo
                                            Exit For
                                        End If
                                    Next oAccount
                                    ' Exit For above leaves only the account loop; this check then
                                    ' stops the client loop, so the first matching client in
                                    ' filesetup order wins.
                                    If bAccountFound Then
                                        Exit For

                                    End If
                                Next oClient
                            End If

                            bLinesAdded = True
                            ' One line in bank-account
                            sLine = ""
                            ' Each line has 28 fields: record type, voucher number, date, voucher
                            ' type, two empty fields, account, a "0", twelve empty fields, text,
                            ' five empty fields, "T" and the amount. Column positions depend on
                            ' the count of empty separators, so adding or removing one shifts
                            ' every later column.
                            sLine = sLine & "GBAT10" & sFN ' aty
                            sLine = sLine & sNextVoucherNo & sFN ' biläg
                            ' Every line of a batch takes the first payment's DATE_Payment as its
                            ' voucher date.
                            sLine = sLine & oBatch.Payments(1).DATE_Payment & sFN ' datum
                            sLine = sLine & sVoucherNo & sFN ' dokumenttyp
                            sLine = sLine & sFN & sFN
                            sLine = sLine & sDim1 & sFN ' kontantkonto
                            sLine = sLine & "0" & sFN ' beloppsfält
                            sLine = sLine & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN
                            sLine = sLine & "PelnoVik - Ref: " & oBatch.REF_Bank & sFN ' Text
                            sLine = sLine & sFN & sFN & sFN & sFN & sFN
                            sLine = sLine & "T" & sFN ' T-transaktion
                            ' The GLAccount line gets the absolute batch amount and the
                            ' GLResultsAccount line gets the same value with a leading "-". For
                            ' example, MON_InvoiceAmount -1500 gives the absolute value 1500 first
                            ' and "-" before 1500 second, so the voucher balances whatever the
                            ' batch's own sign.
                            sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oBatch.MON_InvoiceAmount), "", ".") & sFN ' T-belopp

                            oFs.WriteLine(sLine)

                            ' The same voucher
                            sLine = ""
                            sLine = sLine & "GBAT10" & sFN ' aty
                            sLine = sLine & sNextVoucherNo & sFN ' biläg
                            sLine = sLine & oBatch.Payments(1).DATE_Payment & sFN ' datum
                            sLine = sLine & sVoucherNo & sFN ' dokumenttyp
                            sLine = sLine & sFN & sFN
                            sLine = sLine & sMyText & sFN ' kontantkonto
                            sLine = sLine & "0" & sFN ' beloppsfält
                            sLine = sLine & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN
                            sLine = sLine & "Innbetaling" & sFN ' Text
                            sLine = sLine & sFN & sFN & sFN & sFN & sFN
                            sLine = sLine & "T" & sFN ' T-transaktion
                            sLine = sLine & "-" & ConvertFromAmountToString(System.Math.Abs(oBatch.MON_InvoiceAmount), "", ".") & sFN ' T-belopp

                            oFs.WriteLine(sLine)

                        End If

                    Next oBatch
                Next oBabelFile

            Else
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches

                        ' This is the same 10-character normalization as in bank mode. Here the
                        ' value is only stored back on the batch, since matching-mode lines take
                        ' their text from invoice freetexts.
                        If Len(oBatch.REF_Bank) > 10 Then
                            oBatch.REF_Bank = Right$(oBatch.REF_Bank, 10)
                        ElseIf Len(oBatch.REF_Bank) < 10 Then
                            oBatch.REF_Bank = PadRight(oBatch.REF_Bank, 10, "0")
                        End If

                        For Each oPayment In oBatch.Payments
                            ' Only payments with MatchStatus Matched are written; all others are
                            ' left untouched, their Exported flag included.
                            If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then

                                ' Check account
                                If sOldAccountNo <> oBatch.Payments(1).I_Account Then
                                    ' get new voucherno
                                    bAccountFound = False
                                    For Each oClient In oFilesetup.Clients
                                        For Each oAccount In oClient.Accounts
                                            If oBatch.Payments(1).I_Account = oAccount.Account Then
                                                sDim1 = Trim(oAccount.GLAccount)
                                                sMyText = Trim(oAccount.GLResultsAccount)
                                                sOldAccountNo = oBatch.Payments(1).I_Account
                                                bAccountFound = True
                                                nVoucherNo = CDbl(oClient.VoucherNo2) + 1
                                                sNextVoucherNo = nVoucherNo.ToString
                                                sVoucherNo = oClient.VoucherType2
                                                aUsedClients(oClient) = sNextVoucherNo
                                                Exit For
                                            End If
                                        Next oAccount
                                        If bAccountFound Then
                                            Exit For

                                        End If
                                    Next oClient
                                End If

                                ' bExported starts True for each payment and is cleared by any
                                ' final invoice not matched on GL, so Exported is set only when
                                ' every final invoice was written. Invoices with MATCH_Final False
                                ' neither write lines nor clear the flag, and a payment without
                                ' invoices is still marked exported.
                                bExported = True

                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Final Then
                                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then

                                            ' Payment and invoice are both flagged for the special
                                            ' report whenever a GL line pair is written for the
                                            ' invoice.
                                            oPayment.ToSpecialReport = True
                                            oInvoice.ToSpecialReport = True
                                            bLinesAdded = True
                                            ' One line in bank-account
                                            sLine = ""
                                            sLine = sLine & "GBAT10" & sFN ' aty
                                            sLine = sLine & sNextVoucherNo & sFN ' biläg
                                            sLine = sLine & oBatch.Payments(1).DATE_Payment & sFN ' datum
                                            sLine = sLine & sVoucherNo & sFN ' dokumenttyp
                                            sLine = sLine & sFN & sFN
                                            sLine = sLine & sMyText & sFN ' kontantkonto
                                            sLine = sLine & "0" & sFN ' beloppsfält
                                            sLine = sLine & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN

                                            ' Text from freetexts with qualifier > 3
                                            sTmp = ""
                                            ' Freetexts with Qualifier above 3 are joined with no
                                            ' separator. Semicolons become commas because ";" is
                                            ' the field separator and would split the field. The
                                            ' text is then cut to its first 30 characters.
                                            For Each oFreeText In oInvoice.Freetexts
                                                If oFreeText.Qualifier > 3 Then
                                                    sTmp = sTmp & oFreeText.Text
                                                End If
                                            Next oFreeText
                                            If Not EmptyString(sTmp) Then
                                                sTmp = sTmp.Replace(";", ",")
                                            End If
                                            If Len(sTmp) > 30 Then
                                                sLine = sLine & Left$(sTmp, 30) & sFN
                                            Else
                                                sLine = sLine & sTmp & sFN
                                            End If

                                            sLine = sLine & sFN & sFN & sFN & sFN & sFN
                                            sLine = sLine & "T" & sFN ' T-transaktion
                                            ' The pair balances whatever the sign. An invoice of
                                            ' 250 gives 250 on the GLResultsAccount line and "-"
                                            ' before 250 on the MATCH_ID line. An invoice of -250
                                            ' gives "-" before 250 first and 250 second.
                                            If oInvoice.MON_InvoiceAmount >= 0 Then
                                                sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & sFN ' T-belopp
                                            Else
                                                sLine = sLine & "-" & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & sFN ' T-belopp
                                            End If

                                            oFs.WriteLine(sLine)

                                            ' The same voucher
                                            sLine = ""
                                            sLine = sLine & "GBAT10" & sFN ' aty
                                            sLine = sLine & sNextVoucherNo & sFN ' biläg
                                            sLine = sLine & oBatch.Payments(1).DATE_Payment & sFN ' datum
                                            sLine = sLine & sVoucherNo & sFN ' dokumenttyp
                                            sLine = sLine & sFN & sFN
                                            ' The counter-line posts to the account held in the
                                            ' invoice's trimmed MATCH_ID.
                                            sLine = sLine & oInvoice.MATCH_ID.Trim & sFN ' kontantkonto
                                            sLine = sLine & "0" & sFN ' beloppsfält
                                            sLine = sLine & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN & sFN

                                            ' Text from freetexts with qualifier > 3
                                            sTmp = ""
                                            ' The text is rebuilt the same way for the second
                                            ' line, so both lines of the pair carry identical
                                            ' text.
                                            For Each oFreeText In oInvoice.Freetexts
                                                If oFreeText.Qualifier > 3 Then
                                                    sTmp = sTmp & oFreeText.Text
                                                End If
                                            Next oFreeText
                                            If Not EmptyString(sTmp) Then
                                                sTmp = sTmp.Replace(";", ",")
                                            End If
                                            If Len(sTmp) > 30 Then
                                                sLine = sLine & Left$(sTmp, 30) & sFN
                                            Else
                                                sLine = sLine & sTmp & sFN
                                            End If

                                            sLine = sLine & sFN & sFN & sFN & sFN & sFN
                                            sLine = sLine & "T" & sFN ' T-transaktion
                                            If oInvoice.MON_InvoiceAmount >= 0 Then
                                                sLine = sLine & "-" & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".") & sFN ' T-belopp
                                            Else
                                                sLine = sLine & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & sFN ' T-belopp
                                            End If

                                            oFs.WriteLine(sLine)
                                            ' Add to sum in bankaccount
                                            nTotalAmount = nTotalAmount + oInvoice.MON_InvoiceAmount
                                            sOldCurrency = oPayment.I_Account
                                        Else
                                            ' Not matchtype matchedonGL, then skip it
                                            bExported = False
                                        End If
                                    End If
                                Next oInvoice

                                If bExported Then
                                    oPayment.Exported = True
                                End If

                            End If
                        Next oPayment

                    Next oBatch
                Next oBabelFile
            End If

            If Not bGLBank Then
                ' Day totals are recorded only in matching mode and only for a positive net sum;
                ' invoices of 300 and -500 sum to -200, so nothing is recorded. The date comes
                ' from the current clock through DateToString, not from the payments.
                If nTotalAmount > 0 Then
                    dbUpDayTotals(False, DateToString(Now), nTotalAmount, "Matched_GL", sOldCurrency, oBabelFiles.VB_Profile.Company_ID)
                End If
            End If

            ' If no line was written, the file is closed and, if this run created it, deleted. No
            ' backup is made and no voucher number is stored.
            If bLinesAdded Then
                ' The stream must be closed before the file can be copied.
                If Not oFs Is Nothing Then
                    oFs.Close()
                    oFs = Nothing
                End If
                If bAddClient Then
                    ' Add historyinformation (do not delete the file)
                    BabelFileHandling = New valdeNia.BabelFileHandling
                    BabelFileHandling.BackupPath = oBabelFiles.VB_Profile.BackupPath
                    BabelFileHandling.SourceFile = sFilenameOut
                    BabelFileHandling.DeleteOriginalFile = False
                    ' CShort throws an OverflowException for an ID above the Short range, and that
                    ' error leaves through the Catch as a PaymentException.
                    BabelFileHandling.FilesetupID = CShort(oFilesetup.FileSetup_ID)
                    BabelFileHandling.InOut = "O"
                    BabelFileHandling.Client = CStr(Nothing)
                    BabelFileHandling.TheFilenameHasACounter = False
                    bAddClient = BabelFileHandling.CreateBackup
                    BabelFileHandling = Nothing

                End If

                ' mark accounts used, with new voucherno
                For Each kvpClient As System.Collections.Generic.KeyValuePair(Of valdeNia.Client, String) In aUsedClients
                    kvpClient.Key.VoucherNo2 = kvpClient.Value
                    ' Marking each client as changed and its parents as ChangeUnder lets Save(1)
                    ' persist the new voucher numbers, so the next run continues from them.
                    kvpClient.Key.Status = valdeNia.Profile.CollectionStatus.Changed
                Next kvpClient
                oFilesetup.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                oBabelFiles.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                oBabelFiles.VB_Profile.Save(1)

            Else
                If Not oFs Is Nothing Then
                    oFs.Close()
                    oFs = Nothing
                End If
                If bGLBank Then
                    If Not bFileExisted Then oFileSystemObject.DeleteFile(sFilenameOut, True)
                Else
                    If Not bFileExisted Then oFileSystemObject.DeleteFile(sFilenameOut, True)
                End If

            End If

        Catch ex As Exception

            ' While a BabelFile is being processed, the exception carries the current payment and
            ' that file's FilenameIn; otherwise it carries only the message and the inner
            ' exception.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally

            If Not oAccount Is Nothing Then
                oAccount = Nothing
            End If
            If Not oClient Is Nothing Then
                oClient = Nothing
            End If

            ' Closes the stream when an exception left it open; on the normal path it is already
            ' Nothing here.
            If Not oFs Is Nothing Then
                oFs.Close()
                oFs = Nothing
            End If
            If Not oFileSystemObject Is Nothing Then
                oFileSystemObject = Nothing
            End If

        End Try

        Return True

    End Function


    ''' <summary>
    ''' Returns a DAL already connected to the ERP database set up under the key VISMA_BUSINESS for
    ''' lCompanyNo. A missing setup, a failed connection or a bad provider value all come back as a
    ''' PaymentException.
    ''' </summary>
    Private Function Gardavex_ConnectToVismaBusiness(lCompanyNo As Long) As valdeNia.DAL
        Dim oVismaDal As valdeNia.DAL = Nothing
        Dim aERPInfoArray(,,) As String
        Dim iFilesetupOut As Integer
        Dim bSQLServer As Boolean
        Dim i As Long
        Dim sConnectionString As String

        Try
            Dim sUID As String
            Dim sPWD As String
            ' The first index of the returned array is the setup row. The second picks a column: 0
            ' holds the connection string, 1 the user, 2 the password, 4 the name matched below
            ' and 9 the provider. Each is read with third index 0, and the name is compared in
            ' upper case.
            aERPInfoArray = GetERPDBInfo(lCompanyNo, 3, -1)
            For i = 0 To UBound(aERPInfoArray, 1)

                If UCase(aERPInfoArray(i, 4, 0)) = "VISMA_BUSINESS" Then
                    sConnectionString = Trim(aERPInfoArray(i, 0, 0))
                    Exit For
                End If
            Next i

            ' A For loop that ends without Exit For leaves i one past UBound. With rows 0 to 2 and
            ' no match, i ends at 3 and the setup counts as missing.
            If i > UBound(aERPInfoArray, 1) Then
                Throw New Exception("Fant ikke ERP-oppsett for VISMA_BUSINESS.")
            End If

            sUID = aERPInfoArray(i, 1, 0)
            sPWD = aERPInfoArray(i, 2, 0)
            ' The placeholders UID and PWD after an "=" are replaced case-insensitively. For
            ' example, "User ID=uid" becomes "User ID=" followed by the stored user.
            sConnectionString = Replace(sConnectionString, "=UID", "=" & sUID, , , vbTextCompare)
            sConnectionString = Replace(sConnectionString, "=PWD", "=" & sPWD, , , vbTextCompare)

            oVismaDal = New valdeNia.DAL
            oVismaDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB

            oVismaDal.Connectionstring = sConnectionString
            ' CInt throws if column 9 is not numeric, which ends in the Catch.
            oVismaDal.Provider = CInt(aERPInfoArray(i, 9, 0))
            oVismaDal.Company_ID = lCompanyNo
            oVismaDal.DBProfile_ID = 1
            If oVismaDal.ConnectToDB() = False Then
                Throw New Exception(oVismaDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try
        Return oVismaDal
    End Function
    ''' <summary>
    ''' Runs the SQL stored under "GARDAVEX_GETNEXTINVOICENO" and returns VoNo as a number.
    ''' </summary>
    Private Function Gardavex_FindNextVoNo(ByVal lCompanyNo As Long, ByVal oVismaDal As valdeNia.DAL) As Double
        ' The SQL is found by comparing column 2 at third index 1 with the name in upper case, and
        ' is taken from column 0 at the same index. When no row matches, sSQL is never assigned,
        ' and the EmptyString check reports it.
        Dim sSQL As String
        Dim sVoNo As String
        Dim aERPInfoArray(,,) As String
        Try

            aERPInfoArray = GetERPDBInfo(lCompanyNo, 5, -1)
            For i As Long = 0 To UBound(aERPInfoArray, 1)

                If UCase(aERPInfoArray(i, 2, 1)) = "GARDAVEX_GETNEXTINVOICENO" Then
                    sSQL = Trim(aERPInfoArray(i, 0, 1))
                    Exit For
                End If

            Next i

            If EmptyString(sSQL) Then
                Throw New Exception("Fant ikke SQL-en med navn GARDAVEX_GETNEXTINVOICENO")
            End If

            oVismaDal.SQL = sSQL
            If oVismaDal.Reader_Execute(-1) Then
                If oVismaDal.Reader_HasRows = True Then
                    ' All rows are read and each one overwrites sVoNo, so the result is VoNo from
                    ' the last row returned. CDbl at the end throws if that value is not numeric.
                    Do While oVismaDal.Reader_ReadRecord()
                        sVoNo = oVismaDal.Reader_GetString("VoNo", False)
                    Loop

                Else
                    Throw New Exception("PelnoVik klarer ikke å utlede sist brukte bilagsnummer fra Visma Business.")
                End If
            Else
                Throw New Exception(oVismaDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return CDbl(sVoNo)

    End Function

    ''' <summary>
    ''' Returns -1 whenever it finishes without an exception. Its effect is the in-place change of
    ''' payments in oBabelFiles, which callers see through the collection.
    ''' </summary>
    Public Function TreatTorsatia_Feilfakt(ByVal oBabelFiles As valdeNia.BabelFiles) As Integer
        Dim oVismaDal As valdeNia.DAL = Nothing
        Dim lCompanyNo As Long
        Dim sSQL As String
        Dim sNewSQL As String
        Dim sVismaServer As String = ""
        Dim sVismaUID As String = ""
        Dim sVismaPWD As String = ""
        Dim lCounter As Long = 1
        Dim sConnectionString As String
        Dim aERPInfoArray(,,) As String

        Try
            'Need to find the spesialstring in filesetup_out
            aERPInfoArray = GetERPDBInfo(1, 5, -1)
            For i As Long = 0 To UBound(aERPInfoArray, 3)

                If UCase(aERPInfoArray(0, 4, i)) = "KIDSJEKK" Then
                    sSQL = Trim(aERPInfoArray(0, 0, i))
                End If
            Next i

            If Not EmptyString(sSQL) Then
                aERPInfoArray = GetERPDBInfo(lCounter, 1, -1)
                sVismaServer = aERPInfoArray(0, 0, 0)
                sVismaUID = aERPInfoArray(0, 1, 0)
                sVismaPWD = aERPInfoArray(0, 2, 0)

                sConnectionString = Replace(UCase(sVismaServer), "=UID", "=" & sVismaUID, , , vbBinaryCompare)
                sConnectionString = Replace(UCase(sConnectionString), "=PWD", "=" & sVismaPWD, , , vbBinaryCompare)

                ' Open SQL server connection
                oVismaDal = New valdeNia.DAL
                oVismaDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
                ' The connection uses company 1, since lCounter keeps its starting value, and
                ' DBProfile_ID 1.
                oVismaDal.Company_ID = lCounter
                oVismaDal.DBProfile_ID = 1
                If Not oVismaDal.ConnectToDB() Then
                    Throw New Exception(oVismaDal.ErrorMessage)
                End If

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then
                            For Each oPayment In oBatch.Payments
                                ' Only payments that IsOCR accepts and that have exactly one
                                ' invoice are checked; all others pass through unchanged.
                                If IsOCR(oPayment.PayCode) Then
                                    If oPayment.Invoices.Count = 1 Then
                                        For Each oInvoice In oPayment.Invoices
                                            ' Placeholders are filled case-insensitively.
                                            ' BB_MyText gets the invoice's Unique_Id, where & ""
                                            ' turns Nothing into "", with single quotes doubled so
                                            ' it stays inside an SQL string literal. BB_ClientNo
                                            ' gets MIBEDEX. BB_Amount gets Str of the amount
                                            ' trimmed; Str always uses a period and puts a leading
                                            ' space before positive numbers, so 1250.5 becomes
                                            ' "1250.5".
                                            sNewSQL = Replace(sSQL, "BB_MyText", (oInvoice.Unique_Id & "").Replace("'", "''"), , , vbTextCompare)
                                            sNewSQL = Replace(sNewSQL, "BB_ClientNo", "MIBEDEX", , , vbTextCompare)
                                            sNewSQL = Replace(sNewSQL, "BB_Amount", Trim$(Str(oInvoice.MON_InvoiceAmount)), , , vbTextCompare)
                                            oVismaDal.SQL = sNewSQL
                                            ' Any returned row moves the payment to the fixed
                                            ' account and to client number MIBEDEX. A query that
                                            ' fails or returns no rows leaves the payment as it
                                            ' was.
                                            If oVismaDal.Reader_Execute(-1) Then
                                                If oVismaDal.Reader_HasRows = True Then
                                                    ' Change fromaccount
                                                    oPayment.I_Account = "15038640175" ' Hardcoded change of account
                                                    oPayment.VB_ClientNo = "MIBEDEX"
                                                End If
                                            End If
                                        Next oInvoice

                                    End If 'If oPayment.Invoices.Count = 1 Then
                                End If 'If IsOCR(oPayment.PayCode) Then

                            Next oPayment
                        End If ' If oBatch.Payments.Count > 0
                    Next oBatch
                Next oBabelFile

            Else
                ' A missing KIDSJEKK SQL stops processing before any payment is changed.
                Throw New Exception("Fant ikke SQL-en med Spesial = KIDSJEKK")

            End If

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return -1

    End Function


End Module
