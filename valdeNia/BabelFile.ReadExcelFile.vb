' Imports a delimited spreadsheet export into this file's batches, with per-customer preparation
' chosen by the special code. The first record is read up front. A branch for the special code may
' then skip header lines, set the debit account or payment date in oCargo, or load side files. A
' loop then adds one batch at a time and hands it the pending line; each Batch.Import consumes
' records and returns the first line it did not use, which seeds the next batch until the stream
' ends. Afterwards some special codes sort payments, write report files or validate the closing
' balance, and with Option Compare Text every = and <> on strings here ignores case.
Option Compare Text

Partial Public Class BabelFile

    ''' <summary>
    ''' Returns the line still held in the read buffer once the batches are built. Returns Nothing
    ''' when a required debit account or payment date is missing or declined, or when a required
    ''' side file does not exist.
    ''' </summary>
    Private Function ReadExcelFile() As String

        Dim oBatch As valdeNia.Batch
        Dim bx As Boolean
        Dim x As Boolean
        Dim bImpoterLinje As Boolean
        Dim oTempFileSetup As valdeNia.FileSetup
        Dim oTempClient As valdeNia.Client
        Dim oTempAccount As valdeNia.Account
        Dim bRetainBatch As Boolean
        Dim dSetDatePayment As Date

        Dim oReplaceFS As Scripting.FileSystemObject
        Dim oReplaceTextstream As Scripting.TextStream
        Dim oPayment As Payment
        Dim oImportedLine As ImportedLine

        Dim bAddPaymentNumber As Boolean
        Dim bEmptyLine As Boolean

        Dim sFileNameFreeText As String = ""

        Dim sAnsvarFile As String = ""
        Dim oFs As System.IO.FileInfo
        Dim oFSobject As Scripting.FileSystemObject
        Dim oTSin As Scripting.TextStream = Nothing
        Dim oImportedLine_Ansvar As ImportedLine

        Dim sWorkString As String = ""
        Dim sSwiftText As String = ""
        Dim sSwiftTextBalance As String = ""
        Dim sDelimiter As String = ""
        Dim nCloseBalanceOUT As Double

        ' The K90 foreign format is recognised by its import format rather than by a configured
        ' special, so the special code is set here to reach its header-skipping branch further
        ' down.
        If iImportFormat = valdeNia.BabelFiles.FileType.Garnoto_K90_Utland Then
            sSpecial = "GARNOTO_K90_UTLAND"
        End If
        ' oCargo holds the special code and the header values set below (debit account, payment
        ' date, free text, Temp) while the batches import.
        oCargo.Special = UCase(sSpecial)

        '----------------32. Leser en record
        '----------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------------------------
        '33. Eventuelt spesielt for EasyWeb-fil ---------------------------------------------------------
        'XNET
        'OBS First line with header if Special = ODIN_UTBETALING
        '-------------------------------------------------------------------------------------------------
        sImportLineBuffer = ReadGenericRecord(oFile, False)
        ' This comparison runs before sSpecial is upper-cased, but Option Compare Text makes it
        ' case-insensitive anyway.
        If sSpecial = "ODIN_UTBETALING" Then
            ' The expected domestic header is exactly 107 characters long, so only the start of
            ' the first line is compared. Any other first line switches the import to the
            ' foreign-payment variant, and oCargo is updated to match.
            If Left(sImportLineBuffer, 107) <> "KONTONUMMERBETALER;BETALINGSDATO;BELØP;MOTTAKERSKONTONUMMER;MOTTAKERSNAVN;MELDINGTILMOTTAKER;FORETAKSNUMMER" Then
                'UTLAND
                sSpecial = "ODIN_UTBETALING_UTLAND"
                oCargo.Special = sSpecial
            End If
        End If

        ' x is the flag AskForDate reports through. Starting it False means a payment date is only
        ' used when that call leaves it True.
        x = False

        bRetainBatch = False

        sSpecial = UCase(sSpecial)
        If sSpecial = "TRIDENTCYPRUS" Or sSpecial = "TRIDENTUBS" Then
            ' The first line of these files is discarded, and the second becomes the first line
            ' handed to a batch. The debit account comes from the profile setup instead of the
            ' file.
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcelXLS", False)
        ElseIf sSpecial = "ZENMETRO_MELVARIO" Then
            sDelimiter = ";"
            ' The header line carries the account in field 1, possibly wrapped in quotes.
            oCargo.I_Account = xDelim(sImportLineBuffer, sDelimiter, 1, "", "", "").Trim.Replace("""", "")
            If Not EmptyString(oCargo.I_Account) Then
                ' These three characters are how a UTF-8 byte-order mark appears when the file is
                ' read as single-byte text, so they are removed from the account.
                oCargo.I_Account = oCargo.I_Account.Replace("ï", "")
                oCargo.I_Account = oCargo.I_Account.Replace("»", "")
                oCargo.I_Account = oCargo.I_Account.Replace("¿", "")
            End If
            'XNET 26.11.2012 - Forsøk å finne hovedident
            'Ikke helt god nok trim. Finne et punkt et annet sted?
            sUNBSegmentet = xDelim(sImportLineBuffer, sDelimiter, 8, """""", "", "").Trim
            ' Fields 9 and 10 are joined with "##" when field 10 is present; for example "A" and
            ' "B" give "A##B". An empty field 10 leaves field 9 alone.
            sUNHSegmentet = xDelim(sImportLineBuffer, sDelimiter, 9, """""", "", "").Trim
            sWorkString = xDelim(sImportLineBuffer, sDelimiter, 10, """""", "", "").Trim
            If Not EmptyString(sWorkString) Then
                sUNHSegmentet = sUNHSegmentet & "##" & sWorkString
            End If
            'XNET 30.11.2012 - Finne klientnr??
            sIDENT_Sender = xDelim(sImportLineBuffer, sDelimiter, 7, """""", "", "").Trim
            ' Field 4 holds the status. A value over four characters that begins with NFOU or NOAP
            ' keeps that code, and when it is over five characters the trimmed text after the
            ' first four becomes the error message. Every other value, including exactly "NFOU",
            ' becomes "00"; for example "NFOU Account closed" gives code NFOU and message "Account
            ' closed".
            sStatusCode = xDelim(sImportLineBuffer, sDelimiter, 4, """""", "", "").Trim
            If Not EmptyString(sStatusCode) Then
                If sStatusCode.Trim.Length > 4 Then
                    If sStatusCode.Trim.Substring(0, 4) = "NFOU" Then
                        If sStatusCode.Trim.Length > 5 Then
                            sERR_Message = sStatusCode.Trim.Substring(4).Trim
                        End If
                        sStatusCode = "NFOU"
                    ElseIf sStatusCode.Trim.Substring(0, 4) = "NOAP" Then
                        If sStatusCode.Trim.Length > 5 Then
                            sERR_Message = sStatusCode.Trim.Substring(4).Trim
                        End If
                        sStatusCode = "NOAP"
                    Else
                        sStatusCode = "00"
                    End If
                Else
                    sStatusCode = "00"
                End If
            Else
                sStatusCode = "00"
            End If
        ElseIf sSpecial = "ELDATIX ZALDAVO" Then
            ' The debit account comes from the setup matching iFileSetup_ID, which must have
            ' exactly one client with exactly one account. Zero or several of either raises error
            ' 11011, with a message text saying which rule failed.
            For Each oTempFileSetup In oProfile.FileSetups
                If oTempFileSetup.FileSetup_ID = iFileSetup_ID Then
                    If oTempFileSetup.Clients.Count = 0 Then
                        Err.Raise(11011, "ReadExcelFile", LRS(11011, Nothing, Nothing, Nothing) & LRS(11012, Nothing, Nothing, Nothing)) '*** Feil i oppsett. ***¤Fant ingen klienter.
                    ElseIf oTempFileSetup.Clients.Count > 1 Then
                        Err.Raise(11011, "ReadExcelFile", LRS(11011, Nothing, Nothing, Nothing) & LRS(11013, Nothing, Nothing, Nothing)) '*** Feil i oppsett. ***¤Det må være en klient pr oppsett.
                    Else
                        For Each oTempClient In oTempFileSetup.Clients
                            If oTempClient.Accounts.Count = 0 Then
                                Err.Raise(11011, "ReadExcelFile", LRS(11011, Nothing, Nothing, Nothing) & LRS(11014, Nothing, Nothing, Nothing)) '*** Feil i oppsett. ***¤Fant ingen bankkontoer i klientoppsettet.
                            ElseIf oTempClient.Accounts.Count > 1 Then
                                Err.Raise(11011, "ReadExcelFile", LRS(11011, Nothing, Nothing, Nothing) & LRS(11015, Nothing, Nothing, Nothing)) '*** Feil i oppsett. ***¤Det må være en bankkonto i klientoppsettet.
                            Else
                                For Each oTempAccount In oTempClient.Accounts
                                    oCargo.I_Account = Trim(oTempAccount.Account)
                                Next
                            End If
                        Next
                    End If
                End If
            Next oTempFileSetup

        ElseIf sSpecial = "FYSIO" Then
            ' Without a debit account in the setup, or if the user does not confirm a payment
            ' date, nothing is imported and Nothing is returned.
            oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcelFile", False)
            If EmptyString(oCargo.I_Account) Then
                ReadExcelFile = Nothing
                Exit Function
            End If
            ' The prompt is prefilled with the current date and time as text, and the chosen date
            ' is stored on oCargo as a string.
            dSetDatePayment = AskForDate("Betalingsdato", x, Trim(Str(Now)))
            If x Then
                oCargo.DATE_Payment = DateToString(dSetDatePayment)
            Else
                ReadExcelFile = Nothing
                Exit Function
            End If
        ElseIf sSpecial = "ENERGIKONTO_UTBET" Then
            '01.10.2007 Denne må sjekekes ut....
            iImportFormat = valdeNia.BabelFiles.FileType.Excel
            ' bx signals that an account was found, so the client and setup loops are left too,
            ' not only the innermost one.
            bx = False
            If Me.VB_ProfileInUse Then
                For Each oTempFileSetup In oProfile.FileSetups
                    If oTempFileSetup.FileSetup_ID = iFileSetup_ID Then
                        For Each oTempClient In oTempFileSetup.Clients
                            If oTempClient.ClientNo = sClientNo Then
                                ' Only the first account of the client whose number equals
                                ' sClientNo is taken.
                                For Each oTempAccount In oTempClient.Accounts
                                    oCargo.I_Account = oTempAccount.Account
                                    bx = True
                                    Exit For
                                Next
                            End If
                            If bx Then
                                Exit For
                            End If
                        Next
                    End If
                    If bx Then
                        Exit For
                    End If
                Next
            Else
                ' Without a profile in use, a fixed account number is used instead of a setup
                ' lookup.
                oCargo.I_Account = "99990599999"
            End If
            ' The account is still empty here when no matching client or account was found in the
            ' setup; the exception names the client number.
            If EmptyString(oCargo.I_Account) Then
                Throw New System.Exception("Kan ikke finne riktig belastningskonto for klient " & sClientNo)
            End If
        ElseIf sSpecial = "GARRATRO" Then
            dSetDatePayment = AskForDate("Betalingsdato", x, Trim(Str(Now)))
            If x Then
                oCargo.DATE_Payment = DateToString(dSetDatePayment)
            Else
                ReadExcelFile = Nothing
                Exit Function
            End If
        ElseIf sSpecial = "GARTATRO_CASHIN" Or sSpecial = "GARTATRO_CASHIN_ISO" Then
            ' Field 2 of the first line is kept in oCargo.Temp. When it is longer than 10
            ' characters, only characters 8 to 10 are kept, upper-cased; for example "abcdefgxyz1"
            ' becomes "XYZ". Values of 10 characters or fewer are kept whole.
            oCargo.Temp = xDelim(sImportLineBuffer, ";", 2, "", "", "")
            If oCargo.Temp.Length > 10 Then
                oCargo.Temp = oCargo.Temp.Substring(7, 3).ToUpper
            End If
            ' The next record replaces the first line, and the format is switched to plain Excel
            ' before any batch receives it.
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            iImportFormat = valdeNia.BabelFiles.FileType.Excel
            ' Unlike the SCANCOIN variants, these require a debit account from the setup and
            ' return Nothing without one.
            oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcelFile", False)
            If EmptyString(oCargo.I_Account) Then
                ReadExcelFile = Nothing
                Exit Function
            End If
        ElseIf sSpecial = "GARTATRO_SCANCOIN" Or sSpecial = "GARTATRO_SCANCOIN_ISO" Then
            oCargo.Temp = xDelim(sImportLineBuffer, ";", 2, "", "", "")
            If oCargo.Temp.Length > 10 Then
                oCargo.Temp = oCargo.Temp.Substring(7, 3).ToUpper
            End If
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            iImportFormat = valdeNia.BabelFiles.FileType.Excel
        ElseIf sSpecial = "GARTATRO_SCANCOIN_FINLAND" Then
            oCargo.Temp = xDelim(sImportLineBuffer, ";", 2, "", "", "")
            If oCargo.Temp.Length > 10 Then
                oCargo.Temp = oCargo.Temp.Substring(7, 3).ToUpper
            End If
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            iImportFormat = valdeNia.BabelFiles.FileType.Excel
            ' The account is looked up here as well, but an empty result does not stop the import.
            oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcelFile", False)
        ElseIf sSpecial = "GARTATRO_VALUTAAVDELING" Or sSpecial = "GARTATRO_VALUTAAVDELING_ISO" Then
            ' Only the first line is skipped; the debit account is not looked up.
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            iImportFormat = valdeNia.BabelFiles.FileType.Excel
        ElseIf sSpecial = "MRFYLKE" Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            iImportFormat = valdeNia.BabelFiles.FileType.Excel
            oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcelFile", False)
        ElseIf sSpecial = "VALRATO_CSV" Then
            ' These specials only skip the first line of the file before the batches start.
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        ElseIf sSpecial = "FAROE NO" Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        ElseIf sSpecial = "CYRORO" Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        ElseIf sSpecial = "GARNOTO_K90_UTLAND" Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        ElseIf sSpecial = "GALVOTIA" Then
            ' These only take the debit account from the setup; the first line read stays as the
            ' line handed to the first batch.
            oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcelFile", False)
        ElseIf sSpecial = "ELLEVEX" Then
            oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "ReadExcelFile", False)
        ElseIf sSpecial = "JDE_VALROBEX_USERS" Or sSpecial = "JDE_VALROBEX_USERS_NYDRM" Then
            'We need to read the file twice, to check the sPermission3 and sPermission4 fields.
            sImportLineBuffer = ReadGenericRecord(oFile, False)
            ' When the line after the first is empty, one more record is read so the first batch
            ' does not start on a blank line.
            If sImportLineBuffer.Length = 0 Then
                'Header read, read again, to pass the blank line
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If
        ElseIf sSpecial = "JDE_VALROBEX_ADV.PERMISSIONS" Or sSpecial = "JDE_VALROBEX_ADV.PERMISSION3" Then

            ' The free-text file path comes from the profile's Custom1Value, or defaults to
            ' Basware_AdvancedPermissions.txt in the input file's folder.
            sFileNameFreeText = Me.VB_Profile.Custom1Value.Trim
            If EmptyString(sFileNameFreeText) Then
                oFs = New System.IO.FileInfo(FilenameIn)
                sFileNameFreeText = oFs.DirectoryName & "\Basware_AdvancedPermissions.txt"
            End If
            oFSobject = New Scripting.FileSystemObject
            If oFSobject.FileExists(sFileNameFreeText) Then
                ' The whole file goes into oCargo.FreeText. TristateFalse opens it as ASCII rather
                ' than Unicode text.
                oTSin = oFSobject.OpenTextFile(sFileNameFreeText, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                'We will save the text before we delete all lines, still saving what we allready have in oCargo.FreeText
                oCargo.FreeText = oTSin.ReadAll
                oTSin.Close()
            Else
                ' A missing side file stops the import with a message box. The function then
                ' returns Nothing and no batch is created.
                MsgBox("Finner ikke filen " & sFileNameFreeText)
                Exit Function
            End If
            oTSin = Nothing
            oFSobject = Nothing

            ' Custom2Value names the Ansvar file, defaulting to Ansvar.txt beside the input file.
            ' Its whole content becomes the text of a new entry in oCargo.ImportedLines.
            sAnsvarFile = Me.VB_Profile.Custom2Value.Trim
            If EmptyString(sAnsvarFile) Then
                oFs = New System.IO.FileInfo(FilenameIn)
                sAnsvarFile = oFs.DirectoryName & "\Ansvar.txt"
            End If
            oFSobject = New Scripting.FileSystemObject
            If oFSobject.FileExists(sAnsvarFile) Then
                oTSin = oFSobject.OpenTextFile(sAnsvarFile, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                oImportedLine_Ansvar = Me.oCargo.ImportedLines.Add("")
                oImportedLine_Ansvar.Text = oTSin.ReadAll()
                oTSin.Close()
            Else
                MsgBox("Finner ikke filen " & sAnsvarFile)
                Exit Function
            End If
            oTSin = Nothing
            oFSobject = Nothing

        ElseIf sSpecial = "XL_VALROBEX_ADV.PERMISSIONS" Then

            ' This is the same free-text loading as the JDE variants, but no Ansvar file is read
            ' and the first record is skipped afterwards.
            sFileNameFreeText = Me.VB_Profile.Custom1Value.Trim
            If EmptyString(sFileNameFreeText) Then
                oFs = New System.IO.FileInfo(FilenameIn)
                sFileNameFreeText = oFs.DirectoryName & "\Basware_AdvancedPermissions.txt"
            End If
            oFSobject = New Scripting.FileSystemObject
            If oFSobject.FileExists(sFileNameFreeText) Then
                oTSin = oFSobject.OpenTextFile(sFileNameFreeText, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                'We will save the AP file
                oCargo.FreeText = oTSin.ReadAll()
                oTSin.Close()
            Else
                MsgBox("Finner ikke filen " & sFileNameFreeText)
                Exit Function
            End If
            oTSin = Nothing
            oFSobject = Nothing

            'Read page 2
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        End If

        ' Each pass adds one batch and lets it import from the pending line. The line Import
        ' returns, the first one it did not consume, is where the next batch starts.
        Do  'Looper til slutt på fil
            bEmptyLine = False
            bFileFromBank = False
            'Oppretter Batch objekt
            If sSpecial <> "ZENMETRO_MELVARIO" Then
                'XNET - 19.10.2012
                sStatusCode = "00"
            End If
            ' Except for the ZENMETRO special, each batch starts with status 00. That special
            ' gives every batch the status parsed from its header line.
            oBatch = oBatches.Add("")
            'XNET - 10.09.2012 - Tar et par interfaces tilbake - Skal ikke trengs senere
            oBatch.objFile = oFile
            ' The file stream, profile, format and status are assigned before Import runs, so the
            ' batch has them while it parses its lines.
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            '--------------------------------------------------------------------------------
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bImpoterLinje = False

            ' The loop ends once the stream is exhausted. For ODIN files it only ends there once
            ' oCargo.REF holds "ODIN_LastLineIsUpdated"; until then another batch is added with
            ' the buffered line.
            If oFile.AtEndOfStream = True Then
                'XNET 14.05.2013 - Problemer med innlesing av datofelt på siste linje
                'Kan også være andre spesielle tilfeller hvor det også leses en linje for langt...
                If Left(UCase(oCargo.Special), 15) = "ODIN_UTBETALING" Then
                    If oCargo.REF = "ODIN_LastLineIsUpdated" Then
                        Exit Do
                    End If
                Else
                    '30.11.2019 - If end of the stream, exit before we read the next line, for all filetypes
                    'This may have effect on others....
                    Exit Do
                End If
            End If

        Loop 'Til slutt i fila

        ' Payments are sorted by payment date, then invoice currency, then debit account.
        If sSpecial = "ZENMETRO_MELVARIO" Then
            sSortCriteria1 = "DATE_PAYMENT"
            sSortCriteria2 = "MON_INVOICECURRENCY"
            sSortCriteria3 = "VB_I_ACCOUNT"
            SortPayment(False)
        End If

        ' Checks.csv in the application folder is rebuilt on each run of this special. Any old
        ' copy is deleted, and a new one with a header row and one line per imported line is
        ' written only when there are imported lines.
        If sSpecial = "DNBNOR VERDIPAPIR" Then
            'Delete entries in checks.csv
            oReplaceFS = New Scripting.FileSystemObject
            If oReplaceFS.FileExists(My.Application.Info.DirectoryPath & "\Checks.csv") Then
                oReplaceFS.DeleteFile(My.Application.Info.DirectoryPath & "\Checks.csv", False)
            End If
            If oCargo.ImportedLines.Count > 0 Then
                'Read the file into an TextStream object
                oReplaceTextstream = oReplaceFS.OpenTextFile(My.Application.Info.DirectoryPath & "\Checks.csv", Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
                oReplaceTextstream.WriteLine("Navn;Adr1;Adr2;Poststed;Land;Beløp;Konto; BIC; Feilmelding")
                For Each oImportedLine In oCargo.ImportedLines
                    oReplaceTextstream.WriteLine(oImportedLine.Text)
                Next oImportedLine
                oReplaceTextstream.Close()
            End If
            oReplaceFS = Nothing
        End If

        'For Each ANSVARSAVDELING
        If sSpecial = "JDE_VALROBEX_ADV.PERMISSIONS" Or sSpecial = "XL_VALROBEX_ADV.PERMISSIONS" Or sSpecial = "JDE_VALROBEX_ADV.PERMISSION3" Then
            ' oFs is set above only when a default path had to be built, so it is created from the
            ' input file when the custom paths were configured.
            If oFs Is Nothing Then
                oFs = New System.IO.FileInfo(FilenameIn)
            End If
            oReplaceFS = New Scripting.FileSystemObject
            ' This report lists the debit account of every payment flagged for the special report
            ' with REF_EndToEnd "Mangler.txt". The file is named after the input file, sits beside
            ' it and is replaced on each run.
            If oReplaceFS.FileExists(oFs.DirectoryName & "\G-ident som ikke er med i " & oFs.Name) Then
                oReplaceFS.DeleteFile(oFs.DirectoryName & "\G-ident som ikke er med i " & oFs.Name, False)
            End If
            oReplaceTextstream = oReplaceFS.OpenTextFile(oFs.DirectoryName & "\G-ident som ikke er med i " & oFs.Name, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            oReplaceTextstream.WriteLine("Disse er ikke med i filen " & oFs.Name)

            For Each oBatch In Me.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.ToSpecialReport Then
                        If oPayment.REF_EndToEnd = "Mangler.txt" Then
                            oReplaceTextstream.WriteLine(oPayment.I_Account)
                        End If
                    End If
                Next
            Next
            oReplaceTextstream.Close()
            oReplaceFS = Nothing

            If sSpecial = "JDE_VALROBEX_ADV.PERMISSIONS" Or sSpecial = "JDE_VALROBEX_ADV.PERMISSION3" Then
                ' For the JDE variants, a second report named after the Ansvar file and placed
                ' beside it lists the flagged payments whose REF_EndToEnd is "Ansvar.txt". From
                ' here oFs points at the Ansvar file instead of the input file.
                oFs = New System.IO.FileInfo(sAnsvarFile)
                oReplaceFS = New Scripting.FileSystemObject
                If oReplaceFS.FileExists(oFs.DirectoryName & "\PermissionCodes ikke med i " & oFs.Name) Then
                    oReplaceFS.DeleteFile(oFs.DirectoryName & "\PermissionCodes ikke med i " & oFs.Name, False)
                End If
                oReplaceTextstream = oReplaceFS.OpenTextFile(oFs.DirectoryName & "\PermissionCodes ikke med i " & oFs.Name, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
                oReplaceTextstream.WriteLine("Disse er ikke med i filen " & oFs.Name)

                For Each oBatch In Me.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.ToSpecialReport Then
                            If oPayment.REF_EndToEnd = "Ansvar.txt" Then
                                oReplaceTextstream.WriteLine(oPayment.I_Account)
                            End If
                        End If
                    Next
                Next
                oReplaceTextstream.Close()
                oReplaceFS = Nothing

            End If
        End If
        'Sjekker om vi skal legge til total av transaksjonsbeløp iht kontrollsum i tilhørende freetextfil
        bAddPaymentNumber = AddInvoiceAmountOnBabelFile()

        'XNET - 09.05.2013 - Del 1
        'ZENMETRO - BEAM
        'Calculate opening and closing balance.
        'Uses bank closing balance and imported total amount to validate closing balance data.
        If sSpecial = "ZENMETRO_MELVARIO" Then
            ' The closing balance is read from oCargo.BANK_I_SWIFTCode, keeping only numerics and
            ' signs. A trailing "DR" makes the amount negative; for example a text ending
            ' "1500,00DR" gives a negative closing balance.
            If Me.Batches.Count > 0 Then
                If Not EmptyString(oCargo.BANK_I_SWIFTCode) Then
                    sSwiftText = oCargo.BANK_I_SWIFTCode
                    nCloseBalanceOUT = ConvertToAmount(KeepNumericsAndSignsOnly(sSwiftText), ",", ".", True, False)
                    sSwiftTextBalance = Right(sSwiftText, 2)
                    If sSwiftTextBalance = "DR" Then
                        nCloseBalanceOUT = nCloseBalanceOUT * (-1)
                    End If
                    ' The closing balance is accepted only if closing minus the first batch's
                    ' opening balance equals the imported total. For example, opening 1000 and
                    ' closing 1500 need a total of 500; otherwise an exception lists all three
                    ' numbers.
                    If (nCloseBalanceOUT - Me.Batches.Item(1).MON_BalanceIN) = nMON_InvoiceAmount Then
                        Me.Batches.Item(1).MON_BalanceOUT = nCloseBalanceOUT
                    Else
                        Throw New Exception("Fel vid beräkning av saldo! " & vbCrLf &
                        "Öppningsbalans " & Me.Batches.Item(1).MON_BalanceIN.ToString & vbCrLf &
                        "Utgående balans: " & nCloseBalanceOUT.ToString & vbCrLf &
                        "Total sum transaktioner: " & nMON_InvoiceAmount.ToString)
                    End If
                End If
            End If
        End If

        ' The returned value is the line Import left unconsumed after the last batch.
        ReadExcelFile = sImportLineBuffer

    End Function

End Class
