' Writes matched postings from the loaded BabelFiles to a quoted, semicolon-delimited text file,
' in one of two modes chosen by bGLBank. In bank mode each batch with payments gives one debit
' line and one credit line for the batch total. In GL mode each final invoice matched on GL gives
' a line pair between the invoice's MATCH_ID and the account's GL result account. Both modes take
' the GL accounts, currency and next voucher number from the file setup's clients by the batch's
' first payment account, and write a three-line header before the first posting. After writing, a
' GL run updates day totals, and any run that wrote lines backs up the file and saves the voucher
' number and changed statuses through the profile.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Module TreatDorvatra

    'XNET - Added function for export of accounting file - will be used by others
    Public Function TreatGardavexGLFile_VismaB(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sFilenameOut As String, ByVal bGLBank As Boolean, ByVal iFilesetup_ID As Integer, ByVal oFilesetup As valdeNia.FileSetup, ByVal sSpecial As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim bFirstAcc As Boolean
        Dim nTotalAmount As Double
        Dim sCurrentAccount As String
        Dim sDebit As String
        Dim sCredit As String
        Dim nTotalFile As Double
        Dim sTmpI_Account As String
        Dim sGLAccount As String
        Dim sGLResultAccount As String
        Dim sDato As String
        Dim bAccountOK As Boolean
        Dim sText As String
        Dim sDelimiter As String = ";"
        Dim nSumAmountPerAccount As Double
        Dim oAccount As valdeNia.Account
        Dim sFreetext As String
        Dim sVoucherNo As String
        Dim sVoucherType As String
        Dim bReturnvalue As Boolean = False
        Dim sOldBackupPath As String
        Dim sCurrency As String
        Dim oClient As valdeNia.Client
        Dim oVoucherClient As valdeNia.Client = Nothing
        Dim bFound As Boolean
        Dim oFileBackup As valdeNia.BabelFileHandling
        Dim bFinalExport As Boolean = False
        Dim sSpecialREP As String
        Dim dc As valdeNia.DAL = Nothing

        ' Fixed codes: sSrcTp and sBnkAcc fill the second and fourth values of the header's data
        ' line, and sTrsCd fills the VoTp column of every posting line.
        Dim sSrcTp As String = "8"
        Dim sBnkAcc As String = "31"
        Dim sTrsCd As String = "81"

        Try

            ' bFirstAcc becomes True when the header is written, so it also shows at the end
            ' whether any posting was written at all.
            bFirstAcc = False
            nTotalAmount = 0
            sCurrentAccount = ""
            sText = ""

            'Create a TextFiles object.
            ' First create a FileSystemObject and use it to open textfiles
            oFs = New Scripting.FileSystemObject
            If bGLBank Then
                ' Bank exports get "_Bank" added to the name before the date-time stamp is
                ' replaced, which keeps them apart from the GL file of the same setup.
                sFilenameOut = vb_Utils.AddTextToFilename(sFilenameOut, "_Bank", True, False)
                sFilenameOut = vb_Utils.ReplaceDateTimeStamp(sFilenameOut, False)
                ' The file is opened for appending and created if missing, as ASCII
                ' (TristateFalse); a second run on the same name adds a new header and new lines
                ' after the old content.
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            Else
                sFilenameOut = vb_Utils.ReplaceDateTimeStamp(sFilenameOut, False)
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            End If

            If bGLBank Then
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then
                            ' REF_Bank is forced to 10 characters on the batch object itself, so
                            ' the change persists after this export: "ABCDEFGHIJKL" keeps its last
                            ' 10 as "CDEFGHIJKL", and a shorter value is padded with "0" through
                            ' PadRight.
                            If Len(oBatch.REF_Bank) > 10 Then
                                oBatch.REF_Bank = VB.Right(oBatch.REF_Bank, 10)
                            ElseIf Len(oBatch.REF_Bank) < 10 Then
                                oBatch.REF_Bank = vb_Utils.PadRight(oBatch.REF_Bank, 10, "0")
                            End If
                            ' The client lookup runs only when the first payment's account differs
                            ' from the one last found; otherwise the GL accounts, voucher number
                            ' and currency from the previous batch are reused, and if no account
                            ' matches they also keep their earlier values.
                            If sCurrentAccount <> oBatch.Payments.Item(1).I_Account Then
                                bAccountOK = False
                                For Each oClient In oFilesetup.Clients
                                    For Each oAccount In oClient.Accounts

                                        If oBatch.Payments.Item(1).I_Account = oAccount.Account Then
                                            sGLAccount = Trim(oAccount.GLAccount)
                                            sGLResultAccount = Trim(oAccount.GLResultsAccount)
                                            sCurrentAccount = oBatch.Payments.Item(1).I_Account
                                            bAccountOK = True
                                            ' The voucher number is the client's stored VoucherNo2
                                            ' plus one, e.g. "1041" gives "1042"; VoucherNo2 is
                                            ' not changed until the end, so every line in the run
                                            ' for that client carries the same number.
                                            sVoucherNo = (CDbl(oClient.VoucherNo2) + 1).ToString
                                            sVoucherType = oClient.VoucherType
                                            sCurrency = oAccount.CurrencyCode
                                            oVoucherClient = oClient
                                            Exit For
                                        End If
                                    Next oAccount
                                    ' Exit For in the inner loop leaves only the account loop, so
                                    ' this second check is what stops the client loop once a match
                                    ' is found.
                                    If bAccountOK = True Then Exit For
                                Next oClient
                            End If
                            ' The header is written once per run, just before the first posting
                            ' line, so a run with nothing to export leaves no header in the file.
                            If Not bFirstAcc Then
                                ' Write header
                                sText = "@WaBnd ( Descr, SrNo, ValDt, SrcTp)"
                                oFile.WriteLine(sText)
                                sText = """PelnoVik """ & sDelimiter & """" & sSrcTp & """" & sDelimiter & """" & Format(Date.Today, "yyyyMMdd") & """" & sDelimiter & """" & sBnkAcc & """"
                                oFile.WriteLine(sText)
                                sText = "@WaVo(VoNo,VoDt,ValDt,VoTp,Txt,DbAcNo,CrAcNo,CurAm,InvoNo,AGRef,DbTxCd,CrTxCd,Cur)"
                                oFile.WriteLine(sText)
                                bFirstAcc = True
                                bFinalExport = True
                            End If
                            'Write debit payment record
                            sText = "" 'Nothing on first row
                            ' Columns follow the @WaVo header: voucher no, payment date, today as
                            ' value date, sTrsCd, bank reference text cut to 40 characters, debit
                            ' account, credit account, amount, two empty fields, two "0" codes and
                            ' the currency.
                            sText = sText & """" & sVoucherNo & """" & sDelimiter
                            sText = sText & """" & VB6.Format(vb_Utils.StringToDate(oBatch.Payments.Item(1).DATE_Payment), "YYYYMMDD") & """" & sDelimiter
                            sText = sText & """" & Format(Date.Today, "yyyyMMdd") & """" & sDelimiter
                            sText = sText & """" & sTrsCd & """" & sDelimiter
                            sText = sText & """" & Left("Bankref.: " & oBatch.REF_Bank, 40) & """" & sDelimiter
                            ' In bank mode the GL account always goes in the debit column and the
                            ' GL result account in the credit column of the paired line.
                            sText = sText & """" & sGLAccount & """" & sDelimiter
                            sText = sText & """""" & sDelimiter
                            ' The amount is written unsigned with "." as decimal mark; in bank
                            ' mode the batch sign is dropped, so the direction comes only from the
                            ' column order.
                            sText = sText & """" & vb_Utils.ConvertFromAmountToString((System.Math.Abs(oBatch.MON_InvoiceAmount)), "", ".") & """" & sDelimiter
                            sText = sText & """""" & sDelimiter
                            sText = sText & """""" & sDelimiter
                            sText = sText & """0""" & sDelimiter & """0""" & sDelimiter
                            sText = sText & """" & sCurrency & """"
                            oFile.WriteLine(sText)
                            'Write credit payment record
                            sText = "" 'Nothing on first row
                            sText = sText & """" & sVoucherNo & """" & sDelimiter
                            sText = sText & """" & VB6.Format(vb_Utils.StringToDate(oBatch.Payments.Item(1).DATE_Payment), "YYYYMMDD") & """" & sDelimiter
                            sText = sText & """" & Format(Date.Today, "yyyyMMdd") & """" & sDelimiter
                            sText = sText & """" & sTrsCd & """" & sDelimiter
                            sText = sText & """" & Left("Bankref.: " & oBatch.REF_Bank, 40) & """" & sDelimiter
                            sText = sText & """""" & sDelimiter
                            sText = sText & """" & sGLResultAccount & """" & sDelimiter
                            sText = sText & """" & vb_Utils.ConvertFromAmountToString((System.Math.Abs(oBatch.MON_InvoiceAmount)), "", ".") & """" & sDelimiter
                            sText = sText & """""" & sDelimiter
                            sText = sText & """""" & sDelimiter
                            sText = sText & """0""" & sDelimiter & """0""" & sDelimiter
                            sText = sText & """" & sCurrency & """"
                            oFile.WriteLine(sText)
                        End If
                    Next 'batch
                Next oBabelFile
            Else
                ' __________________________________________________ GL  _________________________________________________
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        ' In GL mode REF_Bank is normalized for every batch, including batches
                        ' without payments.
                        If Len(oBatch.REF_Bank) > 10 Then
                            oBatch.REF_Bank = VB.Right(oBatch.REF_Bank, 10)
                        ElseIf Len(oBatch.REF_Bank) < 10 Then
                            oBatch.REF_Bank = vb_Utils.PadRight(oBatch.REF_Bank, 10, "0")
                        End If
                        For Each oPayment In oBatch.Payments
                            'Export only matched postings on invoice level which are set as the counter account should not be set
                            If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                                ' The lookup keys on the batch's first payment, not on oPayment,
                                ' so all payments in a batch post against the same accounts and
                                ' voucher number.
                                If sCurrentAccount <> oBatch.Payments.Item(1).I_Account Then
                                    bAccountOK = False
                                    For Each oClient In oFilesetup.Clients
                                        For Each oAccount In oClient.Accounts

                                            If oBatch.Payments.Item(1).I_Account = oAccount.Account Then
                                                sGLAccount = Trim(oAccount.GLAccount)
                                                sGLResultAccount = Trim(oAccount.GLResultsAccount)
                                                sCurrentAccount = oBatch.Payments.Item(1).I_Account
                                                bAccountOK = True
                                                sVoucherNo = (CDbl(oClient.VoucherNo2) + 1).ToString
                                                sVoucherType = oClient.VoucherType
                                                sCurrency = oAccount.CurrencyCode
                                                oVoucherClient = oClient
                                                Exit For
                                            End If
                                        Next oAccount
                                        If bAccountOK = True Then Exit For
                                    Next oClient
                                End If

                                ' bFound starts True for each payment and is set False by any
                                ' final invoice not matched on GL, so only payments whose final
                                ' invoices are all GL-matched, or which have no final invoice, get
                                ' Exported set.
                                bFound = True
                                For Each oInvoice In oPayment.Invoices
                                    ' Invoices that are not final are skipped entirely and have no
                                    ' effect on bFound.
                                    If oInvoice.MATCH_Final Then
                                        If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                                            ' Both the payment and the invoice are flagged for the
                                            ' special report for each GL-matched posting written.
                                            oPayment.ToSpecialReport = True
                                            oInvoice.ToSpecialReport = True
                                            If Not bFirstAcc Then
                                                ' Write header
                                                sText = "@WaBnd ( Descr, SrNo, ValDt, SrcTp)"
                                                oFile.WriteLine(sText)
                                                sText = """PelnoVik """ & sDelimiter & """" & sSrcTp & """" & sDelimiter & """" & Format(Date.Today, "yyyyMMdd") & """" & sDelimiter & """" & sBnkAcc & """"
                                                oFile.WriteLine(sText)
                                                sText = "@WaVo(VoNo,VoDt,ValDt,VoTp,Txt,DbAcNo,CrAcNo,CurAm,InvoNo,AGRef,DbTxCd,CrTxCd,Cur)"
                                                oFile.WriteLine(sText)
                                                bFirstAcc = True
                                                bFinalExport = True
                                            End If
                                            'Write debit payment record
                                            sText = "" 'Nothing on first row
                                            sText = sText & """" & sVoucherNo & """" & sDelimiter
                                            sText = sText & """" & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sDelimiter
                                            sText = sText & """" & Format(Date.Today, "yyyyMMdd") & """" & sDelimiter
                                            sText = sText & """" & sTrsCd & """" & sDelimiter

                                            ' Freetext is built from qualifiers above 3 plus the
                                            ' reference, e.g. "Inv 100" gives "Inv 100 - Ref:
                                            ' 1234567890" (25 characters), and is cut to 50
                                            ' characters.
                                            sFreetext = "" 'Make freetext from defined Freetext
                                            For Each oFreeText In oInvoice.Freetexts
                                                If oFreeText.Qualifier > 3 Then
                                                    sFreetext = sFreetext & oFreeText.Text
                                                End If
                                            Next oFreeText
                                            sFreetext = sFreetext & " - Ref: " & oBatch.REF_Bank

                                            If Len(sFreetext) > 50 Then
                                                sText = sText & """" & Left(sFreetext, 50) & """" & sDelimiter
                                            Else
                                                sText = sText & """" & sFreetext & """" & sDelimiter
                                            End If
                                            ' The first line's account column depends on sign:
                                            ' -150 puts MATCH_ID in DbAcNo, while 200 or 0 puts it
                                            ' in CrAcNo.
                                            If oInvoice.MON_InvoiceAmount < 0 Then
                                                sText = sText & """" & oInvoice.MATCH_ID.Trim & """" & sDelimiter
                                                sText = sText & """""" & sDelimiter
                                            Else
                                                sText = sText & """""" & sDelimiter
                                                sText = sText & """" & oInvoice.MATCH_ID.Trim & """" & sDelimiter
                                            End If

                                            sText = sText & """" & vb_Utils.ConvertFromAmountToString((System.Math.Abs(oInvoice.MON_InvoiceAmount)), "", ".") & """" & sDelimiter
                                            sText = sText & """""" & sDelimiter
                                            sText = sText & """""" & sDelimiter
                                            sText = sText & """0""" & sDelimiter & """0""" & sDelimiter
                                            sText = sText & """" & sCurrency & """"
                                            oFile.WriteLine(sText)


                                            'Write credit payment record
                                            sText = "" 'Nothing on first row
                                            sText = sText & """" & sVoucherNo & """" & sDelimiter
                                            sText = sText & """" & VB6.Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sDelimiter
                                            sText = sText & """" & Format(Date.Today, "yyyyMMdd") & """" & sDelimiter
                                            sText = sText & """" & sTrsCd & """" & sDelimiter

                                            ' The text is cut to 40 characters only when REF_Bank
                                            ' alone is longer than 40; otherwise the trimmed
                                            ' reference is written in full after "Bankref.: ".
                                            If Len(oBatch.REF_Bank) > 40 Then
                                                sText = sText & """" & Left("Bankref.: " & oBatch.REF_Bank, 40) & """" & sDelimiter
                                            Else
                                                sText = sText & """Bankref.: " & Trim(oBatch.REF_Bank) & """" & sDelimiter
                                            End If

                                            ' The second line takes the other side: 200 puts the
                                            ' GL result account in DbAcNo, while -150 or 0 puts it
                                            ' in CrAcNo.
                                            If oInvoice.MON_InvoiceAmount > 0 Then
                                                sText = sText & """" & sGLResultAccount & """" & sDelimiter
                                                sText = sText & """""" & sDelimiter
                                            Else
                                                sText = sText & """""" & sDelimiter
                                                sText = sText & """" & sGLResultAccount & """" & sDelimiter
                                            End If


                                            sText = sText & """" & vb_Utils.ConvertFromAmountToString((System.Math.Abs(oInvoice.MON_InvoiceAmount)), "", ".") & """" & sDelimiter
                                            sText = sText & """""" & sDelimiter
                                            sText = sText & """""" & sDelimiter
                                            sText = sText & """0""" & sDelimiter & """0""" & sDelimiter
                                            sText = sText & """" & sCurrency & """"
                                            oFile.WriteLine(sText)
                                            ' The day-total sum keeps the invoice's sign and runs
                                            ' over all GL-matched invoices in the run, across
                                            ' batches and files.
                                            nSumAmountPerAccount = nSumAmountPerAccount + oInvoice.MON_InvoiceAmount
                                            ' Only the account of the last written posting is
                                            ' kept, and that one account is used for the day-total
                                            ' update.
                                            sTmpI_Account = oPayment.I_Account     'maa være samme for alle under denne rutine.
                                        Else
                                            bFound = False
                                        End If
                                    End If
                                Next oInvoice
                                If bFound = True Then
                                    oPayment.Exported = True
                                End If
                            End If
                        Next oPayment
                    Next 'batch
                Next oBabelFile
            End If 'If bGLBank Then
            ' The file is closed before the backup so the copy holds every line written in this
            ' run.
            oFile.Close()
            oFile = Nothing

            ' Day totals are updated only for GL runs and only when the signed sum is positive:
            ' invoices of 500 and -200 record 300, while a net of -100 records nothing.
            If Not bGLBank Then
                ' Update dayTotals
                If nSumAmountPerAccount > 0 Then

                    bb_utils.dbUpDayTotals(False, vb_Utils.DateToString(Now), nSumAmountPerAccount, "Matched_GL", sTmpI_Account, oBabelFiles.VB_Profile.Company_ID)

                End If
            End If
            ' Backup and profile save run only when at least one posting line was written.
            If bFirstAcc Then
                'Update VoucherNo 2
                If bFinalExport Then
                    'Create backup of export file
                    oFileBackup = New valdeNia.BabelFileHandling
                    ' The backup copies the output file to the profile's backup path as an
                    ' outgoing file and keeps the original in place.
                    oFileBackup.BackupPath = oBabelFiles.VB_Profile.BackupPath
                    oFileBackup.SourceFile = sFilenameOut
                    oFileBackup.DeleteOriginalFile = False ' 30.10.2009
                    oFileBackup.FilesetupID = oFilesetup.FileSetup_ID
                    oFileBackup.InOut = "O"
                    oFileBackup.Client = vbNullString
                    oFileBackup.TheFilenameHasACounter = False
                    ' The CreateBackup result replaces bFinalExport but nothing later reads it, so
                    ' a failed backup does not stop the voucher update.
                    bFinalExport = oFileBackup.CreateBackup()
                    oFileBackup = Nothing
                End If
                ' This writes the voucher number back to oVoucherClient, which is the client last matched
                ' in the lookup loops. It runs only if at least one line was written.
                If Not oVoucherClient Is Nothing Then
                    oVoucherClient.VoucherNo2 = sVoucherNo
                    oVoucherClient.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                End If
                ' The file setup and profile are marked Changed so that Save(1) writes the new
                ' voucher number and statuses back.
                oFilesetup.Status = valdeNia.Profile.CollectionStatus.Changed
                oBabelFiles.VB_Profile.Status = valdeNia.Profile.CollectionStatus.Changed
                oBabelFiles.VB_Profile.Save(1)
            End If

            ' For GL runs, unless sSpecial is "SERGELNORGE", the
            ' TreatSpecial.RunRalrarenAML_RestAPI routine is called and its result is ignored.
            If Not bGLBank And sSpecial <> "SERGELNORGE" Then
                'OPPSTART AV EKSTERN PROGRAM ELLER RUTINE.
                If TreatSpecial.RunRalrarenAML_RestAPI(oBabelFiles) Then
                    'All done / All ok
                End If

            End If

            ' Reaching this line means no exception was raised; every failure leaves the function
            ' as a thrown PaymentException instead of a False result.
            TreatGardavexGLFile_VismaB = True


        Catch ex As Exception

            ' When a file was being processed, the current payment and that file's FilenameIn are
            ' added to the PaymentException to show where the error happened.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)

            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)

            End If

        Finally
            ' On the exception path the file may still be open, so it is closed here; on the
            ' normal path it was already closed and set to Nothing.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oAccount Is Nothing Then
                oAccount = Nothing
            End If
            If Not oClient Is Nothing Then
                oClient = Nothing
            End If
        End Try
        ' Every normal return gives True, whether or not any posting was written.
        Return True

    End Function

End Module
