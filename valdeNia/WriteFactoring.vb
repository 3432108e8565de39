' Writes fixed-width factoring text files from the payments in a BabelFiles collection: one
' function writes a line per invoice, the other a line per distinct customer. Both work the same
' way for each BabelFile: they pick a free numbered output name and open it for appending. They
' then filter payments by format ID and, optionally, client number, write the lines and set
' Exported on the payments they handled. An output that got no line is deleted and its number
' reused; a written one may be copied to a backup folder. Option Compare Text makes every string
' equality test here ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module WriteFactoring
    '-------------------------------------------------------------------------------------------------
    Public Function WriteSGFinans_Fakturafil(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sClientNo As String) As Boolean
        ' Consideration of Telepay double-xx-filename
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        ' Writes the invoice file: one line per invoice of each matching payment whose PayCode
        ' lies strictly between 700 and 710 and that is neither Exported nor OmitExport.
        ' bFileInUse is True while nothing has been written to the current output and turns False
        ' with the first line, so it decides between deleting and backing up the file.
        ' iTelepayFileCounter is not reset between BabelFiles, so each BabelFile that receives
        ' lines gets the next number in sequence.
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportThisBabelFile As Boolean
        Dim bExportThisBatch As Boolean
        Dim bExportThisPayment As Boolean
        Dim lCounter As Long
        Dim lCounterTotal As Long
        Dim sFilenameToUse As String
        Dim sTelepayFilename As String
        Dim sBackupPath As String
        Dim bFileInUse As Boolean = True
        Dim iTelepayFileCounter As Integer = 0

        Try

            lCounterTotal = 0

            For Each oBabelFile In oBabelFiles

                '-----------------------------------------------------
                'Telepay-filename consideration - start
                Do While True

                    ' Searches for the first numbered name not yet on disk by putting the counter
                    ' before the first dot: with sFilenameOut "out.txt" and the counter at 0, the
                    ' first try is "out1.txt", then "out2.txt" and so on while those exist.
                    sTelepayFilename = sFilenameOut

                    ' sFilenameOut must contain a dot; with none, InStr returns 0, Left receives a
                    ' length of -1 and raises an exception, which the Catch below wraps in a
                    ' PaymentException.
                    sTelepayFilename = Left(sFilenameOut, InStr(sFilenameOut, ".", CompareMethod.Text) - 1)
                    iTelepayFileCounter = iTelepayFileCounter + 1
                    sTelepayFilename = sTelepayFilename & LTrim(Str(iTelepayFileCounter)) & Mid$(sFilenameOut, InStr(sFilenameOut, ".", CompareMethod.Text))

                    If oFs.FileExists(sTelepayFilename) Then
                        ' Once the counter passes 500 with the name still taken, the loop stops
                        ' and keeps that existing name, which is then opened for appending, so new
                        ' lines go after its old content.
                        If iTelepayFileCounter > 500 Then
                            'Something has gone wrong
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop

                'Telepay-filename consideration - stopp
                '-----------------------------------------------------


                oFile = oFs.OpenTextFile(sTelepayFilename, Scripting.IOMode.ForAppending, True)
                ' Reset for each BabelFile: True means nothing has been written to this output
                ' yet, and only a written invoice line sets it False.
                bFileInUse = True 'New

                ' This pass only decides whether any payment in the BabelFile matches. A payment
                ' matches when its VB_FilenameOut_ID equals iFormat_ID and, when bMultiFiles is
                ' set, its VB_ClientNo also equals sClientNo. When nothing matches, the file
                ' already opened stays empty and is deleted after Close.
                bExportThisBabelFile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportThisBabelFile = True
                            Else
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bExportThisBabelFile = True
                                End If
                            End If
                        End If
                        If bExportThisBabelFile Then Exit For
                    Next oPayment
                    If bExportThisBabelFile Then Exit For
                Next oBatch
                If bExportThisBabelFile Then

                    For Each oBatch In oBabelFile.Batches

                        ' Same match rule at batch level, so a batch without any matching payment
                        ' is skipped without looking at its payments again.
                        bExportThisBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportThisBatch = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportThisBatch = True
                                    End If
                                End If
                            End If
                            If bExportThisBatch Then Exit For
                        Next oPayment

                        If bExportThisBatch Then

                            For Each oPayment In oBatch.Payments

                                bExportThisPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportThisPayment = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportThisPayment = True
                                        End If
                                    End If
                                End If
                                ' A payment flagged OmitExport is skipped even when it matches
                                ' format and client.
                                If bExportThisPayment And Not oPayment.OmitExport Then
                                    ' Exported is set only after all invoices of the payment have
                                    ' been written, and it is tested here, so a payment written by
                                    ' an earlier call produces no duplicate lines. A payment
                                    ' without invoices writes nothing but is still marked
                                    ' Exported.
                                    If (oPayment.PayCode > 700 And oPayment.PayCode < 710) And Not oPayment.Exported Then


                                        For Each oInvoice In oPayment.Invoices
                                            lCounterTotal = lCounterTotal + 1

                                            'FIX: FAKTURAFIL
                                            sLine = ""
                                            ' Any invoice line makes this output count as
                                            ' non-empty, which later keeps the file and allows its
                                            ' backup.
                                            bFileInUse = False

                                            'Fastsette tekster : 07
                                            sLine = sLine & bbGetPayCode(oPayment.PayCode, "SGFINANS_FAKTURA", "", False, "", False)

                                            'Selger : 10
                                            If Len(oPayment.VB_ClientNo) = 4 Then
                                                ' The seller field takes four characters from
                                                ' VB_ClientNo: a 4-character value is used whole, a
                                                ' 7-character one gives its last four, any other
                                                ' length gives characters 6 to 9. For example,
                                                ' "1234567" yields "4567" and "ABCDE6789X" yields
                                                ' "6789".
                                                sLine = sLine & oPayment.VB_ClientNo
                                            ElseIf Len(oPayment.VB_ClientNo) = 7 Then
                                                sLine = sLine & Right$(oPayment.VB_ClientNo, 4) '0454
                                            Else
                                                sLine = sLine & Mid$(oPayment.VB_ClientNo, 6, 4)
                                            End If

                                            '(Kundens) "Kundenr": 17
                                            sLine = sLine & PadLeft(oInvoice.CustomerNo, 9, "0")

                                            'Fakturanr : 25
                                            sLine = sLine & PadLeft(oInvoice.InvoiceNo, 8, "0")

                                            'Dokumentdato : 31
                                            sLine = sLine & Mid(oPayment.DATE_Payment, 3) 'YYMMDD

                                            'Forfallsdato : 37
                                            sLine = sLine & Mid(oPayment.DATE_Value, 3) 'YYMMDD

                                            '(fakturert) Beløp med for-og etterkomma : 48
                                            sLine = sLine & PadLeft(Math.Abs(oInvoice.MON_InvoiceAmount), 11, "0")

                                            'Kr.type : 49
                                            If oInvoice.MON_InvoiceAmount > 0 Then
                                                ' The amount field holds Math.Abs of the invoice
                                                ' amount, so the sign shows only in the layout. A
                                                ' positive amount puts REF_Own in 5 characters
                                                ' followed by 8 spaces, while a zero or negative
                                                ' amount puts it in 8 characters followed by 5
                                                ' spaces. Both branches take 13 characters, so every
                                                ' later field keeps its position.
                                                sLine = sLine & PadLeft(oInvoice.REF_Own, 5, "0")
                                            Else
                                                sLine = sLine & PadRight(oInvoice.REF_Own, 8, "0")
                                            End If


                                            'Divisjon : 57
                                            'Filler
                                            If oInvoice.MON_InvoiceAmount > 0 Then
                                                sLine = sLine & Space(8)
                                            Else
                                                sLine = sLine & Space(5)
                                            End If
                                            'ProdNr : 65
                                            If oInvoice.Freetexts.Count > 0 Then
                                                ' Freetexts is read from index 1, so only the first
                                                ' free text of the invoice goes into the
                                                ' 40-character product field. An invoice without
                                                ' free text gets 40 spaces there.
                                                sLine = sLine & PadRight(oInvoice.Freetexts.Item(1).Text, 40, " ")
                                            Else
                                                sLine = sLine & Space(40)
                                            End If

                                            'FritKod : 105
                                            sLine = sLine & PadRight(oPayment.ExtraD1, 4, " ")

                                            'GammelFD : 109
                                            sLine = sLine & PadRight(oPayment.ExtraD2, 7, " ")

                                            '"Kredittid" : 113

                                            'Valuta : 116
                                            sLine = sLine & PadRight(oPayment.MON_TransferCurrency, 3, " ")

                                            '(Overført) Beløp med for-og etterkomma : 127
                                            sLine = sLine & PadLeft(Math.Abs(oPayment.MON_TransferredAmount), 11, "0")

                                            '(Til kontoNr.) "Annen identifikasjon" : 132
                                            sLine = sLine & Space(5)

                                            'Fill the textfile
                                            oFile.WriteLine(sLine)

                                        Next

                                        ' Mark payment as exported.
                                        oPayment.Exported = True

                                    End If
                                End If
                            Next
                        End If
                    Next oBatch
                End If

                ' Closing first flushes the lines and releases the handle before the file is
                ' deleted or copied below.
                oFile.Close()

                ' NOTE THAT CODE HAS BEEN MOVED from outside oBabelfile loop to inside loop
                '20.10.2011 New code to delete the original file when nothing was written to it.
                If bFileInUse = True Then
                    ' An output with no lines is removed and the counter stepped back, so the next
                    ' BabelFile starts its search at the same number. For example, if "out1.txt"
                    ' stayed empty and was deleted, the next BabelFile tries "out1.txt" again.
                    If oFs.FileExists(sTelepayFilename) Then
                        oFs.DeleteFile(sTelepayFilename, True)
                    End If
                    ' return Telepay counter
                    iTelepayFileCounter = iTelepayFileCounter - 1
                Else

                    '04.07.05 - Moved backup here in order to not backup empty files
                    If oBabelFile.VB_Profile.FileSetups(iFormat_ID).BackupOut Then
                        ' Backup runs only for outputs that received lines and only when the
                        ' FileSetup for iFormat_ID has BackupOut set. Its trimmed BackupPath is
                        ' used, or the profile-wide BackupPath when that is empty.
                        sBackupPath = Trim$(oBabelFile.VB_Profile.FileSetups(iFormat_ID).BackupPath)
                        If EmptyString(sBackupPath) Then
                            sBackupPath = oBabelFile.VB_Profile.BackupPath
                        End If

                        If oFs.FileExists(sTelepayFilename) Then
                            ' The copy is named with the backup folder, a backslash, today's date
                            ' as YYYYMMDD, an underscore, the current time as hhmmss, another
                            ' underscore and the output's file name. A copy already there under
                            ' that name is overwritten.
                            oFs.CopyFile(sTelepayFilename, sBackupPath & "\" & VB6.Format(Date.Today, "YYYYMMDD") & "_" & VB6.Format(Now(), "hhmmss") & "_" & oFs.GetFileName(sTelepayFilename), True)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception

            ' The file is closed before rethrowing. The wrapper carries the payment the loops last
            ' reached, which is Nothing if none was reached, and the requested file name rather
            ' than the numbered one.
            If Not oFile Is Nothing Then
                oFile.Close()
            End If

            Throw New valdeNia.Payment.PaymentException("Function: WriteSGFinans_Fakturafil" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)


        Finally
            ' Only the references are dropped here; closing happens in the normal path or in the
            ' Catch.
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' True is returned whenever no exception occurred, including when no line at all was
        ' written.
        Return True

    End Function
    '-------------------------------------------------------------------------------------------------
    Public Function WriteSGFinans_Kundefil(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sClientNo As String, ByVal sSpecial As String) As Boolean
        ' Spesielloppsett for NEWPHONE:
        ' Vil ikke ha valuta på sisteplass i kundefilen
        '
        'Consideration of Telepay double-xx-filename
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        ' Writes the customer file: for PayCode 710 payments, one line per distinct customer
        ' number, taken from the payment's first invoice. aCustomersWritten gathers those numbers
        ' across all BabelFiles of one call and is never cleared, so a customer found in several
        ' files or batches is written once. Later 710 payments for that customer are only marked
        ' Exported. Every exportable payment needs at least one invoice, because Invoices(1) is
        ' read before the paycode is checked.
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportThisBabelFile As Boolean
        Dim bExportThisBatch As Boolean
        Dim bExportThisPayment As Boolean
        Dim lCounterTotal As Long
        Dim sFilenameToUse As String
        Dim sTelepayFilename As String
        Dim sBackupPath As String
        Dim aCustomersWritten() As String
        Dim bCustomerWritten As Boolean
        Dim lCounter As Long
        Dim iTelepayFileCounter As Integer = 0
        Dim bFileInUse As Boolean = True 'Intialized to True because the test when write to TelePayFile is made on first level in these factoring-exports.

        Try

            lCounterTotal = 0

            For Each oBabelFile In oBabelFiles

                '-----------------------------------------------------
                'Telepay-filename consideration - start
                Do While True

                    ' Same numbered-name search as the invoice writer: a dot is required in
                    ' sFilenameOut, and the counter is shared by all BabelFiles of the call.
                    sTelepayFilename = sFilenameOut

                    sTelepayFilename = Left(sFilenameOut, InStr(sFilenameOut, ".", CompareMethod.Text) - 1)
                    iTelepayFileCounter = iTelepayFileCounter + 1
                    sTelepayFilename = sTelepayFilename & LTrim(Str(iTelepayFileCounter)) & Mid$(sFilenameOut, InStr(sFilenameOut, ".", CompareMethod.Text))

                    If oFs.FileExists(sTelepayFilename) Then
                        If iTelepayFileCounter > 500 Then
                            'Something has gone wrong
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop

                'Telepay-filename consideration - stopp
                '-----------------------------------------------------

                oFile = oFs.OpenTextFile(sTelepayFilename, Scripting.IOMode.ForAppending, True)
                ' True until the first customer line is written for this BabelFile, and reset for
                ' each file.
                bFileInUse = True 'New

                ' Same three-level selection as the invoice writer: format ID always, and client
                ' number only when bMultiFiles is set.
                bExportThisBabelFile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportThisBabelFile = True
                            Else
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bExportThisBabelFile = True
                                End If
                            End If
                        End If
                        If bExportThisBabelFile Then Exit For
                    Next oPayment
                    If bExportThisBabelFile Then Exit For
                Next oBatch

                If bExportThisBabelFile Then
                    For Each oBatch In oBabelFile.Batches

                        bExportThisBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportThisBatch = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportThisBatch = True
                                    End If
                                End If
                            End If
                            If bExportThisBatch Then Exit For
                        Next oPayment

                        If bExportThisBatch Then

                            For Each oPayment In oBatch.Payments

                                bExportThisPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportThisPayment = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportThisPayment = True
                                        End If
                                    End If
                                End If
                                ' OmitExport payments are skipped, so they neither write a line
                                ' nor count as an already written customer.
                                If bExportThisPayment And Not oPayment.OmitExport Then

                                    ' Check if oPayment.Invoices(1).CustomerNo is already written in kundefil.
                                    bCustomerWritten = False
                                    ' Linear search over the customer numbers written so far in
                                    ' this call. Under Option Compare Text, a number that differs
                                    ' only in letter case counts as already written.
                                    If Not Array_IsEmpty(aCustomersWritten) Then
                                        For lCounter = 0 To UBound(aCustomersWritten)
                                            If oPayment.Invoices(1).CustomerNo = aCustomersWritten(lCounter) Then
                                                bCustomerWritten = True
                                                Exit For
                                            End If
                                        Next lCounter
                                    End If

                                    ' Only a 710 payment that is not yet Exported and whose
                                    ' customer is new writes a line. If every 710 payment in a
                                    ' BabelFile belongs to customers already written, bFileInUse
                                    ' stays True and the output is deleted.
                                    If oPayment.PayCode = 710 And Not oPayment.Exported And Not bCustomerWritten Then
                                        bFileInUse = False
                                        lCounterTotal = lCounterTotal + 1
                                        'FIX: KUNDEFIL
                                        sLine = ""
                                        ' The line starts with the literal record type "K" and the
                                        ' literal "9409", followed by the fields in fixed widths.
                                        sLine = sLine & "K"
                                        'Rectype ServiceCode
                                        sLine = sLine & "9409"
                                        'Selger : 4
                                        If Len(oPayment.VB_ClientNo) = 4 Then
                                            ' Same seller rule as in the invoice file: 4
                                            ' characters whole, 7 characters give their last four,
                                            ' other lengths give characters 6 to 9.
                                            sLine = sLine & oPayment.VB_ClientNo
                                        ElseIf Len(oPayment.VB_ClientNo) = 7 Then
                                            sLine = sLine & Right$(oPayment.VB_ClientNo, 4) '0454
                                        Else
                                            sLine = sLine & Mid$(oPayment.VB_ClientNo, 6, 4)
                                        End If
                                        '(Kundens) "Kundenr": 17
                                        ' Kundennr kan reduseres til 9 tegn, men må da være 0-fylt.
                                        sLine = sLine & PadLeft(oPayment.Invoices(1).CustomerNo, 9, "0")
                                        'Skal dette være et OrgNr?
                                        'Skal eventuelt være 9 siffer+2 blanke til venstre, de 2 siste er MVA-nr
                                        sLine = sLine & PadLeft(oPayment.e_OrgNo, 11, "0")
                                        'Firmanavn : 28
                                        '20 + 15, må reduseres til 35
                                        sLine = sLine & PadRight(oPayment.E_Name, 35, " ")
                                        ' new 23.09.2003
                                        ' Filler for ny 35 feltet 1 libe til "adresselinje 1"
                                        sLine = sLine & Space(20)
                                        sLine = sLine & PadRight(oPayment.E_Adr1, 30, " ")
                                        '30 til adresselinje 1 og 6 tegn postnr.
                                        '"Addresselinje 1": 60
                                        sLine = sLine & PadLeft(oPayment.E_Zip, 4, "0")
                                        '"Postsekk/adresselinje 2": 64
                                        '"Poststed": 67
                                        sLine = sLine & PadRight(oPayment.E_City, 23, " ")
                                        'Logistikk : 90
                                        'Kreditors notat / kundenes "nummer" i leverandørsystem (Kundens ID hos leverandøren)
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")
                                        'Kundens Clientno hos factor hentes med KTOTYPE 78 og 79
                                        'Angitt clientno hos leverandøren
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 12, " ")

                                        If Not EmptyString(oPayment.E_Adr2) Then
                                            ' The 20-character field holds the second address
                                            ' line, or the country code when that line is empty.
                                            ' In that case the country code appears twice, since
                                            ' the next field repeats it in 2 characters.
                                            sLine = sLine & PadRight(oPayment.E_Adr2, 20, " ")
                                        Else
                                            sLine = sLine & PadRight(oPayment.E_CountryCode, 20, " ")
                                        End If

                                        '"Land": 173
                                        sLine = sLine & PadRight(oPayment.E_CountryCode, 2, " ")

                                        'All Kundenr sekser (feltet er også til bruk for økonomisk kredittgrense)
                                        'The approved credit limit

                                        'Kredittgrense : 175
                                        'Valutaid : 178
                                        If EmptyString(oPayment.I_CountryCode) Or oPayment.I_CountryCode = "000" Then
                                            ' A blank or "000" I_CountryCode leaves three spaces.
                                            ' Any other value goes into 3 characters with zeros
                                            ' padded on the left.
                                            sLine = sLine & Space(3)
                                        Else
                                            sLine = sLine & PadLeft(oPayment.I_CountryCode, 3, "0")
                                        End If

                                        ' new 23.09.2003
                                        'Customers account no.
                                        sLine = sLine & PadLeft(oPayment.E_Account, 11, " ")

                                        'FritKod : 189
                                        sLine = sLine & PadRight(oPayment.ExtraD3, 4, " ")
                                        ' new 23.09.2003
                                        'space : 194 - filler
                                        sLine = sLine & Space(35)

                                        ' 26.09.2002 changed some positions
                                        If Not sSpecial = "NEWPHONE" Then
                                            '"Invoice currency": 229
                                            sLine = sLine & oPayment.MON_InvoiceCurrency
                                        End If

                                        'Fill the textfile
                                        oFile.WriteLine(sLine)
                                        ' Marking Exported and recording the customer number right
                                        ' after the write means later payments for the same
                                        ' customer, in this BabelFile or a later one, take the
                                        ' already-written branch.
                                        oPayment.Exported = True
                                        ' 04.07.05 - Used to be just inside "If oPayment.PayCode = 710"
                                        'Set flag for handled clientno
                                        If Array_IsEmpty(aCustomersWritten) Then
                                            ' The array starts unallocated, so the first customer
                                            ' needs a plain ReDim. Each later one grows it by one
                                            ' slot with ReDim Preserve, keeping earlier numbers.
                                            ReDim aCustomersWritten(0)
                                            aCustomersWritten(0) = oPayment.Invoices(1).CustomerNo
                                        Else
                                            ReDim Preserve aCustomersWritten(UBound(aCustomersWritten) + 1)
                                            aCustomersWritten(UBound(aCustomersWritten)) = oPayment.Invoices(1).CustomerNo
                                        End If

                                    ElseIf oPayment.PayCode = 710 And bCustomerWritten Then
                                        ' The customer's line is already written.
                                        oPayment.Exported = True
                                    End If  ' If oPayment.PayCode = 710 And Not oPayment.Exported Then

                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If

                ' Closed before the delete-or-backup decision, so the lines are flushed and the
                ' handle released.
                oFile.Close()

                ' Empty output is deleted and its number handed back, exactly as in the invoice
                ' writer.
                If bFileInUse = True Then
                    If oFs.FileExists(sTelepayFilename) Then
                        oFs.DeleteFile(sTelepayFilename, True)
                    End If
                    ' return Telepay counter
                    iTelepayFileCounter = iTelepayFileCounter - 1
                Else

                    '04.07.05 - Moved backup here in order to not backup empty files
                    If oBabelFile.VB_Profile.FileSetups(iFormat_ID).BackupOut Then
                        ' Backup folder comes from the FileSetup for iFormat_ID, or from the
                        ' profile-wide BackupPath when that is blank. It runs only for outputs
                        ' that received lines.
                        sBackupPath = Trim$(oBabelFile.VB_Profile.FileSetups(iFormat_ID).BackupPath)
                        If EmptyString(sBackupPath) Then
                            sBackupPath = oBabelFile.VB_Profile.BackupPath
                        End If

                        If oFs.FileExists(sTelepayFilename) Then
                            ' Copy name is date YYYYMMDD, time hhmmss and the output file name
                            ' joined by underscores, overwriting any copy of the same name.
                            oFs.CopyFile(sTelepayFilename, sBackupPath & "\" & VB6.Format(Date.Today, "YYYYMMDD") & "_" & VB6.Format(Now(), "hhmmss") & "_" & oFs.GetFileName(sTelepayFilename), True)
                        End If
                    End If
                End If

            Next oBabelFile

        Catch ex As Exception

            ' The handle is closed before the error is wrapped with the last payment reached and
            ' the requested file name.
            If Not oFile Is Nothing Then
                oFile.Close()
            End If

            Throw New valdeNia.Payment.PaymentException("Function: WriteSGFinans_Kundefil" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only without an exception, whether or not any customer line was written.
        Return True

    End Function

End Module
