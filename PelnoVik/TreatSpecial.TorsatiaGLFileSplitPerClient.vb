' Writes general-ledger entry files for one file setup, one file per client, from the batches of
' every imported file. For each client it builds a file name from a template and opens the file
' for appending. Each batch with payments is then matched, through its first payment's account, to
' one of the client's accounts. A match produces a debit record and a credit record in fixed
' width, filled from that account's GL numbers and dimensions. The client's voucher number is
' raised and the profile saved before its first matched batch is written. Finally an empty file is
' deleted, and a written one is renamed with the voucher number and backed up.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Imports valdeNia

Partial Module TreatSpecial
    ''' <summary>
    ''' Returns True once every client of the file setup whose ID equals iFilesetup_ID has been
    ''' handled. Any error ends in the handler at the bottom, which raises it again, so callers get
    ''' either True or an exception.
    ''' </summary>
    Public Function TreatTorsatiaGLFileSplitPerClient(ByVal oBabelFiles As BabelFiles, ByVal sGLFileFixed As String, ByVal bGLBank As Boolean, ByVal iFilesetup_ID As Integer, ByVal sSpecial As String) As Boolean
        Dim sCurrLine As String
        Dim fsF As Scripting.FileSystemObject
        Dim ftF As Scripting.TextStream
        Dim sAmount As String
        Dim cAmount As Double
        Dim oNewFile As Scripting.File
        Dim bGLFileOK As Boolean
        Dim bFileReturn As Boolean
        Dim bGLAtBottom As Boolean
        Dim sDivision As String
        Dim sAccountOwner As String
        Dim sConcerns As String
        Dim sGLText As String
        Dim sDebitGLNumber As String
        Dim sCreditGLNumber As String
        Dim sDim1 As String
        Dim sDim2 As String
        Dim sDim3 As String
        Dim sDim4 As String
        Dim sDim5 As String
        Dim sDim6 As String
        Dim sToAccount As String
        Dim sOCR As String
        Dim sOldClientNo As String
        Dim bCutDate As Boolean
        Dim bNeedClosing As Boolean
        Dim sClientID As String
        Dim bDoneWithBatch As Boolean
        Dim sOldAccount As String
        Dim iCounter As Double
        Dim lCounter As Long
        Dim sNewVoucherNo As String
        Dim sFirstPart As String
        Dim bRetValue As Boolean
        Dim bIsNumeric As Boolean
        Dim sComment As String

        'NB Works on one Filesetup at the time
        '------------------------------------------------------------------------------------
        ' 1. Create destinationfile (pr client), append to file
        ' 2. Find account, get client, make entries in destinationfile
        ' 3. Rename the destinationfile and make a backup
        '------------------------------------------------------------------------------------

        fsF = New Scripting.FileSystemObject
        ' Dimension all fields in vbBabel.Account-object;
        Dim sAccount As String
        Dim sCurrency As String
        Dim sCompanyNo As String
        Dim sAccountSuffix As String
        Dim sClientNo As String
        Dim sCustomer_ID As String
        'New fields ------------------------------
        Dim Dim1, Dim2, Dim3 As String
        Dim Dim4, Dim5, Dim6 As String
        Dim GLResultsAccount As String
        Dim GLNO As String
        Dim GLYear As String
        Dim GLMonthNo As String
        Dim AvtaleGiro_ID As Object

        Dim sKontonr As String
        Dim sAFORetNo As String
        Dim sAFOServiceClass As String
        Dim sClientName As String
        Dim sAccountNoToUse As String
        Dim bYearEndBooking As Boolean
        Dim sFreeText As String
        Dim sClientToUse As String
        Dim sGLCurrency As String
        Dim sModuleStructure As String
        Dim bModuleWithPattern As Boolean
        Dim sInvoiceAccount As String
        Dim sBKInvoiceAccount As String
        Dim sGLClientNo As String
        Dim sTempDebet, sTempKredit As String '(final tempcontent that is writeen to the file (debet&Kredit))
        Dim sTempONRID, sTempVoucherNo As String
        Dim bGLFileExported As Boolean
        Dim bWriteDetailLine As Boolean
        Dim sKID As String
        Dim lInvoiceExported As Long
        Dim lErrorExported As Long
        Dim iTempDayno As Integer
        Dim sXMLFilename, sSQL As String
        Dim sOldGLFilename, sNewGLFilename As String
        Dim bGLFileSplitted As Boolean
        Dim oFileHandling As BabelFileHandling
        Dim bReturnValue As Boolean
        Dim sDestinationfile As String
        Dim sTorsatiaName As String
        Dim bTorsatiafound As Boolean
        Dim sTempBudget As String
        Dim dDate As Date
        Dim sDefaultDivision As String

        On Error GoTo ERR_TreatTorsatiaGLFileperClient

        ' We start with no files written
        bGLFileExported = False

        ' TORSATIA and NORLALIX start from the same fixed values. Any other value leaves sDim1 to
        ' sDim4 and sDivision empty, and the empty fields are still written.
        If sSpecial = "TORSATIA" Then
            sDim1 = "BB"
            sDim2 = "BB"
            sDim3 = "BB"
            sDim4 = "GL"
            sDivision = "BK"
            bTorsatiafound = False
            sTempBudget = ""
        ElseIf sSpecial = "NORLALIX" Then
            sDim1 = "BB"
            sDim2 = "BB"
            sDim3 = "BB"
            sDim4 = "GL"
            sDivision = "BK"
            bTorsatiafound = False
            sTempBudget = ""
        End If
        ' Keeps the fixed division so that a client without its own Division gets this value back,
        ' not the division of the client handled before it.
        sDefaultDivision = sDivision

        For Each oFilesetup In oBabelFiles.VB_Profile.FileSetups ' Only one Filesetup, as processing it by Filesetup
            ' Val makes the comparison numeric, so a setup ID string such as "07" matches 7.
            If Val(oFilesetup.FileSetup_ID) = iFilesetup_ID Then

                ' HOW TO DEAL WITH ClientNo IN FILENAME (§) or (£)
                bGLFileSplitted = False
                If InStr(1, sNewGLFilename, "§", vbTextCompare) Or InStr(1, sNewGLFilename, "£", vbTextCompare) Then
                    bGLFileSplitted = True
                End If

                ' Each client writes to its own file. The found flag is reset here so that the
                ' later decision to delete an empty file depends only on this client's batches.
                For Each oClient In oFilesetup.Clients

                    bTorsatiafound = False

                    sClientID = oClient.ClientNo.Trim
                    sTorsatiaName = oClient.Name.Trim

                    ' 1. Create destinationfile (pr client), append to file
                    '------------------------------------------------------------------------------------
                    sNewGLFilename = ReplaceDateTimeStamp(sGLFileFixed, False)
                    If InStr(1, sNewGLFilename, "§", vbTextCompare) Or InStr(1, sNewGLFilename, "£", vbTextCompare) Then
                        ' Only the first "§" becomes the client number and any further "§" are
                        ' removed, while every "£" becomes the client name. For example,
                        ' "GL_§_§.txt" with client "0123" becomes "GL_0123_.txt".
                        sNewGLFilename = Replace(Replace(sNewGLFilename, "§", sClientID, 1, 1), "§", vbNullString)
                        sNewGLFilename = Replace(sNewGLFilename, "£", sTorsatiaName)
                    End If
                    '------------------------------------------------------------------------------------

                    ftF = fsF.OpenTextFile(sNewGLFilename, Scripting.IOMode.ForAppending, True)

                    ' Find all GL-records for this client;
                    sOldAccount = vbNullString
                    iCounter = 0
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            ' Batches without payments are skipped, because Payments.Item(1)
                            ' supplies the account, dates and currency used for the whole batch.
                            If oBatch.Payments.Count > 0 Then

                                If sSpecial = "TORSATIA" Then

                                    ' The budget period is the first six characters of an
                                    ' eight-character yyyyMMdd payment date. Any other length
                                    ' falls back to the current year and month.
                                    If oBatch.Payments.Item(1).DATE_Payment.Length = 8 Then
                                        ' Find same year and month as the payment is in;
                                        sTempBudget = oBatch.Payments.Item(1).DATE_Payment.Substring(0, 6)
                                    Else
                                        sTempBudget = Format(Now, "yyyyMM")
                                    End If
                                Else
                                    ' For NORLALIX, sTempBudget is set from the first batch with
                                    ' payments and never reset. Every later batch and client gets
                                    ' that same period.
                                    If EmptyString(sTempBudget) = True Then
                                        sTempBudget = Left$(oBatch.Payments.Item(1).DATE_Payment, 6)
                                    End If
                                End If


                                ' The account lookup runs only when the batch account differs from
                                ' the last matched one; after a failed lookup it runs again.
                                ' Consecutive batches on the same matched account
                                ' reuse the GL numbers, dimensions and bFileReturn from the
                                ' previous lookup.
                                If sOldAccount <> oBatch.Payments.Item(1).I_Account Then
                                    ' If none of the client's accounts matches, bFileReturn stays
                                    ' False and no lines are written for this batch.
                                    bFileReturn = False
                                    sOldAccount = vbNullString
                                    For Each oaccount In oClient.Accounts
                                        ' A batch matches on either the account number or the
                                        ' converted account number. The first matching account
                                        ' wins because of the Exit For.
                                        If oBatch.Payments.Item(1).I_Account = oaccount.Account Or oBatch.Payments.Item(1).I_Account = oaccount.ConvertedAccount Then
                                            ' copy relevant info from Account-object
                                            sCreditGLNumber = Trim$(oaccount.GLAccount)
                                            Dim1 = oaccount.Dim1.Trim
                                            Dim2 = oaccount.Dim2.Trim
                                            Dim3 = oaccount.Dim3.Trim
                                            Dim4 = oaccount.Dim4.Trim
                                            Dim5 = oaccount.Dim5.Trim
                                            Dim6 = oaccount.Dim6.Trim
                                            ' GLResultsAccount feeds the seven split columns of
                                            ' the second record. GLAccount gives the GL column of
                                            ' the first record only.
                                            sDebitGLNumber = Trim$(oaccount.GLResultsAccount)
                                            ' An empty AvtaleGiro ID is stored as "", so the VOLTA
                                            ' layout writes 25 blanks in its place.
                                            If EmptyString(oaccount.AvtaleGiroID) = False Then
                                                AvtaleGiro_ID = oaccount.AvtaleGiroID.Trim
                                            Else
                                                AvtaleGiro_ID = ""
                                            End If

                                            sOldAccount = Trim$(oBatch.Payments.Item(1).I_Account)
                                            If EmptyString(oClient.Division) = False Then
                                                sDivision = Trim(oClient.Division)

                                            Else
                                                sDivision = sDefaultDivision
                                            End If
                                            bFileReturn = True

                                            ' sClientNo holds the last client that matched an
                                            ' account. The voucher number is therefore raised once
                                            ' per client, on its first matched batch, and later
                                            ' batches of the same client reuse sNewVoucherNo.
                                            If sClientNo <> oClient.ClientNo Then
                                                If oBatch.VB_ProfileInUse Then

                                                    If EmptyString(oClient.VoucherType) Then
                                                    Else
                                                    End If

                                                End If
                                                sClientNo = oClient.ClientNo
                                                ' A purely numeric voucher is raised arithmetically:
                                                ' "1041" gives Str(1042) = " 1042", which is trimmed
                                                ' to "1042". Leading zeros are lost, so "0099"
                                                ' becomes "100".
                                                If vbIsNumeric(oClient.VoucherNo.Trim, "0123456789") Then
                                                    sNewVoucherNo = Trim(Str(Val(oClient.VoucherNo) + 1))
                                                Else
                                                    ' Otherwise the string is split by
                                                    ' FindNumericPartOfString, and the new voucher is
                                                    ' the returned prefix followed by lCounter + 1.
                                                    bRetValue = FindNumericPartOfString(oClient.VoucherNo.Trim, lCounter, sFirstPart)
                                                    sNewVoucherNo = sFirstPart & (lCounter + 1).ToString
                                                End If
                                                ' The new number is stored on the client and the
                                                ' profile's Save is called here, before any record
                                                ' for this voucher is written to the file.
                                                oClient.VoucherNo = sNewVoucherNo
                                                ' Must set Status = 3 here, to make the update to databasefield
                                                oClient.Status = 3

                                                ' must also set filesetup.status = 2
                                                oFilesetup.Status = 2
                                                ' must also set oBabelFiles.VB_Profile.Status = 2
                                                oBabelFiles.VB_Profile.Status = 2
                                                oBabelFiles.VB_Profile.Save(1)

                                            End If
                                            Exit For

                                        End If
                                    Next

                                End If

                                ' When the account is unchanged since the last batch, bFileReturn
                                ' and all account values come from that earlier lookup.
                                If bFileReturn Then
                                    bTorsatiafound = True

                                    ' Write debit line
                                    sCurrLine = vbNullString
                                    ' Each text field is padded to 25 characters. sDim4 is
                                    ' appended without padding, so its column is only as wide as
                                    ' its value ("GL" takes two characters).
                                    sCurrLine = PadRight(sNewVoucherNo, 25, " ")
                                    sCurrLine = sCurrLine & PadRight(sDim2, 25, " ")
                                    sCurrLine = sCurrLine & PadRight(sDim3, 25, " ")
                                    sCurrLine = sCurrLine & sDim4
                                    sCurrLine = sCurrLine & PadRight(sDivision, 25, " ")
                                    ' For VOLTA imports under TORSATIA, the AvtaleGiro ID takes the
                                    ' GL account field and the six dimension fields stay blank.
                                    ' The record width stays the same.
                                    If sSpecial = "TORSATIA" And oBabelFile.ImportFormat = BabelFiles.FileType.VOLTAfixedNet Then
                                        sCurrLine = sCurrLine & PadRight(AvtaleGiro_ID, 25, " ")
                                        sCurrLine = sCurrLine & Space(25)
                                        sCurrLine = sCurrLine & Space(25)
                                        sCurrLine = sCurrLine & Space(25)
                                        sCurrLine = sCurrLine & Space(25)
                                        sCurrLine = sCurrLine & Space(25)
                                        sCurrLine = sCurrLine & Space(25)
                                    Else
                                        ' xDelim is called on the GL number with "-" and part
                                        ' index 1. The six account dimensions follow, each in a
                                        ' 25-character column.
                                        sCurrLine = sCurrLine & PadRight(xDelim(sCreditGLNumber, "-", 1, "", "", ""), 25, " ")
                                        sCurrLine = sCurrLine & PadRight(Dim1, 25, " ")
                                        sCurrLine = sCurrLine & PadRight(Dim2, 25, " ")
                                        sCurrLine = sCurrLine & PadRight(Dim3, 25, " ")
                                        sCurrLine = sCurrLine & PadRight(Dim4, 25, " ")
                                        sCurrLine = sCurrLine & PadRight(Dim5, 25, " ")
                                        sCurrLine = sCurrLine & PadRight(Dim6, 25, " ")
                                    End If
                                    ' Blank, "0" and blank fixed columns come before the currency.
                                    sCurrLine = sCurrLine & Space(25)
                                    sCurrLine = sCurrLine & PadRight("0", 25, " ")
                                    sCurrLine = sCurrLine & Space(25)
                                    ' A trimmed currency code is written only when it has exactly
                                    ' three characters. A blank or longer value gives "NOK".
                                    If Len(Trim(oBatch.Payments.Item(1).MON_InvoiceCurrency)) = 3 Then
                                        sCurrLine = sCurrLine & PadRight(Trim(oBatch.Payments.Item(1).MON_InvoiceCurrency), 25, " ")
                                    Else
                                        sCurrLine = sCurrLine & PadRight("NOK", 25, " ")
                                    End If

                                    ' The threshold -0.0000001 treats zero and tiny negative
                                    ' rounding residue as positive. A negative amount is written
                                    ' as "-1" followed twice by the value without its sign. For
                                    ' example, -250.5 gives "-1" and then "-250.5" right-aligned
                                    ' in 20 characters, twice. Str always uses a period as the
                                    ' decimal separator.
                                    If oBatch.MON_InvoiceAmount > -0.0000001 Then
                                        sCurrLine = sCurrLine & " " & "1" '+
                                        sCurrLine = sCurrLine & PadLeft("+" & Trim(Str(oBatch.MON_InvoiceAmount)), 20, " ")
                                        sCurrLine = sCurrLine & PadLeft("+" & Trim(Str(oBatch.MON_InvoiceAmount)), 20, " ")
                                    Else
                                        sCurrLine = sCurrLine & "-" & "1" '-
                                        sCurrLine = sCurrLine & PadLeft("-" & Trim(Str(-oBatch.MON_InvoiceAmount)), 20, " ")
                                        sCurrLine = sCurrLine & PadLeft("-" & Trim(Str(-oBatch.MON_InvoiceAmount)), 20, " ")
                                    End If
                                    ' Seventy-one blanks separate the amounts from the
                                    ' 255-character text field.
                                    sCurrLine = sCurrLine & Space(71)
                                    ' The payment date is parsed, passed through GetBankday with
                                    ' "NO" and 1, and formatted again. The result stays in
                                    ' sFreeText so that the second record of the same batch reuses
                                    ' it.
                                    If sSpecial = "TORSATIA" And oBabelFile.ImportFormat = BabelFiles.FileType.Backup_Andre Then
                                        sCurrLine = sCurrLine & PadRight("A" & oBabelFile.File_id.Trim & " - " & sNewVoucherNo, 255, " ")
                                        sFreeText = oBatch.Payments.Item(1).DATE_Payment
                                        dDate = StringToDate(oBatch.Payments.Item(1).DATE_Payment)
                                        dDate = GetBankday(dDate, "NO", 1)
                                        sFreeText = DateToString(dDate)
                                        sCurrLine = sCurrLine & sFreeText
                                        sCurrLine = sCurrLine & sFreeText
                                    Else
                                        ' The text combines the voucher with "BB-" and the bank
                                        ' reference. The last eight characters of the first
                                        ' payment's value date are written twice.
                                        sCurrLine = sCurrLine & PadRight(sNewVoucherNo & " - " & "BB-" & oBatch.REF_Bank, 255, " ")
                                        sCurrLine = sCurrLine & Right(oBatch.Payments.Item(1).DATE_Value, 8)
                                        sCurrLine = sCurrLine & Right(oBatch.Payments.Item(1).DATE_Value, 8)
                                    End If
                                    sCurrLine = sCurrLine & Space(15)
                                    ' The budget period closes every record and has the same value
                                    ' for both records of a batch.
                                    sCurrLine = sCurrLine & sTempBudget
                                    ftF.WriteLine(sCurrLine)
                                    '----------------------------------------------------------

                                    ' Write crediteringsrad
                                    sCurrLine = vbNullString
                                    ' The second record starts with the same leading columns as
                                    ' the first, so both records carry the same voucher, division
                                    ' and period.
                                    sCurrLine = PadRight(sNewVoucherNo, 25, " ")
                                    sCurrLine = sCurrLine & PadRight(sDim2, 25, " ")
                                    sCurrLine = sCurrLine & PadRight(sDim3, 25, " ")
                                    sCurrLine = sCurrLine & sDim4
                                    sCurrLine = sCurrLine & PadRight(sDivision, 25, " ")
                                    ' Parts 1 to 7 of the results GL number, split on "-", fill
                                    ' the same seven 25-character columns that hold the GL number
                                    ' and six dimensions in the first record.
                                    sCurrLine = sCurrLine & PadRight(xDelim(sDebitGLNumber, "-", 1, "", "", ""), 25, " ")
                                    sCurrLine = sCurrLine & PadRight(xDelim(sDebitGLNumber, "-", 2, "", "", ""), 25, " ")
                                    sCurrLine = sCurrLine & PadRight(xDelim(sDebitGLNumber, "-", 3, "", "", ""), 25, " ")
                                    sCurrLine = sCurrLine & PadRight(xDelim(sDebitGLNumber, "-", 4, "", "", ""), 25, " ")
                                    sCurrLine = sCurrLine & PadRight(xDelim(sDebitGLNumber, "-", 5, "", "", ""), 25, " ")
                                    sCurrLine = sCurrLine & PadRight(xDelim(sDebitGLNumber, "-", 6, "", "", ""), 25, " ")
                                    sCurrLine = sCurrLine & PadRight(xDelim(sDebitGLNumber, "-", 7, "", "", ""), 25, " ")
                                    sCurrLine = sCurrLine & Space(25)
                                    sCurrLine = sCurrLine & PadRight("0", 25, " ")
                                    sCurrLine = sCurrLine & Space(25)
                                    If Len(Trim(oBatch.Payments.Item(1).MON_InvoiceCurrency)) = 3 Then
                                        sCurrLine = sCurrLine & PadRight(Trim(oBatch.Payments.Item(1).MON_InvoiceCurrency), 25, " ")
                                    Else
                                        sCurrLine = sCurrLine & PadRight("NOK", 25, " ")
                                    End If
                                    ' Signs are the mirror of the first record. An amount of zero
                                    ' or more gives "-1" and a minus value, and a negative amount
                                    ' gives " 1" and a plus value, so each pair of records
                                    ' balances.
                                    If oBatch.MON_InvoiceAmount > -0.0000001 Then
                                        sCurrLine = sCurrLine & "-" & "1" '-
                                        sCurrLine = sCurrLine & PadLeft("-" & Trim(Str(oBatch.MON_InvoiceAmount)), 20, " ")
                                        sCurrLine = sCurrLine & PadLeft("-" & Trim(Str(oBatch.MON_InvoiceAmount)), 20, " ")
                                    Else
                                        sCurrLine = sCurrLine & " " & "1" '+
                                        sCurrLine = sCurrLine & PadLeft("+" & Trim(Str(-oBatch.MON_InvoiceAmount)), 20, " ")
                                        sCurrLine = sCurrLine & PadLeft("+" & Trim(Str(-oBatch.MON_InvoiceAmount)), 20, " ")
                                    End If
                                    sCurrLine = sCurrLine & Space(71)
                                    If sSpecial = "TORSATIA" And oBabelFile.ImportFormat = BabelFiles.FileType.Backup_Andre Then
                                        ' For Backup_Andre under TORSATIA, this text has no
                                        ' voucher number. The two dates are the bank-day value
                                        ' computed for the first record.
                                        sCurrLine = sCurrLine & PadRight("A" & oBabelFile.File_id.Trim, 255, " ")
                                        sCurrLine = sCurrLine & sFreeText
                                        sCurrLine = sCurrLine & sFreeText
                                    Else
                                        sCurrLine = sCurrLine & PadRight("BB-" & oBatch.REF_Bank, 255, " ")
                                        sCurrLine = sCurrLine & Right(oBatch.Payments.Item(1).DATE_Value, 8)
                                        sCurrLine = sCurrLine & Right(oBatch.Payments.Item(1).DATE_Value, 8)
                                    End If
                                    sCurrLine = sCurrLine & Space(15)
                                    sCurrLine = sCurrLine & sTempBudget
                                    ftF.WriteLine(sCurrLine)


                                    '----------------------------------------------------------
                                End If
                            End If
                        Next oBatch
                    Next oBabelFile

                    ' The found flag is set only when at least one record pair was written for
                    ' this client.
                    If bTorsatiafound = False Then
                        ' no payments were added to the file for this client, should delete the file
                        If Not ftF Is Nothing Then
                            ftF.Close()
                            ftF = Nothing
                        End If
                        ' The file was closed first, so the delete is not blocked by the open
                        ' stream.
                        Kill(sNewGLFilename)
                    Else
                        ' Close the filehandle
                        If Not ftF Is Nothing Then
                            ftF.Close()
                            ftF = Nothing
                        End If
                    End If

                    ' "_" and the voucher number go before the file name's extension, if any. For
                    ' example, "C:\out\GL_0123.txt" with voucher 1042 becomes
                    ' "C:\out\GL_0123_1042.txt".
                    sDestinationfile = Left$(sNewGLFilename, Len(sNewGLFilename) - Len(System.IO.Path.GetExtension(sNewGLFilename))) & "_" & sNewVoucherNo & System.IO.Path.GetExtension(sNewGLFilename)
                    ' Every "$" and "§" still in the destination name becomes the client number.
                    sDestinationfile = Replace(sDestinationfile, "$", oClient.ClientNo, 1, -1)
                    sDestinationfile = Replace(sDestinationfile, "§", oClient.ClientNo, 1, -1)

                    ' The existing destination is deleted first, because FileSystemObject.MoveFile
                    ' raises an error when the target already exists.
                    If fsF.FileExists(sDestinationfile) Then
                        fsF.DeleteFile(sDestinationfile, False)
                    End If

                    ' A file deleted above as empty is neither renamed nor backed up.
                    If fsF.FileExists(sNewGLFilename) Then

                        fsF.MoveFile(sNewGLFilename, sDestinationfile)

                        ' Make a backup of the destinationfile
                        oFileHandling = New BabelFileHandling
                        ' DeleteOriginalFile is False, so the renamed output file stays in place
                        ' next to its backup copy. It is marked as outgoing for this file setup.
                        oFileHandling.BackupPath = oBabelFiles.VB_Profile.BackupPath

                        oFileHandling.SourceFile = sDestinationfile
                        oFileHandling.DeleteOriginalFile = False
                        oFileHandling.FilesetupID = CShort(oFilesetup.FileSetup_ID)
                        oFileHandling.InOut = "O"
                        oFileHandling.Client = vbNullString
                        oFileHandling.TheFilenameHasACounter = False
                        bReturnValue = oFileHandling.CreateBackup()
                        oFileHandling = Nothing

                    End If

                Next oClient

            End If
        Next

        ' Clean up
        If Not ftF Is Nothing Then
            ftF = Nothing
        End If
        fsF = Nothing

        TreatTorsatiaGLFileSplitPerClient = True

        On Error GoTo 0
        Exit Function

' Any error closes the open stream and raises the error again with its number and description, and
' with this function as its source. A partly written file keeps its template name and is neither
' renamed nor backed up.
ERR_TreatTorsatiaGLFileperClient:

        If Not ftF Is Nothing Then
            ftF.Close()
            ftF = Nothing
        End If
        Err.Raise(Err.Number, "TreatTorsatiaGLFileSplitPerClient", Err.Description)

    End Function

End Module
