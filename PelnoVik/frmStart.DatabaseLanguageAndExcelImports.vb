' Front-window menu handlers in this part of the form do several separate jobs. They unpack
' encrypted-envelope files to disk, edit ISO 20022 profile settings through modal dialogs, and
' back up or restore the database. They also gate creation of a SQL Server database behind a
' date-derived code, switch the UI language and fill two tables from semicolon-delimited files.
' Every settings and language handler writes to the shared oProfile and then calls Save(1); the
' settings dialogs also reload the profile. ReadLineFromExcelMini keeps its row position in a
' Static variable, so a caller must reset it with lNoOfRows = -1 before reading a new sheet.
Option Strict Off
Option Explicit On

Partial Friend Class frmStart
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For each selected file, it takes the Base64 text between the first &lt;Content&gt; and the
    ''' following &lt;/Content&gt; and decodes it. It gunzips the bytes when needed, decodes them as
    ''' UTF-8 and writes the text beside the source file with "_Unpacked" added to its name. A file
    ''' that fails is reported and skipped. The final summary appears only when every file
    ''' succeeded.
    ''' </summary>
    Private Sub mnuExtractSecureEnvelope_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExtractSecureEnvelope.Click

        Dim sFiles As String = ""
        Dim aFiles() As String
        Dim i As Integer

        Dim sEncrypted As String = ""
        Dim sSecureMessage As String = ""
        ' The FileSystemObject is used only to read each envelope as text; results are written
        ' with a .NET StreamWriter.
        Dim o_fs As New Scripting.FileSystemObject
        Dim o_ts As Scripting.TextStream
        Dim oEncoder As System.Text.Encoding
        Dim b() As Byte

        ' Once it is set to True it is never reset, but it is only tested inside the header check,
        ' so each file is still judged on its own bytes.
        Dim bCustomGZIP As Boolean = False
        Dim iCustomGZIP As Integer = 0
        Dim iCustomStart As Integer = 0

        ' Any file that is rejected clears this, which suppresses the success message for the
        ' whole batch.
        Dim bShowResults As Boolean = True

        ' The False argument means the unpacked files are written without a UTF-8 byte order mark.
        oEncoder = New System.Text.UTF8Encoding(False)

        Try
            ' use filenamepicker
            aFiles = Filenamepicker(dlgFileNameOpen, True, "", "", "")

            ' An empty selection, such as a cancelled dialog, skips all processing and shows no
            ' message.
            If Not Array_IsEmpty(aFiles) Then
                For i = 0 To UBound(aFiles)
                    'Open file and read the text

                    o_ts = o_fs.OpenTextFile(aFiles(i), Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                    ' The whole envelope is also kept in sSecureMessage, because sEncrypted is cut
                    ' down to the Content payload and the GZIP search needs the full text.
                    sEncrypted = ""
                    sEncrypted = o_ts.ReadAll
                    sSecureMessage = sEncrypted
                    o_ts.Close()
                    o_ts = Nothing

                    If InStr(sEncrypted, "<Content>", CompareMethod.Text) > 0 Then
                        ' The offset 9 is the length of "<Content>", so Mid starts at the first
                        ' character of the payload.
                        sEncrypted = Mid(sEncrypted, InStr(sEncrypted, "<Content>", CompareMethod.Text) + 9)
                        Try
                            ' When "</Content>" is missing, InStr returns 0 and Mid gets a length
                            ' of -1. That raises an ArgumentException, which the Catch below turns
                            ' into the same per-file error message.
                            sEncrypted = Mid(sEncrypted, 1, InStr(sEncrypted, "</Content>", CompareMethod.Text) - 1)

                            ' FormatException on bad Base64 is caught here. The file is reported
                            ' and any later files in the selection are still processed.
                            b = System.Convert.FromBase64String(sEncrypted)
                        Catch ex As Exception
                            MsgBox(LRS(62101, aFiles(i), Nothing, Nothing), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                            bShowResults = False
                            Continue For
                        End Try

                        ' Handle compress (Gzip) aspect
                        ' Standard Content Encoding
                        iCustomGZIP = InStr(sSecureMessage, "GZIP", CompareMethod.Text)
                        ' Matches "GZIP" anywhere in the whole envelope text, case-insensitively,
                        ' so the data must also start with the gzip header bytes.
                        If iCustomGZIP > 0 AndAlso b.Length > 1 AndAlso b(0) = &H1F AndAlso b(1) = &H8B Then
                            bCustomGZIP = True

                            If bCustomGZIP Then
                                b = GZIPDeCompress(b)
                            End If
                        End If

                        ' The decoding uses UTF-8 whether or not the data was compressed.
                        sEncrypted = System.Text.Encoding.UTF8.GetString(b)

                        ' Anything before the first "<" in the decoded text is dropped, so the
                        ' output file starts at the XML markup.
                        If Not Mid(sEncrypted, 1, 1) = "<" Then
                            sEncrypted = Mid(sEncrypted, InStr(sEncrypted, "<", CompareMethod.Binary))
                        End If

                        ' The dot test looks only at the file name, so a dot in a folder name is
                        ' not taken as an extension. For example, msg.xml becomes
                        ' msg_Unpacked.xml, while a file named msg becomes msg_Unpacked.
                        If InStr(System.IO.Path.GetFileName(aFiles(i)), ".", CompareMethod.Binary) > 0 Then
                            sFiles = Mid(aFiles(i), 1, InStrRev(aFiles(i), ".", , CompareMethod.Binary) - 1) & "_Unpacked" & Mid(aFiles(i), InStrRev(aFiles(i), ".", , CompareMethod.Binary))
                        Else
                            sFiles = aFiles(i) & "_Unpacked"
                        End If

                        ' The second argument is False, so an earlier _Unpacked file with the same
                        ' name is overwritten.
                        Using writer As New System.IO.StreamWriter(sFiles, False, oEncoder)
                            writer.Write(sEncrypted)
                            writer.Close()
                        End Using


                        If Not o_ts Is Nothing Then
                            o_ts = Nothing
                        End If

                    Else

                        MsgBox(LRS(62101, aFiles(i), Nothing, Nothing), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                        bShowResults = False

                    End If

                Next i
                If bShowResults Then
                    ' The summary names only the folder of the first selected file, even if the
                    ' files came from different folders.
                    MsgBox(LRS(62102, System.IO.Path.GetDirectoryName(aFiles(0)), Nothing, Nothing), MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
                End If
            End If

        Finally
            If o_ts Is Nothing Then
                'do nothing
            Else
                o_ts.Close()
                o_ts = Nothing
            End If

            If o_fs Is Nothing Then
                'do nothing
            Else
                o_fs = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' The current profile values are loaded into the dialog, which is shown modally. The values
    ''' are copied back only when the dialog's Save flag is set. The profile is then marked Changed,
    ''' saved and reloaded with Load(1, False), so oProfile reflects what was stored.
    ''' </summary>
    Private Sub mnuISO20022_SetupStructuredPayments_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        frmSEBISO20022_SetupStructured.txtOCR.Text = oProfile.StructuredOCR
        frmSEBISO20022_SetupStructured.txtInvoice.Text = oProfile.StructuredInvoice
        frmSEBISO20022_SetupStructured.txtCreditNote.Text = oProfile.StructuredCreditNote

        frmSEBISO20022_SetupStructured.ShowDialog(Me)

        If frmSEBISO20022_SetupStructured.Save Then
            oProfile.StructuredOCR = frmSEBISO20022_SetupStructured.txtOCR.Text
            oProfile.StructuredInvoice = frmSEBISO20022_SetupStructured.txtInvoice.Text
            oProfile.StructuredCreditNote = frmSEBISO20022_SetupStructured.txtCreditNote.Text

            oProfile.Status = valdeNia.Profile.CollectionStatus.Changed
            oProfile.Save(1)
            oProfile.Load(1, False)
        End If
    End Sub
    ''' <summary>
    ''' This follows the same load, show, copy back, save and reload pattern as the
    ''' structured-payment setup, for the miscellaneous ISO 20022 options.
    ''' </summary>
    Private Sub mnuSEBISO20022_MiscSetup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSEBISO20022_MiscSetup.Click
        ' Setup misc setup ISO20022;
        ' HistoryDelDays
        ' TrimFreetext

        frmSEBISO20022_SetupMisc.txtHistoryDeleteDays.Text = oProfile.HistoryDelDays
        frmSEBISO20022_SetupMisc.chkTrimFreeText.Checked = oProfile.TrimFreetext
        frmSEBISO20022_SetupMisc.chkUseReturnConfirmation.Checked = oProfile.UseReturnConfirmation
        frmSEBISO20022_SetupMisc.chkUseReturnRejection.Checked = oProfile.UseReturnrejection
        frmSEBISO20022_SetupMisc.chkUseReturnPosting.Checked = oProfile.UseReturnPosting
        frmSEBISO20022_SetupMisc.ChkSEPASingle.Checked = oProfile.SEPASingle
        frmSEBISO20022_SetupMisc.chkEndToEndRefFromPelnoVik.Checked = oProfile.EndToEndRefFromPelnoVik

        frmSEBISO20022_SetupMisc.ShowDialog(Me)

        If frmSEBISO20022_SetupMisc.Save Then
            ' CInt throws on a non-numeric or empty entry, and nothing here catches it.
            oProfile.HistoryDelDays = CInt(frmSEBISO20022_SetupMisc.txtHistoryDeleteDays.Text)
            oProfile.TrimFreetext = frmSEBISO20022_SetupMisc.chkTrimFreeText.Checked
            oProfile.UseReturnConfirmation = frmSEBISO20022_SetupMisc.chkUseReturnConfirmation.Checked
            oProfile.UseReturnrejection = frmSEBISO20022_SetupMisc.chkUseReturnRejection.Checked
            oProfile.UseReturnPosting = frmSEBISO20022_SetupMisc.chkUseReturnPosting.Checked
            oProfile.SEPASingle = frmSEBISO20022_SetupMisc.ChkSEPASingle.Checked
            oProfile.EndToEndRefFromPelnoVik = frmSEBISO20022_SetupMisc.chkEndToEndRefFromPelnoVik.Checked

            oProfile.Status = valdeNia.Profile.CollectionStatus.Changed
            oProfile.Save(1)
            oProfile.Load(1, False)
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens unless a folder path was chosen. The success message appears only when the
    ''' copy helper returns True.
    ''' </summary>
    Private Sub mnuCopyDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopyDatabase.Click
        Dim sPath As String = ""
        sPath = BrowseForFilesOrFolders("", Me, "Database", False)
        If Len(sPath) > 0 Then
            If MakeACopyOfBBDB(Nothing, False, valdeNia.BabelFiles.BackupType.Manual, True, sPath, 10, False) Then
                MsgBox(LRS(62096, Nothing, Nothing, Nothing), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Backup)")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Restore is offered only when backups are enabled in the profile, and the backup viewer uses
    ''' the profile's export backup path.
    ''' </summary>
    Private Sub mnuRestoreDatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRestoreDatabase.Click
        'Open the backup form
        If oProfile.Backup Then
            Dim oBackupView As New valdeNia.BackupView
            oBackupView.BackupPath = oProfile.ExportBackuppath
            oBackupView.Profile = oProfile
            oBackupView.SetMode = "DATABASE"
            oBackupView.Show()

            ' A ReturnValue of 0 means no restore happened. Any other value means the database may
            ' have changed, so a fresh Profile is loaded and the list boxes are refilled from it.
            If oBackupView.ReturnValue = 0 Then
                MsgBox(LRS(62075, Nothing, Nothing, Nothing), MsgBoxStyle.OkOnly + MsgBoxStyle.Information)
            Else
                ' reload Profile and fill Boxes
                oProfile = New valdeNia.Profile
                oProfile.Load(1, False)
                ' clear listboxes and fill with new values
                FillListboxes()
                MsgBox(LRS(62074, Nothing, Nothing, Nothing), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "PelnoVik")
            End If
        Else
            MsgBox(LRS(60069, Nothing, Nothing, Nothing), MsgBoxStyle.OkOnly + MsgBoxStyle.Information)
        End If

    End Sub

    Private Sub CreateSQLServerDB_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CreateSQLServerDB.Click
        ' The user must type a code that matches a value computed from today's date. An empty
        ' entry or a cancelled InputBox ends the handler.
        Dim neste As String = InputBox(LRS(48033, Nothing, Nothing, Nothing), , "XXXXXX")
        If neste.Length = 0 Then
            Exit Sub
        End If

        ' base et uttrykk på år, mnd og dag

        Dim dYear As Double
        Dim dMonth As Double
        Dim dDay As Double

        dYear = CDbl(Format(Now, "yyyy"))
        dMonth = CDbl(Format(Now, "MM"))
        dDay = CDbl(Format(Now, "dd"))

        Dim iAnswer As Double
        ' The expected code is today's year divided by the day of the month, multiplied by the
        ' month and by 3.14, with the fraction truncated.
        iAnswer = Math.Truncate(dYear / dDay * dMonth * 3.14)

        ' A difference of up to 1 from the expected value is accepted. CDbl throws if the entry is
        ' not numeric.
        If Math.Abs(Math.Truncate(CDbl(neste) - iAnswer)) < 2 Then
            If Start.CreateSQLServerDatabase Then
                MsgBox("Ny database ble vellykket opprettet!", MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            End If
        End If

    End Sub

    Private Sub RunSQL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RunSQL.Click
        frmSQL.ShowDialog()
    End Sub

    ''' <summary>
    ''' A menu caption is mapped to a culture code, which is stored in the profile as the UI
    ''' language. The message tells the user that the new language only takes effect after a
    ''' restart.
    ''' </summary>
    Private Sub BB_LanguageSelect(ByRef sLanguage As String)
        Dim sMessage As String
        Dim sBabelId As String
        ' This default is never used by the four menu handlers below, because each one passes a
        ' caption that the Select Case matches.
        Dim sDeveloper As String = "no"

        Select Case sLanguage
            Case "Norsk"
                sMessage = "Norsk språk valgt."
                sBabelId = "414"
                sDeveloper = "nn-NO"
            Case "English"
                sMessage = "English language selected."
                sBabelId = "809"
                sDeveloper = "en"
            Case "Dansk"
                sMessage = "Dansk språg valgt."
                sBabelId = "406"
                sDeveloper = "da"
            Case "Svenska"
                sMessage = "Svensk språk vald."
                sBabelId = "41d"
                sDeveloper = "se"
        End Select
        MsgBox(sMessage & vbCrLf & "Please restart to update language! /" & vbCrLf & "Vennligst lukk og start igjen for å oppdatere språk !", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Northwind Payment (PelnoVik)")
        Try
            ' The new code is also written to the in-memory AppSettings, inside a Try, so this
            ' session's configuration can see it when the write is allowed.
            Configuration.ConfigurationManager.AppSettings.Item("Language") = sDeveloper
        Catch
            ' the runtime settings are read-only; the profile below keeps the choice
        End Try
        oProfile.bbLanguage = sDeveloper
        oProfile.Status = valdeNia.Profile.CollectionStatus.Changed
        oProfile.Save(1)

    End Sub
    Private Sub NorskToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NorskToolStripMenuItem.Click
        BB_LanguageSelect("Norsk")
    End Sub
    Private Sub EnglishToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnglishToolStripMenuItem.Click
        BB_LanguageSelect("English")
    End Sub
    Private Sub SvenskaToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SvenskaToolStripMenuItem.Click
        BB_LanguageSelect("Svenska")
    End Sub
    Private Sub DanskToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DanskToolStripMenuItem.Click
        BB_LanguageSelect("Dansk")
    End Sub
    ''' <summary>
    ''' verifyAccountOwner is called with fixed numbers, and the error texts it returns are shown,
    ''' so the owner check can be run by hand.
    ''' </summary>
    Private Sub QuaneRiaSafeModeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles QuaneRiaSafeModeToolStripMenuItem.Click
        Dim sError As String
        Dim sErrorextra As String
        Try
            Dim sOwner As String = ""
            Dim sAddress As String = ""

            If bb_utils.verifyAccountOwner(sOwner, sAddress, "987654321", "55550512345", sError, sErrorextra, True) Then
                MsgBox(sError & " - " & sErrorextra, MsgBoxStyle.OkOnly, "OK - KAR Check - OK")
            Else
                MsgBox(sError & " - " & sErrorextra, MsgBoxStyle.OkOnly, "OK - KAR Check - OK")
            End If

        Catch ex As Exception
            MsgBox("ERROR;" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "FEIL - KAR Check - FEIL")

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' The ERP shadow table ApnePoster is replaced with open items from the semicolon file named in
    ''' the profile's Custom1Value. All existing rows are deleted first, then one row is inserted
    ''' per qualifying line. Errors are wrapped in PaymentException and rethrown, so the success
    ''' message appears only when the whole import finishes.
    ''' </summary>
    Public Sub EvriTor_Import(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EvriTor_ImportOpenItems.Click
        Dim fs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim sConnectionString As String
        Dim lCounter As Long = 0
        Dim sLine As String = ""
        Dim sFilenameAccounts As String = ""
        Dim sCustomer As String = ""
        Dim sKID As String = ""
        Dim sCustomerName As String = ""
        Dim sDueDate As String = ""
        Dim sISO As String = ""
        Dim nAmount As Double = 0

        Try

            sFilenameAccounts = Trim(oProfile.Custom1Value)

            'Open DB
            oMyDal = New valdeNia.DAL
            ' The connection string is taken from element (0, 0, 0) and the provider from element
            ' (0, 9, 0) of the ERP database info array.
            Dim aERPDB As String(,,) = GetERPDBInfo(1, 1, -1)

            sConnectionString = aERPDB(0, 0, 0)
            oMyDal = New valdeNia.DAL
            oMyDal.Provider = aERPDB(0, 9, 0)
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            oMyDal.Connectionstring = sConnectionString
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            'First empty the table
            sMySQL = "DELETE FROM ApnePoster"
            oMyDal.SQL = sMySQL

            ' The delete runs before the file is opened. If the file then fails to open, the table
            ' is left empty.
            oMyDal.ExecuteNonQuery()

            'Open the accountsfile
            fs = New Scripting.FileSystemObject
            oFile = fs.OpenTextFile(sFilenameAccounts, Scripting.IOMode.ForReading)
            ' The first line is read and discarded as the header row.
            sLine = oFile.ReadLine

            lCounter = 0
            If lCounter < 50 Then

                'REad the records
                Do
                    sLine = oFile.ReadLine

                    'UKE_ID;KUNDENAVN;KUND_NR;IN_FREQ;KID;BELØP;FORFALLSDATO;VALUTATYPE;KONTOTYPE;PAY_DATE;PAY_ACC;NY_FORFALLSDATO;FS_ID;FS_AVTALE;FS_KONTO;KOMMENTAR;TEKST

                    sCustomer = xDelim(sLine, ";", 1, """", "", "") 'Kundenr
                    sCustomerName = xDelim(sLine, ";", 2, """", "", "") 'KundeNavn
                    sKID = xDelim(sLine, ";", 4, """", "", "") 'KID
                    sDueDate = ""
                    If Len(xDelim(sLine, ";", 18, """", "", "").Trim) > 8 Then
                        sDueDate = xDelim(sLine, ";", 18, """", "", "")
                        ' Turns "dd.mm.yyyy" into "yyyymmdd" before conversion. When the field is
                        ' 8 characters or shorter, sDueDate stays empty.
                        sDueDate = StringToDate(Mid(sDueDate, 7, 4) & Mid(sDueDate, 4, 2) & Mid(sDueDate, 1, 2))
                    End If
                    sISO = xDelim(sLine, ";", 21, """", "", "") 'ISO
                    ' The amount field is multiplied by 100 before it is stored, so 125 in the
                    ' file becomes 12500 in the Amount column.
                    nAmount = xDelim(sLine, ";", 25, """", "", "") * 100

                    ' Fjernet beløpsgrensen for nå
                    If Len(sCustomer) > 4 And Len(sKID) > 4 Then

                        ' Single quotes are doubled in every text value so they stay inside the
                        ' SQL literals. The amount is formatted with the invariant culture so its
                        ' decimal separator is always a dot.
                        sMySQL = "INSERT INTO ApnePoster ( ClientNo, CustomerNo, CustomerName, InvoiceNo, DueDate, ISO, Amount ) VALUES ( 1, '" & Replace(sCustomer, "'", "''") & "', '" & Replace(sCustomerName, "'", "''") & "', '" & Replace(sKID, "'", "''") & "', '" & Replace(sDueDate, "'", "''") & "','" & Replace(sISO, "'", "''") & "'," & nAmount.ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"

                        oMyDal.SQL = sMySQL

                        oMyDal.ExecuteNonQuery()
                    End If

                    ' The end-of-stream test comes after the line is processed, so the last line
                    ' of the file is imported too.
                    If oFile.AtEndOfStream = True Then
                        Exit Do
                    End If
                Loop

            End If


        Catch ex As Exception

            Throw New valdeNia.Payment.PaymentException(ex.Message, ex)

        Finally

            If Not oFile Is Nothing Then
                oFile.Close()
            End If
            oFile = Nothing
            fs = Nothing

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

        End Try

        MsgBox("Vellykket oppdatering av skyggedatabase.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)

    End Sub
    ''' <summary>
    ''' The Account table in the application's own database is rebuilt from the semicolon file named
    ''' in Custom1Value. Rows are numbered from a counter, and reading stops at the first line whose
    ''' first two fields are both empty. A missing file only produces a message and leaves the table
    ''' untouched.
    ''' </summary>
    Public Sub GalrivelMasterAccounts(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGalrivelMasterAccount.Click
        Dim fs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim lCounter As Long = 0
        Dim sLine As String = ""
        Dim sFilenameAccounts As String = ""

        Dim sAccount As String = ""
        Dim sName As String = ""
        Dim sSWIFT As String = ""
        Dim sIBAN As String = ""
        Dim sTemp As String = ""

        Try

            sFilenameAccounts = Trim(oProfile.Custom1Value)

            If System.IO.File.Exists(sFilenameAccounts) Then
                'Open DB
                oMyDal = New valdeNia.DAL
                oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                If Not oMyDal.ConnectToDB() Then
                    Throw New Exception(oMyDal.ErrorMessage)
                End If

                'First empty the table
                sMySQL = "DELETE FROM Account"
                oMyDal.SQL = sMySQL

                oMyDal.ExecuteNonQuery()

                'Open the accountsfile
                fs = New Scripting.FileSystemObject
                oFile = fs.OpenTextFile(sFilenameAccounts, Scripting.IOMode.ForReading)
                'Read the header
                sLine = oFile.ReadLine

                ' Two lines are discarded before the loop, the header and the line after it.
                sLine = oFile.ReadLine
                ' The counter starts at 1 and is incremented before each insert, so the first
                ' imported account gets Account_ID 2.
                lCounter = 1

                'REad the records
                Do

                    sLine = oFile.ReadLine

                    'Stop when we have an empty row (Total row)
                    If xDelim(sLine, ";", 1, "", "", "") = vbNullString And xDelim(sLine, ";", 2, "", "", "") = vbNullString Then
                        Exit Do
                    End If

                    lCounter = lCounter + 1

                    ' search Expn;PostKontoPostGIRO SWIFTadresse;Valutakode

                    sTemp = xDelim(sLine, ";", 1, "", "", "")

                    ' The first field keeps its first two characters, and only the digits of the
                    ' rest are kept. For example, "FI12 3456 7890" becomes "FI1234567890".
                    sName = Mid(sTemp, 3)

                    sName = KeepNumericsOnly(sName)

                    sTemp = Mid(sTemp, 1, 2) & sName

                    sAccount = sTemp
                    ' For values that start with "FI" and are longer than six characters, the
                    ' first four characters are dropped, so "FI1234567890" is stored as
                    ' "34567890".
                    If Len(sTemp) > 6 And Mid(sTemp, 1, 2) = "FI" Then
                        sAccount = Mid(sTemp, 5)
                    End If

                    sIBAN = xDelim(sLine, ";", 3, "", "", "")
                    sName = xDelim(sLine, ";", 4, "", "", "")
                    sSWIFT = xDelim(sLine, ";", 5, "", "", "")

                    sMySQL = "INSERT INTO Account ( Company_ID, Client_ID, Account_ID, Account, SWIFTAddr, CurrencyCode ) VALUES (1, 1, " & lCounter.ToString & ", '" & Replace(sAccount, "'", "''") & "', '" & Replace(sIBAN, "'", "''") & "', '" & Replace(sName, "'", "''") & "')"

                    oMyDal.SQL = sMySQL

                    oMyDal.ExecuteNonQuery()

                    If oFile.AtEndOfStream = True Then
                        Exit Do
                    End If
                Loop

                MsgBox("Accounts list imported successfully", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)

            Else
                MsgBox("File " & sFilenameAccounts & " not found!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
            End If

        Catch ex As Exception
            Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
        Finally
            ' Cleanup is guarded by the same file-exists test, because the reader and connection
            ' are only created when the file exists.
            If System.IO.File.Exists(sFilenameAccounts) Then
                If Not oFile Is Nothing Then
                    oFile.Close()
                End If
                oFile = Nothing
                fs = Nothing

                If Not oMyDal Is Nothing Then
                    oMyDal.Close()
                    oMyDal = Nothing
                End If
            End If
        End Try

    End Sub
    ''' <summary>
    ''' One worksheet row is returned as a semicolon-joined string, and each call advances a Static
    ''' row counter by one. Semicolons inside cells become commas so that they are not taken as
    ''' field separators. An empty string is returned both past lNoOfRows and for a row whose cells
    ''' are all empty, so a caller cannot tell a blank row from the end.
    ''' </summary>
    Function ReadLineFromExcelMini(ByRef oExcelSheet As Microsoft.Office.Interop.Excel.Worksheet, ByRef lNoOfCols As Integer, Optional ByRef lNoOfRows As Integer = 99999999) As String
        'Change all ; to , because text is delimited by ;
        Dim i As Integer
        Dim sLine As String
        Static lCurrentRow As Integer

        ' Passing -1 only resets the counter to 0 and returns an empty line. The next normal call
        ' then reads row 1.
        If lNoOfRows = -1 Then
            lCurrentRow = 0
        Else
            lCurrentRow = lCurrentRow + 1
            If lCurrentRow > lNoOfRows Then
                ReadLineFromExcelMini = ""
                Exit Function
            End If

            Dim sTmp As String
            For i = 1 To lNoOfCols
                sTmp = Replace(oExcelSheet.Cells(lCurrentRow, i).Value, ";", ",", , , CompareMethod.Text)
                ' Each cell is prefixed with ";". For example, cells A, "B;C" and an empty cell
                ' build ";A;B,C;", and Mid(sLine, 2) later turns that into "A;B,C;".
                sLine = sLine & ";" & sTmp
            Next i

            ' A row counts as blank when nothing remains after all semicolons are removed.
            If Len(Replace(sLine, ";", "")) = 0 Then
                ReadLineFromExcelMini = ""
                Exit Function
            Else
                sLine = Mid(sLine, 2)
            End If
        End If

        ReadLineFromExcelMini = sLine

    End Function

End Class
