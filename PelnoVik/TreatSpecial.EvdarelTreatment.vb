' Splits payment files into fixed-width text files and passes matched payments to SwapRTV, in
' three passes over inputs named in the profile: SLP from Custom2, RTV or DnBNOR Telepay from
' Custom1, and Teller from Custom4. In the SLP pass, and in the RTV pass unless sSpecial is
' LANVORA, each found file is imported into a fresh BabelFiles. Each payment is then appended to a
' .TXT file under Custom3 as 79-column records 1, 2 per invoice, 8 and a closing 9-record, and the
' source file is handed to CreateBackup. The RTV and Teller passes, and every pass under LANVORA,
' then step through open match payments with SwapRTV and finish with one SwapRTV call on the
' caller's files. Afterwards the caller's payments are tagged, and each batch gets the client
' number whose account matches its first payment. Any error closes the open stream and is raised
' again.
Option Explicit On

Imports System.IO
Imports Scripting
Imports valdeNia
Imports vbLog
Imports LANGUAGE_COMMON_RESOURCE '04.02.2016 - For å få flerspråklig BB.TXT

Partial Module TreatSpecial

    ''' <summary>
    ''' Returns True when all three passes and the post-processing finish, because each pass sets
    ''' bReturnValue in both its found and not-found branches; failures go to ERR_TreatEvdarel
    ''' instead. oImportedBabelFiles is the caller's already-imported set, which is passed to
    ''' SwapRTV and then tagged and given client numbers in place.
    ''' </summary>
    Function TreatEvdarel(ByRef oImportedBabelFiles As valdeNia.BabelFiles, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef oRTVProfile As valdeNia.Profile, Optional ByRef sSpecial As String = "") As Boolean
        Dim sFileToSplit As String
        Dim oFSO As Scripting.FileSystemObject
        Dim aCustomFileNamesArray(,) As String
        Dim oReadFile As Scripting.TextStream
        Dim pos As Short
        Dim iNoOfFileTypes As Short
        Dim bReturnValue As Boolean
        Dim bFileFound As Boolean
        Dim ph As Short
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oTmpBabelFiles As valdeNia.BabelFiles
        Dim oTmpBabelFile As BabelFile
        Dim oTmpBatch As valdeNia.Batch
        Dim oTmpPayment As valdeNia.Payment
        Dim oTmpInvoice As valdeNia.Invoice
        Dim oTmpFreeText As valdeNia.Freetext
        Dim oBabelFileHandling As valdeNia.BabelFileHandling
        Dim sTmp As String
        Dim lCounter As Short
        Dim lCounter2 As Integer
        Dim bFirstRecord As Boolean
        Dim bResult As Boolean
        Dim lNoOpenFiles As Integer
        Dim sRTVFileName As String
        Dim sTellerPath As String
        Dim sTellerAccount As String
        Dim sCurrentAccount As String
        Dim sCurrentMATCH_ClientNo As String
        Dim bClientFound As Boolean
        Dim sSLPPath As String
        Dim bSet_ExtraD1 As Boolean
        Dim s1FileName As String
        Dim s1Path As String
        Dim s1Name As String
        Dim nPos As Short

        On Error GoTo ERR_TreatEvdarel

        ' Custom1 feeds pass 2, Custom2 pass 1, Custom3 is the prefix of every written .TXT file
        ' and Custom4 feeds pass 3; sSLPPath is joined to the file name with no separator, so it
        ' has to end with one.
        s1FileName = Trim(oRTVProfile.Custom1Value)
        s1Path = Trim(oRTVProfile.Custom2Value)
        sSLPPath = Trim(oRTVProfile.Custom3Value)
        sTellerPath = Trim(oRTVProfile.Custom4Value)

        ' pos 1 = SLP, pos 2 = RTV (DnBNOR Telepay when sSpecial is LANVORA), pos 3 = Teller.
        iNoOfFileTypes = 3 '1 = SLP, 2 = RTV, 3 = TELLER
        oFSO = New Scripting.FileSystemObject

        ' Each pass chooses its input path, the label used in logs and output names, the two
        ' values forwarded to SwapRTV and whether its file is split into .TXT records
        ' (bSet_ExtraD1).
        For pos = 1 To iNoOfFileTypes

            ' The SLP pass reaches the SwapRTV loop only when sSpecial is LANVORA, so its empty
            ' sRTVFileName and sTellerAccount matter only in that case.
            If pos = 1 Then
                sFileToSplit = s1Path
                s1Name = "SLP"
                sRTVFileName = ""
                sTellerAccount = ""
                bSet_ExtraD1 = True
            ElseIf pos = 2 Then
                sFileToSplit = s1FileName
                ' XokNET 14.04.2014
                If sSpecial = "LANVORA" Then
                    s1Name = "DnBNOR Telepay"
                    sRTVFileName = "REGNR"
                    sTellerAccount = "7974"
                    bSet_ExtraD1 = False
                Else
                    s1Name = "RTV"
                    sRTVFileName = "FREETEXT"
                    sTellerAccount = "REFUSJON FRA "
                    bSet_ExtraD1 = True
                End If

            Else
                ' The Teller pass is never split; its file only drives the SwapRTV loop.
                sFileToSplit = sTellerPath
                s1Name = "Teller"
                sRTVFileName = "E_ACCOUNT"
                sTellerAccount = "60010657043"
                bSet_ExtraD1 = False
            End If

            bFileFound = False
            ' A wildcard path is expanded by FindFiles into a two-dimensional array whose row 0
            ' holds the file names, the layout the split loop reads as aCustomFileNamesArray(0,
            ' lCounter).
            If InStr(1, sFileToSplit, "*", CompareMethod.Text) > 0 Then
                ReDim aCustomFileNamesArray(0, 0)
                aCustomFileNamesArray = FindFiles(sFileToSplit) ' search for file(s), could be others than payment-files !
                If Not Array_IsEmpty(aCustomFileNamesArray) Then
                    bFileFound = True
                End If
            Else
                ' Without a wildcard the array still gets the path when the file is missing, but
                ' bFileFound stays False, so the pass does nothing with it.
                If oFSO.FileExists(sFileToSplit) Then
                    bFileFound = True
                End If
                ReDim aCustomFileNamesArray(0, 0)
                aCustomFileNamesArray(0, 0) = sFileToSplit
            End If

            If bFileFound Then
                If bLog Then
                    oBabelLog.Heading = "PelnoVik Information: "
                    oBabelLog.AddLogEvent("Fil fra " & s1Name & " funnet, " & sFileToSplit, 8)
                End If
                ' Set here and in the not-found branch, so a pass with no input file never makes
                ' the function return False.
                bReturnValue = True '14.09.2016
                If bSet_ExtraD1 Then

                    'Remember to open and close the file for appending, after the NewLine (Append) set to True !!!!

                    For lCounter = 0 To UBound(aCustomFileNamesArray, 2)
                        ' A fresh BabelFiles and BabelFileHandling for each source file keep one
                        ' file's payments out of the next file's output and backup.
                        oBabelFileHandling = New BabelFileHandling
                        oBabelFiles = New valdeNia.BabelFiles
                        oTmpBabelFile = oBabelFiles.Add(CStr(1))
                        ' KN always imports as format 55. Otherwise pass 2 uses 1036 (33 for
                        ' LANVORA) and other passes use 55.
                        If sSpecial = "KN" Then
                            oTmpBabelFile.ImportFormat = CShort("55")
                        Else
                            If pos = 2 Then
                                ' ny 07.04.2014
                                If sSpecial = "LANVORA" Then
                                    oTmpBabelFile.ImportFormat = CShort("33")
                                Else
                                    oTmpBabelFile.ImportFormat = CShort("1036")
                                End If
                            Else
                                oTmpBabelFile.ImportFormat = CShort("55")
                            End If
                        End If
                        oTmpBabelFile.FilenameIn = aCustomFileNamesArray(0, lCounter)
                        oTmpBabelFile.REPORT_Print = BabelFiles.PrintType.NoPrint
                        oTmpBabelFile.REPORT_Screen = BabelFiles.PrintType.NoPrint
                        oTmpBabelFile.VB_FilenameInNo = 1
                        ' Special is left unset for LANVORA and KN imports.
                        If sSpecial = "LANVORA" Or sSpecial = "KN" Then
                            ' NEW 17.04.2015
                            ' do not set special when ZenmeTro Telepay-file (special = LANVORA)
                        Else
                            oTmpBabelFile.Special = "EVDAREL-" & s1Name
                        End If
                        ' Import fills the batches walked below; each payment becomes one
                        ' self-contained group of records.
                        ph = oTmpBabelFile.Import
                        For Each oTmpBatch In oTmpBabelFile.Batches
                            For Each oTmpPayment In oTmpBatch.Payments
                                ' lCounter2 counts this payment's invoice lines and is reset for
                                ' each payment, so the 8 and 9 records describe only the group
                                ' just written.
                                lCounter2 = 0
                                ' RTV output files are keyed by receiver account and payment date,
                                ' SLP files by SLP_ plus receiver name and date. Opening for
                                ' appending with create set to True puts payments that share a
                                ' name and date into the same file, each as its own 1-to-9 group.
                                If s1Name = "RTV" Then
                                    ' 04.02.2014 new filenameformat
                                    oReadFile = oFSO.OpenTextFile(sSLPPath & s1Name & oTmpPayment.E_Account & oTmpPayment.DATE_Payment & ".TXT", IOMode.ForAppending, True)

                                Else
                                    ' 04.02.2018 - ændra namnet til å vere Evdarel basert, ikkje filbasert.
                                    oReadFile = oFSO.OpenTextFile(sSLPPath & s1Name & "_" & oTmpPayment.E_Name & oTmpPayment.DATE_Payment & ".TXT", IOMode.ForAppending, True)
                                End If
                                ' Record 1 holds the type, the receiver account padded to 4,
                                ' constant 8801, two spaces, the date, three spaces and the
                                ' receiver name, then is right-padded to 79 columns.
                                sTmp = "1" ' Recordtype 1
                                sTmp = sTmp & PadRight(oTmpPayment.E_Account, 4, " ")
                                sTmp = sTmp & "8801" & "  "
                                ' Rearranges DATE_Payment from characters 7-8, 5-6 and 3-4; for
                                ' 20160914 this gives 140916.
                                sTmp = sTmp & Right$(oTmpPayment.DATE_Payment, 2) & Mid$(oTmpPayment.DATE_Payment, 5, 2) & Mid$(oTmpPayment.DATE_Payment, 3, 2) & "   "
                                sTmp = sTmp & oTmpPayment.E_Name
                                sTmp = PadRight(sTmp, 79, " ")
                                oReadFile.WriteLine((sTmp))

                                ' 04.02.2012 new structure. Line per invoice;
                                For Each oTmpInvoice In oTmpPayment.Invoices
                                    ' 27.01.2011 - only one of the three possible Freetexts should be used
                                    sTmp = "2" ' Recordtype 2
                                    sTmp = sTmp & PadRight(oTmpPayment.E_Account, 4, " ")
                                    sTmp = sTmp & "8801"
                                    ' Only the first freetext of each invoice is used (Exit For).
                                    ' An invoice with no freetexts gets neither the 11-character
                                    ' reference nor the 30-column text, so its amount starts
                                    ' earlier in the line.
                                    For Each oTmpFreeText In oTmpInvoice.Freetexts
                                        ' nPos is the position of the last colon in the text, or 0
                                        ' when there is none.
                                        nPos = InStrRev(oTmpFreeText.Text, ":")
                                        ' changed from 9 to 11 digits 11.11.2013
                                        sTmp = sTmp & Left(oTmpFreeText.Text, 11) ' changed from 9 to 11 digits 11.11.2013
                                        ' Payments with ImportFormat 902 get a blank 30-column
                                        ' text field instead of text cut from the freetext.
                                        If oTmpPayment.ImportFormat = 902 Then
                                            sTmp = sTmp & Space(30)
                                        Else
                                            ' Takes the text from position 13 up to, but not
                                            ' including, the last colon, padded to 30. For
                                            ' "12345678901 Name:xx" the colon is at 17, giving
                                            ' Mid(text, 13, 4) = "Name"; with no colon, or one at
                                            ' or before 13, Math.Max makes the length 0 and the
                                            ' field is all spaces.
                                            sTmp = sTmp & PadRight(Mid(oTmpFreeText.Text, 13, Math.Max(nPos - 13, 0)), 30, " ") '10.06.2014 changed 13 from 15
                                        End If
                                        Exit For
                                    Next oTmpFreeText
                                    ' The amount is zero-padded on the left to 9 digits and
                                    ' followed by six zeros; a MON_InvoiceAmount of 12500 gives
                                    ' 000012500000000.
                                    sTmp = sTmp & PadLeft(CStr(oTmpInvoice.MON_InvoiceAmount), 9, "0") & "000000"
                                    sTmp = PadRight(sTmp, 79, " ")
                                    oReadFile.WriteLine(sTmp)
                                    lCounter2 = lCounter2 + 1
                                Next oTmpInvoice
                                ' Record 8 closes the payment with the invoice-line count as 7
                                ' zero-padded digits after 11 spaces.
                                sTmp = "8" ' Recordtype 8
                                sTmp = sTmp & PadRight(oTmpPayment.E_Account, 4, " ")
                                sTmp = sTmp & "8801"
                                sTmp = sTmp & Space(11)
                                sTmp = sTmp & PadLeft(Trim(Str(lCounter2)), 7, "0")
                                sTmp = PadRight(sTmp, 79, " ")
                                oReadFile.WriteLine(sTmp)

                                ' The trailer count adds 3 for record 1, record 8 and this line,
                                ' so two invoices give 0000002 in record 8 and 0000005 here.
                                sTmp = "999998801" & Space(11)
                                sTmp = sTmp & PadLeft(Trim(Str(lCounter2 + 3)), 7, "0")
                                sTmp = PadRight(sTmp, 79, " ")
                                oReadFile.WriteLine(sTmp)
                                ' Closing after each payment writes the group out before a later
                                ' payment reopens the same file or another one.
                                oReadFile.Close()
                            Next oTmpPayment
                        Next oTmpBatch

                        ' Copy buckup file;
                        oBabelFileHandling.BackupPath = oRTVProfile.BackupPath
                        ' After splitting, the source file is passed to CreateBackup with the
                        ' profile's BackupPath and DeleteOriginalFile set.
                        oBabelFileHandling.SourceFile = aCustomFileNamesArray(0, lCounter)
                        oBabelFileHandling.DeleteOriginalFile = True
                        oBabelFileHandling.FilesetupID = 7
                        oBabelFileHandling.InOut = "I"
                        oBabelFileHandling.FilenameNo = CShort(7)
                        oBabelFileHandling.Client = ""
                        oBabelFileHandling.TheFilenameHasACounter = False
                        oBabelFileHandling.BankAccounting = "B"
                        ' 09.05.07
                        ' Kopierer BabelFile til BackupPath
                        bResult = oBabelFileHandling.CreateBackup


                        ' release objects
                        oReadFile = Nothing

                        ' Clearing these references drops this file's imported object graph before
                        ' the next file is imported.
                        If Not oTmpFreeText Is Nothing Then
                            oTmpFreeText = Nothing
                        End If
                        If Not oTmpInvoice Is Nothing Then
                            oTmpInvoice = Nothing
                        End If
                        If Not oTmpPayment Is Nothing Then
                            oTmpPayment = Nothing
                        End If
                        If Not oTmpBatch Is Nothing Then
                            oTmpBatch = Nothing
                        End If
                        If Not oTmpBabelFile Is Nothing Then
                            oTmpBabelFile = Nothing
                        End If
                        If Not oBabelFiles Is Nothing Then
                            oBabelFiles = Nothing
                        End If
                        If bLog Then
                            oBabelLog.Heading = "PelnoVik Information: "
                            oBabelLog.AddLogEvent("Filen " & aCustomFileNamesArray(0, lCounter) & " er splittet vellykket.", 8)
                        End If
                    Next lCounter
                End If

                'Then Pos 2, handle the RTV file !!!
                oTmpBabelFiles = New valdeNia.BabelFiles()
                oTmpBabelFiles.FilterType = "ALL"
                ' bFirstRecord selects MATCH_FirstPayment on the first iteration and
                ' MATCH_NextPayment afterwards; lCounter2 is reused here as the iteration counter.
                bFirstRecord = True
                lCounter2 = 0

                ' XokNET 07.04.2014
                If s1Name = "RTV" Or s1Name = "Teller" Or sSpecial = "LANVORA" Then

                    Do
                        lCounter2 = lCounter2 + 1
                        If bFirstRecord Then
                            bFirstRecord = False
                            ' On success the open-item count from this first call bounds the loop.
                            ' On failure the match error text is raised if items are still open,
                            ' and the loop simply ends if none are.
                            If oTmpBabelFiles.MATCH_FirstPayment(False, True, True) = True Then
                                oTmpBabelFiles.VB_Profile = oRTVProfile
                                lNoOpenFiles = oTmpBabelFiles.MATCH_NoOfOpenItems
                            Else
                                If oTmpBabelFiles.MATCH_NoOfOpenItems > 0 Then
                                    Err.Raise(1, "TreatEvdarelImportRTVFile", oTmpBabelFiles.MATCH_ErrorText)
                                Else
                                    Exit Do
                                End If
                            End If
                        Else
                            ' lCounter2 is increased before this test, so with 3 open items
                            ' iterations 1 to 3 run (the first payment plus two next ones) and
                            ' iteration 4 exits, giving three SwapRTV calls.
                            If lCounter2 <= lNoOpenFiles Then
                                If Not oTmpBabelFiles.MATCH_NextPayment(True, True, "") Then
                                    Err.Raise(1, "TreatEvdarelImportRTVFile", oTmpBabelFiles.MATCH_ErrorText)
                                End If
                            Else
                                Exit Do
                            End If
                        End If


                        ' SwapRTV gets each fetched match payment with True and an empty special.
                        ' After the loop it is called once more on the caller's
                        ' oImportedBabelFiles with False and sSpecial.
                        SwapRTV(oTmpBabelFiles, True, bLog, oBabelLog, oBabelFileHandling, sFileToSplit, sSLPPath, s1Name, oRTVProfile, sRTVFileName, sTellerAccount, "")

                    Loop
                    ' Then; Set ClientNo based on Payment.E_Account, save to original oBabelFiles
                    SwapRTV(oImportedBabelFiles, False, bLog, oBabelLog, oBabelFileHandling, sFileToSplit, sSLPPath, s1Name, oRTVProfile, sRTVFileName, sTellerAccount, sSpecial)

                End If
                If Not oTmpBabelFiles Is Nothing Then
                    oTmpBabelFiles = Nothing
                End If

            Else
                ' A pass whose input is missing skips import, split and SwapRTV entirely, yet
                ' still counts as success.
                bReturnValue = True '14.09.2016
            End If

        Next pos

        ' Payments already tagged RTV keep their tag. Others become BBS when the pay code is OCR
        ' and BB otherwise, and all their invoices get Extra1 = BC. This is skipped for LANVORA and
        ' KN.
        If sSpecial <> "LANVORA" And sSpecial <> "KN" Then
            ' This runs on the caller's files after all three passes, so the ExtraD1 values
            ' present after the SwapRTV calls decide which payments keep their RTV tag.
            For Each oBabelFile In oImportedBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.ExtraD1 <> "RTV" Then
                            If IsOCR(oPayment.PayCode) Then
                                oPayment.ExtraD1 = "BBS"
                            Else
                                oPayment.ExtraD1 = "BB"
                            End If
                            ' New IF 08.07.2016
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.Extra1 = "BC"
                            Next
                        End If
                    Next oPayment
                Next
            Next
        End If

        ' Find clientNO, based on account;
        sCurrentAccount = ""
        ' sCurrentAccount caches the last account looked up, so consecutive batches whose first
        ' payment has the same account reuse sCurrentMATCH_ClientNo without searching. KN still
        ' runs this lookup; only LANVORA skips it.
        sCurrentMATCH_ClientNo = ""
        bClientFound = False
        If sSpecial <> "LANVORA" Then
            For Each oBabelFile In oImportedBabelFiles
                For Each oBatch In oBabelFile.Batches
                    If oBatch.Payments.Count > 0 Then
                        ' Only the first payment's I_Account decides the client for the whole
                        ' batch; batches with no payments are left unchanged.
                        If sCurrentAccount <> oBatch.Payments.Item(1).I_Account Then
                            'New account
                            bClientFound = False
                            For Each oFilesetup In oImportedBabelFiles.VB_Profile.FileSetups
                                ' Only the file setup whose numeric FileSetup_ID equals the file's
                                ' VB_FileSetupID is searched, and accounts are compared with both
                                ' sides trimmed.
                                If Val(oFilesetup.FileSetup_ID) = oBabelFile.VB_FileSetupID Then
                                    For Each oClient In oFilesetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If Trim(oaccount.Account) = Trim(oBatch.Payments.Item(1).I_Account) Then
                                                sCurrentMATCH_ClientNo = oClient.ClientNo
                                                sCurrentAccount = Trim(oBatch.Payments.Item(1).I_Account)
                                                bClientFound = True
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bClientFound Then
                                            Exit For
                                        End If
                                    Next oClient
                                End If
                                If bClientFound Then
                                    Exit For
                                End If
                            Next oFilesetup
                            ' An unmatched account is still cached, but the Else below raises
                            ' 15701 with it, so processing stops at the first batch whose account
                            ' belongs to no client.
                            If Not bClientFound Then
                                sCurrentAccount = Trim(oBatch.Payments.Item(1).I_Account)
                            End If
                        End If
                        If bClientFound Then
                            For Each oPayment In oBatch.Payments
                                ' Every payment in the batch gets the same client number, found
                                ' from the first payment alone.
                                oPayment.VB_ClientNo = sCurrentMATCH_ClientNo
                            Next oPayment
                        Else
                            Err.Raise(15701, "TreatEvdarel", LRS(15701, sCurrentAccount))
                        End If
                    End If
                Next oBatch
            Next oBabelFile
        End If

        ' release objects
        If Not oReadFile Is Nothing Then
            oReadFile.Close()
            oReadFile = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        If Not oBabelFileHandling Is Nothing Then
            oBabelFileHandling = Nothing
        End If
        TreatEvdarel = bReturnValue
        On Error GoTo 0
        Exit Function

' The handler releases any text stream left open mid-split before raising again; records already
' appended stay in that .TXT file.
ERR_TreatEvdarel:
        'Close the outputfile
        If Not oReadFile Is Nothing Then
            oReadFile.Close()
            oReadFile = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        TreatEvdarel = False
        ' The error is raised again with "TreatEvdarel" as source, so callers get the exception
        ' rather than the False result.
        Err.Raise(Err.Number, "TreatEvdarel", Err.Description)

    End Function 'TreatEvdarel

End Module
