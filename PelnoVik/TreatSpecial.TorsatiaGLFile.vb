' Writes general-ledger postings for bank batches as fixed-width lines in a text file, one file
' per matching file setup. Each non-empty batch is matched by its first payment's account to a
' client account in the profile. That match supplies the ledger dimensions and the fifth account,
' and a change of client advances and saves the voucher number. Each batch then gives two lines: a
' posting and a balancing result-account posting with the opposite sign. Account, dimension,
' client and voucher values carry over from batch to batch until a new lookup replaces them. At
' the end the file is deleted if nothing was written; otherwise it is renamed with the last
' voucher number and backed up.
Option Strict Off
Option Explicit On

Partial Module TreatSpecial

    ''' <summary>
    ''' Unless it hands over to the split-per-client routine, it returns True after all setups are
    ''' processed. Any runtime error is raised again instead of returning False, so a caller sees
    ''' either True or an exception.
    ''' </summary>
    Public Function TreatTorsatiaGLFile(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sGLFileFixed As String, ByVal bGLBank As Boolean, ByVal iFilesetup_ID As Integer, ByVal sSpecial As String) As Boolean
        Dim fs As New Scripting.FileSystemObject
        Dim t As Scripting.TextStream
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.File
        Dim sLine As String
        Dim bFirstRecord As Boolean
        Dim sFirstAccount As String
        Dim sSecondAccount As String
        Dim sThirdAccount As String
        Dim sFourthAccount As String
        Dim sFifthAccount As String
        Dim sSixthAccount As String
        Dim sResultsAccount As String
        Dim sAccount As String
        Dim sDebitAccount As String
        Dim sCreditAccount As String
        Dim sOppAccount As String
        Dim sMainAccount As String
        Dim sKOSTRAArt As String
        Dim sAvtaleGiroAccount
        Dim sAmount As String
        Dim sDAAmount As String
        Dim sVoucherNo As String
        Dim iVoucherNo As Long
        Dim sVoucherColumn As String
        Dim sVoucherNoString As String
        Dim bReturnValue As Boolean
        Dim nAmount As Double
        Dim bFileExists As Boolean
        Dim iValuta As Integer
        Dim bOK As Boolean
        Dim iPosition As Integer
        Dim sClientNo As String
        Dim iFileType As Integer
        Dim iImportFormat As Integer
        Dim sAccountingKey As String
        Dim sFilename As String
        Dim sValueDate As String
        Dim sDate As String
        Dim dOrginalDate As Date
        Dim sNewFilename As String
        Dim sDefaultFifthAccount As String


        On Error GoTo Err_Renamed

        bReturnValue = False

        ' InStr returns positions, and Or combines them bitwise, so the test is true when either
        ' character appears anywhere in the path.
        If (sSpecial = "TORSATIA" And (InStr(1, sGLFileFixed, "§", CompareMethod.Text) Or InStr(1, sGLFileFixed, "£", CompareMethod.Text))) Then
            ' new 02.11.2015 - special case with splitting per client
            TreatTorsatiaGLFile = TreatTorsatiaGLFileSplitPerClient(oBabelFiles, sGLFileFixed, bGLBank, iFilesetup_ID, sSpecial)
            Exit Function
        End If

        '26.08.2013 Added if
        If sSpecial = "TORSATIA" Then
            'These parts might be different in future:
            sFirstAccount = "BB"
            ' Both known specials set the same fixed column codes; for any other sSpecial these
            ' stay unset.
            sSecondAccount = "BB"
            sThirdAccount = "BB"
            sFourthAccount = "GL"
            sFifthAccount = "BK"
            bOK = False
            sValueDate = ""
        ElseIf sSpecial = "NORLALIX" Then
            'These parts might be different in future:
            sFirstAccount = "BB"
            sSecondAccount = "BB"
            sThirdAccount = "BB"
            sFourthAccount = "GL"
            sFifthAccount = "BK"
            bOK = False
            sValueDate = ""
        End If
        ' Kept so that a client without a Division gets the default again, instead of the previous
        ' client's division.
        sDefaultFifthAccount = sFifthAccount

        For Each oFilesetup In oBabelFiles.VB_Profile.FileSetups
            ' Val turns the stored ID into a number, so for example "007" matches an iFilesetup_ID
            ' of 7.
            If Val(oFilesetup.FileSetup_ID) = iFilesetup_ID Then

                sFilename = vb_Utils.ReplaceDateTimeStamp(sGLFileFixed, False) ' to be able to insentify files processed during a day

                ' Opened for appending, created if missing and written as ASCII (TristateFalse),
                ' so runs whose stamped name resolves to the same file add to it.
                t = fs.OpenTextFile(sFilename, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

                ' Clearing the key makes the first batch run an account lookup, unless that
                ' batch's account is itself empty, since Nothing compares equal to "".
                sAccountingKey = Nothing
                nAmount = 0

                'Loop through all payments
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        ' Batches without payments write nothing and leave bOK untouched.
                        If oBatch.Payments.Count > 0 Then
                            ' bOK records that at least one line pair went to the file; at the end
                            ' it decides between deleting the file and renaming it.
                            bOK = True

                            If sSpecial = "TORSATIA" Then
                                ' For TORSATIA, the period is taken per batch from the first
                                ' payment's yyyyMMdd date, or from the current month if that date
                                ' is not 8 characters. For other specials, it is set once from the
                                ' first batch and kept for all later batches.
                                If oBatch.Payments(1).DATE_Payment.Length = 8 Then
                                    sValueDate = oBatch.Payments(1).DATE_Payment.Substring(0, 6)
                                Else
                                    sValueDate = Format(Now, "yyyyMM")
                                End If
                            Else
                                If vb_Utils.EmptyString(sValueDate) Then
                                    sValueDate = Left(oBatch.Payments(1).DATE_Payment, 6) 'yyyyMM
                                End If
                            End If

                            ' The lookup is skipped while following batches have the same account,
                            ' so their dimensions, fifth account and voucher are reused. The key
                            ' is stored trimmed but compared with the untrimmed I_Account.
                            If sAccountingKey <> oBatch.Payments(1).I_Account Then
                                bFirstRecord = False
                                'Get correct accounts to debit and credit
                                'Find the correct client
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        ' A batch matches on either the raw or the converted
                                        ' account number, and the first matching account of the
                                        ' first matching client wins.
                                        If oBatch.Payments(1).I_Account = oaccount.Account Or oBatch.Payments(1).I_Account = oaccount.ConvertedAccount Then

                                            ' GLAccount may hold dash-separated parts; only its
                                            ' first part goes to the main account column of the
                                            ' posting line.
                                            sMainAccount = Trim(oaccount.GLAccount)
                                            sDebitAccount = oaccount.Dim1.Trim
                                            sCreditAccount = oaccount.Dim2.Trim
                                            sOppAccount = oaccount.Dim3.Trim
                                            sKOSTRAArt = oaccount.Dim4.Trim
                                            sAccount = oaccount.Dim5.Trim
                                            sAmount = oaccount.Dim6.Trim

                                            sResultsAccount = Trim(oaccount.GLResultsAccount)

                                            If Not vb_Utils.EmptyString(oaccount.AvtaleGiroID) Then
                                                sAvtaleGiroAccount = oaccount.AvtaleGiroID.Trim
                                            Else
                                                sAvtaleGiroAccount = ""
                                            End If


                                            sAccountingKey = Trim(oBatch.Payments(1).I_Account)
                                            ' A client's Division replaces the default fifth
                                            ' account; a client without one gets the default.
                                            If Not vb_Utils.EmptyString(oClient.Division) Then
                                                sFifthAccount = Trim(oClient.Division)
                                            Else
                                                sFifthAccount = sDefaultFifthAccount
                                            End If

                                            ' Marks a match so the client loop stops as well. If
                                            ' nothing matches, every earlier value, sAccountingKey
                                            ' included, stays, so the batch is written with the
                                            ' last found client's data.
                                            bFirstRecord = True


                                            ' The voucher advances only when the client number
                                            ' changes. Two batches of different accounts of the
                                            ' same client therefore share one voucher.
                                            If sClientNo <> oClient.ClientNo Then

                                                If oBatch.VB_ProfileInUse Then
                                                    If Not vb_Utils.EmptyString(oClient.VoucherType) Then
                                                    End If
                                                End If

                                                sClientNo = oClient.ClientNo

                                                ' For example, a stored "0099" gives Val 99, plus 1
                                                ' is 100, and Str gives " 100", trimmed to "100", so
                                                ' leading zeros are dropped.
                                                If vb_Utils.vbIsNumeric(oClient.VoucherNo.Trim, "0123456789") Then
                                                    ' a pure numeric voucher_No, let it stay that way
                                                    sVoucherNo = Trim(Str(Val(oClient.VoucherNo) + 1))
                                                Else
                                                    ' The helper returns a text part and a number; the
                                                    ' number plus one is appended to that text to form
                                                    ' the next voucher.
                                                    bReturnValue = bb_utils.FindNumericPartOfString(oClient.VoucherNo.Trim, iVoucherNo, sVoucherNoString)
                                                    sVoucherNo = sVoucherNoString & (iVoucherNo + 1).ToString

                                                End If
                                                ' The new number is stored on the client and the
                                                ' profile is saved at once, so the used voucher
                                                ' stays reserved even if a later batch fails.
                                                oClient.VoucherNo = sVoucherNo

                                                oClient.Status = valdeNia.Profile.CollectionStatus.Changed
                                                oFilesetup.Status = valdeNia.Profile.CollectionStatus.ChangeUnder 'We choose to alter client instead of filesetup
                                                oBabelFiles.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                                oBabelFiles.VB_Profile.Save(1)

                                            End If

                                            Exit For 'Stop looking for account

                                        End If

                                    Next oaccount

                                    If bFirstRecord Then
                                        Exit For 'Stop looking for client
                                    End If

                                Next oClient
                            End If 'IF sAccountingKey <> oBatch.Payments(1).I_Account Then


                            ' First line of the pair: the posting on the main account and
                            ' dimensions, signed like the batch total. All columns are fixed
                            ' width, mostly 25 characters.
                            sLine = Nothing
                            sLine = vb_Utils.PadRight(sVoucherNo, 25, " ")
                            sLine = sLine & vb_Utils.PadRight(sSecondAccount, 25, " ")
                            sLine = sLine & vb_Utils.PadRight(sThirdAccount, 25, " ")
                            ' The fourth code is not padded, so its own length (two characters for
                            ' "GL") sets the width of this column and shifts every later column.
                            sLine = sLine & sFourthAccount
                            sLine = sLine & vb_Utils.PadRight(sFifthAccount, 25, " ")

                            ' Pliktarbeider files from TORSATIA post to the AvtaleGiro account and
                            ' leave the six dimension columns blank.
                            If sSpecial = "TORSATIA" And oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Torsatia_Pliktarbeider Then
                                sLine = sLine & vb_Utils.PadRight(sAvtaleGiroAccount, 25, " ")
                                sLine = sLine & Space(25)
                                sLine = sLine & Space(25)
                                sLine = sLine & Space(25)
                                sLine = sLine & Space(25)
                                sLine = sLine & Space(25)
                                sLine = sLine & Space(25)

                            Else
                                ' Dim1 to Dim6 of the matched account fill the six dimension
                                ' columns, in that order.
                                sLine = sLine & vb_Utils.PadRight(vb_Utils.XDelim(sMainAccount, "-", 1, "", "", ""), 25, " ")
                                sLine = sLine & vb_Utils.PadRight(sDebitAccount, 25, " ")
                                sLine = sLine & vb_Utils.PadRight(sCreditAccount, 25, " ")
                                sLine = sLine & vb_Utils.PadRight(sOppAccount, 25, " ")
                                sLine = sLine & vb_Utils.PadRight(sKOSTRAArt, 25, " ")
                                sLine = sLine & vb_Utils.PadRight(sAccount, 25, " ")
                                sLine = sLine & vb_Utils.PadRight(sAmount, 25, " ")

                            End If

                            ' Three fixed columns: blank, "0", blank.
                            sLine = sLine & Space(25)
                            sLine = sLine & vb_Utils.PadRight("0", 25, " ")
                            sLine = sLine & Space(25)
                            ' A currency code is used only if it is exactly three characters after
                            ' trimming; anything else becomes NOK.
                            If Len(Trim(oBatch.Payments(1).MON_InvoiceCurrency)) = 3 Then
                                sLine = sLine & vb_Utils.PadRight(Trim(oBatch.Payments(1).MON_InvoiceCurrency), 25, " ")
                            Else
                                sLine = sLine & vb_Utils.PadRight("NOK", 25, " ")
                            End If
                            ' The amount is the batch total, not a single payment. Zero and tiny
                            ' negative values count as debit, e.g. -0.00000005 is treated as
                            ' positive.
                            If oBatch.MON_InvoiceAmount > -0.0000001 Then
                                ' Debet , positive amount
                                sLine = sLine & " 1" 'Set SIGN for first amount
                                ' Str uses a period as decimal separator, so 1234.5 becomes "
                                ' 1234.5", then "+1234.5", right-aligned in 20 characters; the
                                ' same amount fills two columns.
                                sLine = sLine & vb_Utils.PadLeft("+" & Trim(Str(oBatch.MON_InvoiceAmount)), 20, " ")
                                sLine = sLine & vb_Utils.PadLeft("+" & Trim(Str(oBatch.MON_InvoiceAmount)), 20, " ")
                            Else
                                'Credit, reverse signes
                                sLine = sLine & "-1" 'Set SIGN for first amount
                                ' For a credit the amount is negated before formatting, so -250 is
                                ' written as "-250" with sign column "-1".
                                sLine = sLine & vb_Utils.PadLeft("-" & Trim(Str(-oBatch.MON_InvoiceAmount)), 20, " ")
                                sLine = sLine & vb_Utils.PadLeft("-" & Trim(Str(-oBatch.MON_InvoiceAmount)), 20, " ")
                            End If
                            ' 71 blank characters fill the columns between the amounts and the
                            ' text.
                            sLine = sLine & Space(71)

                            ' TORSATIA OCR files get a text of "A", the file id and the voucher,
                            ' and a date derived from the payment date.
                            If sSpecial = "TORSATIA" And oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.OCR Then
                                sLine = sLine & vb_Utils.PadRight("A" & oBabelFile.File_id.Trim & " - " & sVoucherNo, 255, " ")
                                sDate = oBatch.Payments(1).DATE_Payment
                                ' The payment date is passed to GetBankday with country "NO" and
                                ' offset 1, and the resulting date is written in both date
                                ' columns.
                                dOrginalDate = vb_Utils.StringToDate(oBatch.Payments(1).DATE_Payment)
                                dOrginalDate = vb_Utils.GetBankday(dOrginalDate, "NO", 1)
                                sDate = vb_Utils.DateToString(dOrginalDate)

                                sLine = sLine & sDate
                                sLine = sLine & sDate
                            Else
                                sLine = sLine & vb_Utils.PadRight(sVoucherNo & " - " & "BB-" & oBatch.REF_Bank, 255, " ")
                                ' Other files use the last eight characters of the first payment's
                                ' value date in both date columns.
                                sLine = sLine & Right(oBatch.Payments(1).DATE_Value, 8)
                                sLine = sLine & Right(oBatch.Payments(1).DATE_Value, 8)
                            End If

                            sLine = sLine & Space(15)

                            ' Ends the line with the yyyyMM period worked out above for this
                            ' batch.
                            sLine = sLine & sValueDate ' yyyyMM

                            t.WriteLine(sLine)

                            'Second line, to include the Results Accounts
                            sLine = Nothing
                            sLine = vb_Utils.PadRight(sVoucherNo, 25, " ")
                            sLine = sLine & vb_Utils.PadRight(sSecondAccount, 25, " ")
                            sLine = sLine & vb_Utils.PadRight(sThirdAccount, 25, " ")
                            sLine = sLine & sFourthAccount
                            sLine = sLine & vb_Utils.PadRight(sFifthAccount, 25, " ")
                            ' The result account is split on dashes, and parts one to seven fill
                            ' the seven dimension columns; for example "3000-10" puts "3000" in
                            ' the first and "10" in the second.
                            sLine = sLine & vb_Utils.PadRight(vb_Utils.XDelim(sResultsAccount, "-", 1, "", "", ""), 25, " ")
                            sLine = sLine & vb_Utils.PadRight(vb_Utils.XDelim(sResultsAccount, "-", 2, "", "", ""), 25, " ")
                            sLine = sLine & vb_Utils.PadRight(vb_Utils.XDelim(sResultsAccount, "-", 3, "", "", ""), 25, " ")
                            sLine = sLine & vb_Utils.PadRight(vb_Utils.XDelim(sResultsAccount, "-", 4, "", "", ""), 25, " ")
                            sLine = sLine & vb_Utils.PadRight(vb_Utils.XDelim(sResultsAccount, "-", 5, "", "", ""), 25, " ")
                            sLine = sLine & vb_Utils.PadRight(vb_Utils.XDelim(sResultsAccount, "-", 6, "", "", ""), 25, " ")
                            sLine = sLine & vb_Utils.PadRight(vb_Utils.XDelim(sResultsAccount, "-", 7, "", "", ""), 25, " ")
                            sLine = sLine & Space(25)
                            sLine = sLine & vb_Utils.PadRight("0", 25, " ")
                            sLine = sLine & Space(25)
                            If Len(Trim(oBatch.Payments(1).MON_InvoiceCurrency)) = 3 Then
                                sLine = sLine & vb_Utils.PadRight(Trim(oBatch.Payments(1).MON_InvoiceCurrency), 25, " ")
                            Else
                                sLine = sLine & vb_Utils.PadRight("NOK", 25, " ")
                            End If
                            If oBatch.MON_InvoiceAmount > -0.0000001 Then
                                ' The signs are the reverse of the first line: a debit batch gets
                                ' "-1" and a negative amount here.
                                sLine = sLine & "-1"
                                sLine = sLine & vb_Utils.PadLeft("-" & Trim(Str(oBatch.MON_InvoiceAmount)), 20, " ")
                                sLine = sLine & vb_Utils.PadLeft("-" & Trim(Str(oBatch.MON_InvoiceAmount)), 20, " ")
                            Else
                                sLine = sLine & " 1"
                                sLine = sLine & vb_Utils.PadLeft("+" & Trim(Str(-oBatch.MON_InvoiceAmount)), 20, " ")
                                sLine = sLine & vb_Utils.PadLeft("+" & Trim(Str(-oBatch.MON_InvoiceAmount)), 20, " ")
                            End If
                            sLine = sLine & Space(71)

                            If sSpecial = "TORSATIA" And oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.OCR Then
                                sLine = sLine & vb_Utils.PadRight("A" & oBabelFile.File_id.Trim, 255, " ")
                                ' sDate was set while building the first line for this same batch,
                                ' under the same condition, so both lines carry the same bank
                                ' date.
                                sLine = sLine & sDate
                                sLine = sLine & sDate

                            Else
                                ' Unlike the first line, the text here leaves out the voucher
                                ' number.
                                sLine = sLine & vb_Utils.PadRight("BB-" & oBatch.REF_Bank, 255, " ")
                                sLine = sLine & Right(oBatch.Payments(1).DATE_Value, 8)
                                sLine = sLine & Right(oBatch.Payments(1).DATE_Value, 8)
                            End If
                            sLine = sLine & Space(15)
                            sLine = sLine & sValueDate ' yyyyMM
                            t.WriteLine(sLine)

                        End If

                    Next oBatch
                Next oBabelFile

                '31.05.2011 - Added next If to check if the GL.dat was empty and if so delete this file
                If Not bOK Then
                    ' If no batch had payments, the file is closed and deleted, including anything
                    ' an earlier run had appended to the same file name.
                    If Not t Is Nothing Then
                        t.Close()
                        t = Nothing
                    End If
                    Kill(sFilename)
                Else
                    If Not t Is Nothing Then
                        t.Close()
                        t = Nothing
                    End If
                End If

                ' The voucher number is put in front of the file name's extension, if any. For
                ' example, GL.dat with voucher 124 becomes GL_124.dat. Because it is the last
                ' voucher assigned, a file covering several clients carries only the last one.
                If bOK Then
                    ' add invoice number to the filename
                    sNewFilename = Left(sFilename, Len(sFilename) - Len(System.IO.Path.GetExtension(sFilename))) & "_" & sVoucherNo & System.IO.Path.GetExtension(sFilename)
                    ' If the filename contains a § or a $, then insert the client number;
                    sNewFilename = Replace(sNewFilename, "$", oClient.ClientNo)
                    ' oClient is the client that last matched in the lookup loop, so the file name
                    ' gets that client's number.
                    sNewFilename = Replace(sNewFilename, "§", oClient.ClientNo)
                    ' MoveFile raises an error when the target exists, so an older file with the
                    ' same final name is removed first.
                    If fs.FileExists(sNewFilename) Then
                        fs.DeleteFile(sNewFilename, False)
                    End If

                    fs.MoveFile(sFilename, sNewFilename)

                    'Calling a backupfunction for the GL-file
                    Dim oBabelFileHandling As New valdeNia.BabelFileHandling
                    ' The renamed file is copied to the profile's backup path as an outgoing file
                    ' ("O"); DeleteOriginalFile = False keeps the GL file where it is.
                    oBabelFileHandling.BackupPath = oBabelFiles.VB_Profile.BackupPath
                    oBabelFileHandling.SourceFile = sNewFilename
                    oBabelFileHandling.DeleteOriginalFile = False
                    oBabelFileHandling.FilesetupID = oFilesetup.FileSetup_ID
                    oBabelFileHandling.InOut = "O"
                    oBabelFileHandling.Client = Nothing
                    oBabelFileHandling.TheFilenameHasACounter = False
                    bReturnValue = oBabelFileHandling.CreateBackup
                    oBabelFileHandling = Nothing
                End If


            End If
        Next oFilesetup

        ' The stream was already closed in both branches above; here only the reference is
        ' cleared.
        If Not t Is Nothing Then
            t = Nothing
        End If
        fs = Nothing

        TreatTorsatiaGLFile = True

        On Error GoTo 0
        Exit Function

Err_Renamed:

        ' Number and text are saved before the stream is closed, so the error raised again reports
        ' the original failure.
        Dim iErrNumber As Integer = Err.Number
        Dim sErrDescription As String = Err.Description
        If Not t Is Nothing Then
            t.Close()
            t = Nothing
        End If
        ' Raised again with this function's name as the source, so the caller gets the exception
        ' rather than a False result.
        Err.Raise(iErrNumber, "TreatTorsatiaGLFile", sErrDescription)


    End Function

End Module
