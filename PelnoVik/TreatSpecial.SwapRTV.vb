' Fills unmatched payments that have exactly one invoice with details taken from separate
' specification files. sFieldToSearch decides how each payment is tied to a file: by a
' four-character number read from the free text after sTextToFind (FREETEXT), by an exact
' E_Account match (E_ACCOUNT), or by a REF_Bank2 prefix plus reference and free-text checks
' (REGNR). The found file names go to the ChangeInvoiceInfo-style helpers, which update the
' payment. On success the change is saved with MATCH_SavePayment when payments come from the
' database, and the used file is then passed to oBackup.CreateBackup with DeleteOriginalFile set.
' After the walk, exported payments are removed once a REGNR file has been used, and profiles are
' set in the collections again when a file was used without a database save.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module TreatSpecial

    ''' <summary>
    ''' Every argument is ByRef, so a caller that passes Nothing for oBackup gets back the instance
    ''' created in the E_ACCOUNT non-database branch. No value is ever assigned to the function
    ''' result.
    ''' </summary>
    Private Function SwapRTV(ByRef oAnyBabelFiles As valdeNia.BabelFiles, ByRef bPaymentsFromDatabase As Boolean, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oBackup As valdeNia.BabelFileHandling, ByRef sImportFilename As String, ByRef sExportFilename As String, ByRef sInstitution As String, ByRef oRTVProfile As valdeNia.Profile, ByRef sFieldToSearch As String, ByRef sTextToFind As String, Optional ByRef sSpecial As String = "")

        Dim bTextChanged As Boolean
        Dim bReturnValue As Boolean
        Dim bChangeOK As Boolean
        Dim sTmp As String
        Dim sCommune As String
        Dim i As Integer, t As Integer
        ' Two-dimensional result of FindFiles; the code reads file names only from row 0, one file
        ' per column, as sFoundFilenames(0, t).
        Dim sFoundFilenames(,) As String
        ' Result of the helper for the current payment: True means the file content was applied to
        ' the payment.
        Dim bFound As Boolean = False
        Dim bReturnValue3 As Boolean, bReturnValue4 As Boolean
        ' Set only in the REGNR branch after a successful backup; it gates the removal of exported
        ' payments at the end.
        Dim bFilesFound As Boolean = False
        ' Set whenever a file was used without saving to the database; it gates the final
        ' SetProfileInUndelyingCollections call.
        Dim bDeleteFiles As Boolean = False
        ' Filled ByRef by the Teller and Telepay helpers; True means the import of a file failed,
        ' and it is checked before bFound.
        Dim bFileError As Boolean
        ' Filled ByRef by the Teller and Telepay helpers with the file they used, which is the
        ' name that gets backed up and logged.
        Dim sFilename As String

        ' Walks files, then batches, then payments. The file handling inside is repeated for every
        ' payment that qualifies, so one run can use and back up several files.
        For Each oBabelFile In oAnyBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only payments with exactly one invoice and match status NotMatched are
                    ' considered; all others are left untouched.
                    If oPayment.Invoices.Count = 1 Then
                        If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Then
                            Select Case sFieldToSearch
                                Case "FREETEXT"
                                    ' First 4 numbers contains communenumber
                                    ' read from var sTextToFind to sok the commune nr after this text
                                    sTmp = ""
                                    ' Because sTmp is upper-cased and InStr uses
                                    ' CompareMethod.Text, sTextToFind matches regardless of case.
                                    sCommune = ""
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            sTmp = sTmp & UCase$(oFreeText.Text)
                                        Next oFreeText
                                    Next oInvoice
                                    ' Only the first occurrence counts. With sTextToFind "KNR" and
                                    ' free text "Betaling knr0301 faktura", sTmp becomes "BETALING
                                    ' KNR0301 FAKTURA" and the four characters after the match
                                    ' give sCommune "0301".
                                    If InStr(1, sTmp, sTextToFind, CompareMethod.Text) > 0 Then
                                        ' Found text
                                        If oPayment.I_Account <> "16443134542" Then
                                            bChangeOK = False
                                            bTextChanged = False
                                            ' Mid returns fewer than four characters when the text
                                            ' ends before that, for example "0301" cut to "03" at
                                            ' the end of the text.
                                            sCommune = Mid(sTmp, InStr(1, sTmp, sTextToFind, CompareMethod.Text) + Len(sTextToFind), 4)

                                            ' The number is only used if vbIsNumeric accepts it
                                            ' against the digit set, so text such as "03AB" after
                                            ' the search text stops this payment here.
                                            If vbIsNumeric(sCommune, "0123456789") Then

                                                ' The number is part of the wanted file name: with
                                                ' sExportFilename "C:\Out\", sInstitution "RTV" and
                                                ' sCommune "0301", the pattern is
                                                ' "C:\Out\RTV0301*.TXT".
                                                sFoundFilenames = FindFiles(sExportFilename & sInstitution & sCommune & "*.TXT")

                                                If Array_IsEmpty(sFoundFilenames) Then
                                                    bChangeOK = False
                                                    oBabelLog.Heading = "PelnoVik Information: "
                                                    ' No file matches the pattern: the payment stays
                                                    ' unchanged and only an information event is logged.
                                                    oBabelLog.AddLogEvent("Kan ikke legge inn innhold fra RTV-fil for kommunenr.: " & sCommune & "Finner ingen fil.", TraceEventType.Information)
                                                Else
                                                    ' the commune number is embedded in the export-filename
                                                    bChangeOK = True
                                                    ' t starts at 0 and is passed ByRef.
                                                    ' sFoundFilenames(0, t) afterwards names the file
                                                    ' that is backed up, so column 0 is used unless the
                                                    ' helper changes t.
                                                    t = 0
                                                    ' A False result means the file content could not be
                                                    ' applied; the log text points to a total amount
                                                    ' that does not agree.
                                                    bFound = EvdarelChangeInvoiceInfo(sFoundFilenames, oPayment, t, False)
                                                    If Not bFound Then
                                                        ' probably missing payments
                                                        oBabelLog.Heading = "PelnoVik Information: "
                                                        oBabelLog.AddLogEvent("Kan ikke legge inn innhold fra RTV-fil for kommunenr.: " & sCommune & "Totalsum avviker.", TraceEventType.Information)

                                                    Else
                                                        oBabelLog.Heading = "PelnoVik Information: "
                                                        oBabelLog.AddLogEvent("Behandling av fil fra " & sCommune & " vellykket", TraceEventType.Information)
                                                        ' With database payments the changed payment must be
                                                        ' saved first, and the file is backed up and removed
                                                        ' only after MATCH_SavePayment succeeds. On failure
                                                        ' the file stays in place.
                                                        If bPaymentsFromDatabase Then
                                                            ' Profiles are set in the underlying collections
                                                            ' before the save.
                                                            oAnyBabelFiles.SetProfileInUndelyingCollections()
                                                            If Not oAnyBabelFiles.MATCH_SavePayment Then
                                                                oBabelLog.Heading = "PelnoVik Feil: "
                                                                oBabelLog.AddLogEvent("Kunne ikke lagre innhold fra RTV-fil for kommunenr.: " & sCommune & vbCrLf & "Feilmelding: " & oAnyBabelFiles.MATCH_ErrorText, TraceEventType.Error)
                                                            Else
                                                                ' "remove" The imported RTV file
                                                                ' set flag for handling original file
                                                                oBackup.BackupPath = oRTVProfile.BackupPath
                                                                ' The same nine backup settings appear in each
                                                                ' success branch of this method, so a change to how
                                                                ' used files are backed up must be made in all of
                                                                ' them.
                                                                oBackup.SourceFile = sFoundFilenames(0, t)
                                                                ' CreateBackup is asked to delete the original after
                                                                ' copying it to the RTV profile's BackupPath, so a
                                                                ' file is used only once.
                                                                oBackup.DeleteOriginalFile = True
                                                                oBackup.FilesetupID = 8
                                                                oBackup.InOut = "I"
                                                                oBackup.FilenameNo = 8
                                                                oBackup.Client = ""
                                                                oBackup.TheFilenameHasACounter = False
                                                                oBackup.BankAccounting = "B"
                                                                bReturnValue = oBackup.CreateBackup()
                                                            End If
                                                        Else
                                                            ' "remove" The imported RTV file
                                                            ' set flag for handling original file
                                                            bDeleteFiles = True
                                                            oBackup.BackupPath = oRTVProfile.BackupPath
                                                            oBackup.SourceFile = sFoundFilenames(0, t)
                                                            oBackup.DeleteOriginalFile = True
                                                            oBackup.FilesetupID = 8
                                                            oBackup.InOut = "I"
                                                            oBackup.FilenameNo = 8
                                                            oBackup.Client = ""
                                                            oBackup.TheFilenameHasACounter = False
                                                            oBackup.BankAccounting = "B"
                                                            bReturnValue = oBackup.CreateBackup()
                                                        End If
                                                    End If 'If Not bfound then
                                                End If ' If Array_IsEmpty(sFoundFilenames) Then
                                            End If ' If vbIsNumeric(sCommune) Then
                                        End If
                                    End If 'If InStr(sTmp, sTextToFind) > 0 Then
                                Case "E_ACCOUNT"
                                    ' The whole E_Account must equal sTextToFind. All files
                                    ' matching sImportFilename are then handed to the helper,
                                    ' which picks the file and sets sFilename.
                                    If oPayment.E_Account = sTextToFind Then
                                        sFoundFilenames = FindFiles(sImportFilename)
                                        bFileError = False
                                        sFilename = ""

                                        ' With sSpecial "KN", SwapPaymentInfoTeller also gets
                                        ' oBatch and can add new payments to the sorted files; the
                                        ' cargo is then set in the collections. Otherwise only
                                        ' invoice info is added to the payment.
                                        If sSpecial = "KN" Then
                                            'This function will create new payments in the newly sorted oBabelfiles
                                            bFound = SwapPaymentInfoTeller(sFoundFilenames, oPayment, oBatch, t, bFileError, sFilename)
                                            oAnyBabelFiles.SetCargoInUndelyingCollections()
                                        Else
                                            'This function "only" add Telepal/Teller info
                                            bFound = EvdarelChangeInvoiceInfoTeller(sFoundFilenames, oPayment, t, bFileError, sFilename)
                                        End If

                                        ' A file error is checked first, so a failed import is
                                        ' logged as a warning even when bFound is True, and
                                        ' nothing is saved or backed up.
                                        If bFileError = True Then
                                            ' True indicates failiure.
                                            If bLog Then
                                                oBabelLog.Heading = "PelnoVik Information: "
                                                oBabelLog.AddLogEvent("Feil under import av Teller-fil " & sFilename & ".", TraceEventType.Warning)
                                            End If
                                        Else
                                            ' False indicates success.
                                            If bFound = False Then
                                                If bLog Then
                                                    oBabelLog.Heading = "PelnoVik Information: "
                                                    ' The amount is formatted with
                                                    ' ConvertFromAmountToString, and DATE_Payment goes
                                                    ' through StringToDate and VB6.Format "Short Date",
                                                    ' so the date follows the machine's regional
                                                    ' setting.
                                                    oBabelLog.AddLogEvent("Finner ikke spesifikasjonsfil fra Teller på innbetaling på: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "") & vbCrLf & "Dato:" & VB6.Format(StringToDate(oPayment.DATE_Payment), "Short Date"), TraceEventType.Information)
                                                End If
                                            Else
                                                If bLog Then
                                                    oBabelLog.Heading = "PelnoVik Information: "
                                                    oBabelLog.AddLogEvent("Behandling av Tellerfil " & sFilename & " vellykket.", TraceEventType.Information)
                                                End If
                                                If bPaymentsFromDatabase Then
                                                    oAnyBabelFiles.SetProfileInUndelyingCollections()
                                                    If Not oAnyBabelFiles.MATCH_SavePayment Then
                                                        If bLog Then
                                                            oBabelLog.Heading = "PelnoVik Feil: "
                                                            oBabelLog.AddLogEvent("Kunne ikke lagre innhold fra Teller-fil: " & sFilename & vbCrLf & "Feilmelding: " & oAnyBabelFiles.MATCH_ErrorText, TraceEventType.Error)
                                                        End If
                                                    Else
                                                        ' "remove" The imported Telepay-file after we have changed the file with info
                                                        ' set flag for handling original file
                                                        oBackup.BackupPath = oRTVProfile.BackupPath
                                                        ' Unlike the FREETEXT branch, the file backed up is
                                                        ' the name the helper returned, not an entry of
                                                        ' sFoundFilenames.
                                                        oBackup.SourceFile = sFilename ' sFilename holds the NEW filename
                                                        oBackup.DeleteOriginalFile = True
                                                        oBackup.FilesetupID = 8
                                                        oBackup.InOut = "I"
                                                        oBackup.FilenameNo = 8
                                                        oBackup.Client = ""
                                                        oBackup.TheFilenameHasACounter = False
                                                        oBackup.BankAccounting = "B"
                                                        bReturnValue = oBackup.CreateBackup
                                                    End If
                                                Else
                                                    ' Marks that a file was used without saving, so
                                                    ' profiles are set in the collections after the
                                                    ' walk.
                                                    bDeleteFiles = True
                                                    ' "remove" The imported Telepay-file after we have changed the file with info
                                                    ' set flag for handling original file
                                                    If oBackup Is Nothing Then
                                                        oBackup = New valdeNia.BabelFileHandling
                                                    End If
                                                    oBackup.BackupPath = oRTVProfile.BackupPath
                                                    oBackup.SourceFile = sFilename
                                                    oBackup.DeleteOriginalFile = True
                                                    oBackup.FilesetupID = 8
                                                    oBackup.InOut = "I"
                                                    oBackup.FilenameNo = 8
                                                    oBackup.Client = ""
                                                    oBackup.TheFilenameHasACounter = False
                                                    oBackup.BankAccounting = "B"
                                                    bReturnValue = oBackup.CreateBackup
                                                End If
                                            End If
                                        End If
                                    End If

                                Case "REGNR"

                                    ' Special for Telepay files
                                    If Left(oPayment.REF_Bank2, 4) = sTextToFind Then
                                        If Left(oPayment.REF_Bank1, 7) = "OVERF I" Then
                                            ' check for spesial text only supported by Telepay-files
                                            bReturnValue3 = False
                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreeText In oInvoice.Freetexts
                                                    If Left(oFreeText.Text, 7) = "SUMPOST" Then
                                                        ' OK. okay to update with info from ACO-file
                                                        bReturnValue3 = True
                                                        ' Exit For leaves only the free-text loop. With the
                                                        ' one-invoice rule above, that ends the search.
                                                        Exit For
                                                    End If
                                                Next oFreeText
                                            Next oInvoice
                                            If bReturnValue3 Then
                                                sFoundFilenames = FindFiles(sImportFilename)
                                                bFileError = False
                                                sFilename = ""
                                                ' The helper gets oBatch as well as the payment and
                                                ' t, and returns the file it used in sFilename and
                                                ' any import failure in bFileError.
                                                bFound = ChangeInvoiceInfoTelepay(sFoundFilenames, oPayment, oBatch, t, bFileError, sFilename)

                                                ' As in the E_ACCOUNT branch, an import error wins
                                                ' over bFound and stops any save or backup.
                                                If bFileError = True Then
                                                    ' True indicates failiure.
                                                    oBabelLog.Heading = "PelnoVik Information: "
                                                    oBabelLog.AddLogEvent("Feil under import av Telpay-fil " & sFilename & ".", TraceEventType.Warning)
                                                Else
                                                    ' False indicates success.
                                                    If bFound = False Then
                                                        oBabelLog.Heading = "PelnoVik Information: "
                                                        oBabelLog.AddLogEvent("Finner ikke spesifikasjonsfil fra Telepay på innbetaling på: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "") & vbCrLf & "Dato:" & VB6.Format(StringToDate(oPayment.DATE_Payment), "Short Date"), TraceEventType.Information)
                                                    Else
                                                        oBabelLog.Heading = "PelnoVik Information: "
                                                        oBabelLog.AddLogEvent("Behandling av Telepayfil " & sFilename & " vellykket.", TraceEventType.Information)
                                                        If bPaymentsFromDatabase Then
                                                            oAnyBabelFiles.SetProfileInUndelyingCollections()
                                                            If Not oAnyBabelFiles.MATCH_SavePayment Then
                                                                oBabelLog.Heading = "PelnoVik Feil: "
                                                                oBabelLog.AddLogEvent("Kunne ikke lagre innhold fra Teller-fil: " & sFilename & vbCrLf & "Feilmelding: " & oAnyBabelFiles.MATCH_ErrorText, TraceEventType.Error)
                                                            Else
                                                                ' "remove" The imported Telepay-file after we have changed the file with info
                                                                ' set flag for handling original file
                                                                oBackup.BackupPath = oRTVProfile.BackupPath
                                                                oBackup.SourceFile = sFilename ' sFilename holds the NEW filename
                                                                oBackup.DeleteOriginalFile = True
                                                                oBackup.FilesetupID = 8
                                                                oBackup.InOut = "I"
                                                                oBackup.FilenameNo = 8
                                                                oBackup.Client = ""
                                                                oBackup.TheFilenameHasACounter = False
                                                                oBackup.BankAccounting = "B"
                                                                bReturnValue = oBackup.CreateBackup
                                                                ' A used REGNR file sets bFilesFound, which later
                                                                ' triggers removal of exported payments from all
                                                                ' batches.
                                                                bFilesFound = True
                                                            End If
                                                        Else
                                                            bDeleteFiles = True
                                                            ' "remove" The imported Telepay-file after we have changed the file with info
                                                            ' set flag for handling original file
                                                            oBackup.BackupPath = oRTVProfile.BackupPath
                                                            oBackup.SourceFile = sFilename
                                                            oBackup.DeleteOriginalFile = True
                                                            oBackup.FilesetupID = 8
                                                            oBackup.InOut = "I"
                                                            oBackup.FilenameNo = 8
                                                            oBackup.Client = ""
                                                            oBackup.TheFilenameHasACounter = False
                                                            oBackup.BankAccounting = "B"
                                                            bReturnValue = oBackup.CreateBackup
                                                            ' Set on the non-database path too, so exported
                                                            ' payments are removed whether or not the change was
                                                            ' saved.
                                                            bFilesFound = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If
                            End Select
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' The removal covers every batch of every file, not only the batch that held the matched
        ' payment.
        If bFilesFound Then
            ' remove the exported payments
            ' Only for Telepay-Export so far
            For Each oBabelFile In oAnyBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' Payments are indexed from 1 to Count, walked from the end.
                    i = oBatch.Payments.Count
                    ' Walking backwards keeps the indices still to be visited valid. With 5
                    ' payments, removing item 3 shifts items 4 and 5 down, but items 2 and 1,
                    ' which come next, stay in place.
                    For t = i To 1 Step -1
                        oPayment = oBatch.Payments.Item(t)
                        ' Only payments with Exported set are removed; unexported payments,
                        ' including ones changed by this method, are kept.
                        If oPayment.Exported = True Then
                            oBatch.Payments.Remove(t)
                        End If
                    Next t

                Next oBatch
            Next oBabelFile
        End If
        ' Runs once after all payments when any file was used without a database save, so the
        ' profiles are set in the collections again after the changes made above.
        If bDeleteFiles Then
            bReturnValue4 = oAnyBabelFiles.SetProfileInUndelyingCollections
        End If

    End Function

End Module
