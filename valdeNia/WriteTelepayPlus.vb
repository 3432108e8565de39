' Writes the payments of a set of BabelFiles to a fixed-width text file of BETFOR records, each
' record an 800-character string that WriteLine splits into ten 80-character lines.
' WriteTelepayPlusFile picks the files and batches that hold a payment meeting this output's rules
' and opens each envelope with a BETFOR00. Per payment it writes BETFOR01/02/03 plus BETFOR04 for
' internationals, BETFOR21 plus BETFOR22 and BETFOR42 for mass payments, or BETFOR21 plus BETFOR36
' and BETFOR23 for domestic ones, then closes with a BETFOR99 and stores the last sequence number
' on the profile. Every record starts with ApplicationHeader, which reads module fields the main
' loop sets (sTransDate, bDomestic, bCurrentIsTKIO, bFileFromBank) and keeps its own running
' number, so these must be set before a record is built. The per-payment counters are reset by the
' BETFOR21 builders and checked by the detail builders, and no module field is cleared at the
' start of a call.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Module WriteTelepayPlus
    ''' <summary>
    ''' File system object and the shared text stream that WriteLine writes every record to.
    ''' WriteTelepayPlusFile creates both, opens the stream, and clears them in its Finally block,
    ''' so the builders only work while that call is running.
    ''' </summary>
    Private oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
    Private oFile As Scripting.TextStream

    ''' <summary>
    ''' WriteTelepayPlusFile uses this module-level copy rather than a local one, so the last record
    ''' built survives from one batch to the next. A BETFOR99 held back while bKeepBatch is set
    ''' stays here until it is written when the domestic/international kind changes or after the
    ''' last file. Each WriteBETFOR builder declares its own local sLine.
    ''' </summary>
    Dim sLine As String 'One complete line to write to file
    ''' <summary>
    ''' Fallback 11-character enterprise number that every record builder writes when sCompanyNo is
    ''' empty. The main loop sets it per batch from sCompanyNo or the batch's I_EnterpriseNo, and
    ''' WriteBETFOR00 overwrites it for the SOLVETRO_LONN special.
    ''' </summary>
    Dim sI_EnterpriseNo As String
    ''' <summary>
    ''' Four-character MMdd date that ApplicationHeader puts into each header. The main loop fills
    ''' it per batch from the last four characters of the batch production date, or from today's
    ''' date when the production date is the placeholder no-date value.
    ''' </summary>
    Dim sTransDate As String
    Dim bDomestic As Boolean
    ''' <summary>
    ''' Set per payment in the main loop. ApplicationHeader uses it to choose the O variant of the
    ''' transaction code, WriteBETFOR01 writes the payer account in its long field only while it is
    ''' false, and WriteBETFOR02 writes that account only while it is true.
    ''' </summary>
    Dim bCurrentIsTKIO As Boolean
    ''' <summary>
    ''' Holds the previous payment's bCurrentIsTKIO, so a change between payments closes the open
    ''' envelope with a BETFOR99. WriteBETFOR99 builds the trailer's transaction code from this flag
    ''' rather than from bCurrentIsTKIO.
    ''' </summary>
    Dim bLastWasTKIO As Boolean
    ''' <summary>
    ''' Copied from the selected BabelFile before any record is built. When a status code is empty,
    ''' ApplicationHeader uses 02 if this is set and 00 otherwise; the domestic builders also use it
    ''' to decide whether transferred amounts and serial numbers are written.
    ''' </summary>
    Dim bFileFromBank As Boolean
    ''' <summary>
    ''' Set only by the PerClient client lookup and never cleared, so it keeps its value across
    ''' batches and calls. WriteBETFOR01 writes the payment's I_Client only while this holds text.
    ''' </summary>
    Dim sClientNumber As String
    ''' <summary>
    ''' Input filename of the selected BabelFile, added to every error message the builders raise.
    ''' </summary>
    Dim sImportFilename As String
    ''' <summary>
    ''' Structured state of the current payment's invoice lines: -1 means no BETFOR23 yet (both
    ''' BETFOR21 builders reset it), 1 means the last line was structured and 0 free text.
    ''' WriteBETFOR23 raises error 35042 under RejectWrong if a later line differs, and the domestic
    ''' text loop treats any non-zero value as true.
    ''' </summary>
    Dim iStructuredPayment As Integer
    ''' <summary>
    ''' Detail records written since the last BETFOR21: the BETFOR21 builders reset it to 0, while
    ''' WriteBETFOR01, WriteBETFOR23 and WriteBETFOR22 each add one. Past 999 WriteBETFOR01 always
    ''' raises error 35043 and WriteBETFOR23 raises it under RejectWrong; past 9999 WriteBETFOR22
    ''' raises 35044 under RejectWrong.
    ''' </summary>
    Dim iNoOfBETFOR22_23 As Integer
    ''' <summary>
    ''' Free-text lines placed into BETFOR23 records since the last BETFOR21; above 25,
    ''' WriteBETFOR23 raises error 35045 when the file setup has RejectWrong.
    ''' </summary>
    Dim iNoOfTextLinesInBETFOR23 As Integer
    ''' <summary>
    ''' Running number in the six-digit field of each application header. A header built with
    ''' bFirstLine resets it to 1, every other header adds one, and a call with status -1 takes one
    ''' off without building a header.
    ''' </summary>
    Dim nHeaderSeqNo As Double

    Public Function WriteTelepayPlusFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal iFilenameInNo As Integer, ByVal sCompanyNo As String, ByVal sBranch As String, ByVal sVersion As String, ByVal SurroundWith0099 As Boolean, ByVal bUnix As Boolean, ByVal nSequenceNumberStart As Double, ByVal nSequenceNumberEnd As Double, ByVal sClientNo As String, ByVal sSpecial As String, ByVal eBank As BabelFiles.Bank, ByVal iFiletype As BabelFiles.FileType, ByVal bExportInternationalsOnly As Boolean) As Boolean

        Dim sOwnRefInPayment As String
        Dim bReturnValue As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch = Nothing
        Dim oPayment As Payment = Nothing
        Dim oClient As valdeNia.Client
        Dim oAccount As valdeNia.Account
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As Freetext
        Dim oPaymentMass As Payment
        Dim oInvoiceMass As Invoice

        Dim bExportoBabel As Boolean
        Dim bExportoBatch As Boolean
        Dim bNewBatch As Boolean
        Dim bKeepBatch As Boolean
        Dim bFirstRecord As Boolean
        Dim bChangeSEQNO As Boolean
        Dim bLastWasNOK As Boolean
        Dim bWriteAllInvoices As Boolean
        Dim bDetails_01_02_03_Written As Boolean
        Dim bLocalExportInternationals As Boolean
        Dim bLastWasNO As Boolean
        Dim bClientFound As Boolean
        Dim bContinue As Boolean
        Dim bMassPaymentFound As Boolean

        Dim nNoOfBETFOR As Double
        Dim iSeqNoToBeUsed As Double
        Dim iFilenameOutIndex As Double
        Dim nNoOfPaymentsInBatch As Double
        Dim iInvoiceCounter As Double
        Dim nNoOfDetailRecs As Double = 0
        Dim nTransferredAmount As Double
        Dim lCounter As Long
        Dim iPaymentsToCurrentAccount As Integer
        Dim iMaxNumberOfBBRecs As Integer
        Dim iCount As Integer
        Dim iFreeTextIndex As Integer
        Dim sLastAccount As String
        Dim sLastPayment_ID As String
        Dim sLastI_Account As String
        Dim sLastDATE_Payment As String
        Dim sString As String

        Try

            ' The stream is opened for appending and is created if it does not exist, so new
            ' records follow anything the file already holds; the Finally block closes it even
            ' when a builder raises.
            oFs = New Scripting.FileSystemObject
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            bExportoBabel = False
            bNewBatch = True
            bKeepBatch = False
            bFirstRecord = True
            ' iSeqNoToBeUsed keeps this value unless a sequence rule below replaces it. Every
            ' WriteLine call then advances it by one and wraps it from 9999 to 0, so each written
            ' record carries the next number.
            iSeqNoToBeUsed = 1

            ' First pass per BabelFile: only files whose VB_FilenameInNo equals iFilenameInNo are
            ' looked at. The nested loops stop at the first payment that qualifies, so a file is
            ' known to have output before anything is written for it.
            For Each oBabelFile In oBabelFiles
                If oBabelFile.VB_FilenameInNo = iFilenameInNo Then
                    bExportoBabel = False
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bExportInternationalsOnly And oPayment.PayType <> "I" Or (Not bExportInternationalsOnly And oPayment.PayType = "I") Then
                                    bExportoBabel = False
                                Else
                                    ' Payments whose payer country code is NO are skipped unless
                                    ' IsIPBAustralia or IsIPBSingapore accepts them.
                                    If oPayment.I_CountryCode = "NO" And Not IsIPBAustralia(oPayment) And Not IsIPBSingapore(oPayment) Then
                                        bExportoBabel = False
                                    Else
                                        If Not bMultiFiles Then
                                            'Used with one filesetup for all clients
                                            bExportoBabel = True
                                        Else
                                            'Used with filesetups for each client
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                ' With one file setup per client, the own reference
                                                ' to match is the text after the first &? in
                                                ' REF_Own. Example: ABC&?X1 has length 7 and &? at
                                                ' position 4, so Right takes 7 - 4 - 1 = 2
                                                ' characters, X1. Without &? the part is empty, so
                                                ' only an empty sOwnRef matches.
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sOwnRefInPayment = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnRefInPayment = vbNullString
                                                End If
                                                If sOwnRefInPayment = sOwnRef Then
                                                    bExportoBabel = True
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' This is checked after the other rules, so SOLVETRO_LONN
                                    ' payments of voucher type OCB with I_CountryCode SG are never
                                    ' selected here.
                                    If sSpecial = "SOLVETRO_LONN" And oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                        bExportoBabel = False
                                    End If
                                End If
                            End If
                            If bExportoBabel Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oBatch
                    ' Captured before any record of this file is built, because ApplicationHeader
                    ' reads bFileFromBank and the error messages read sImportFilename.
                    If bExportoBabel Then
                        bFileFromBank = oBabelFile.FileFromBank
                        sImportFilename = oBabelFile.FilenameIn
                        'Each batch must be checked against the accountnumber, - for a multifile it might only be one!
                        For Each oBatch In oBabelFile.Batches
                            ' Second pass per batch repeats the same selection rules.
                            ' iPaymentsToCurrentAccount ends as the Index of the first qualifying
                            ' payment, or 1 when none qualifies, and that payment drives the
                            ' account, domestic and TKIO decisions for the whole batch.
                            bExportoBatch = False
                            iPaymentsToCurrentAccount = 1
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bExportInternationalsOnly And oPayment.PayType <> "I" Or (Not bExportInternationalsOnly And oPayment.PayType = "I") Then
                                        bExportoBatch = False
                                    Else
                                        If oPayment.I_CountryCode = "NO" And Not IsIPBAustralia(oPayment) And Not IsIPBSingapore(oPayment) Then
                                            bExportoBatch = False
                                        Else
                                            If bMultiFiles = False Then
                                                'Used with one filesetup for all clients
                                                bExportoBatch = True
                                                iPaymentsToCurrentAccount = oPayment.Index
                                            Else
                                                'Used with filesetups for each client
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                        sOwnRefInPayment = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                    Else
                                                        sOwnRefInPayment = vbNullString
                                                    End If
                                                    If sOwnRefInPayment = sOwnRef Then
                                                        bExportoBatch = True
                                                        iPaymentsToCurrentAccount = oPayment.Index
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If sSpecial = "SOLVETRO_LONN" And oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                            bExportoBatch = False
                                        End If
                                    End If
                                End If
                                If bExportoBatch Then
                                    Exit For
                                End If
                            Next oPayment

                            If bExportoBatch Then

                                ' bDetails_01_02_03_Written is true unless the batch's file setup
                                ' comes from an accounting system and has ReturnMass off. When it
                                ' is false, mass payments (M and S) get no BETFOR21 or BETFOR22
                                ' lines, and the batch-opening and batch-closing rules take their
                                ' mass-without-details branches.
                                If oBatch.VB_ProfileInUse Then
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        bDetails_01_02_03_Written = oBatch.VB_Profile.FileSetups(iFormat_ID).ReturnMass
                                    Else
                                        bDetails_01_02_03_Written = True
                                    End If
                                Else
                                    bDetails_01_02_03_Written = True
                                End If

                                ' oPayment is the qualifying payment the search loop stopped on.
                                ' Outside the mass-without-details case, a new envelope opens for
                                ' the first record of the call or whenever the file setup has
                                ' KeepBatch; otherwise later batches continue inside the envelope
                                ' already open.
                                If Not (Not bDetails_01_02_03_Written And (oPayment.PayType = "M" Or oPayment.PayType = "S")) Then
                                    If oBatch.VB_ProfileInUse Then
                                        If bFirstRecord Or oBatch.VB_Profile.FileSetups(iFormat_ID).KeepBatch Then
                                            bNewBatch = True
                                        Else
                                            bNewBatch = False
                                        End If
                                    Else
                                        If bFirstRecord Then
                                            bNewBatch = True
                                        Else
                                            bNewBatch = False
                                        End If
                                    End If
                                Else
                                    If bFirstRecord Then
                                        bNewBatch = True
                                    Else
                                        bNewBatch = False
                                    End If
                                End If

                                ' For the SOLVETRO_LONN special the branch written in BETFOR00
                                ' comes from the file setup's Division. sBranch is a ByVal copy,
                                ' so the new value holds for the rest of this call only.
                                If sSpecial = "SOLVETRO_LONN" Then
                                    'Force changes in seq.no. based on branch
                                    sBranch = oBatch.VB_Profile.FileSetups(iFormat_ID).Division
                                End If

                                ' Picks the start number for this batch. An accounting-system
                                ' setup keeps the running number and only flags a header-counter
                                ' restart; otherwise the file setup's SeqnoType chooses a rule.
                                ' Without a profile, numbering starts at nSequenceNumberStart + 1.
                                If oBatch.VB_ProfileInUse Then
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        bChangeSEQNO = True
                                    Else
                                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType

                                            Case valdeNia.BabelFiles.SeqnoType.FromImportfile
                                                ' A SequenceNoStart of -1 leaves the current running
                                                ' number in place. Otherwise the batch's own start
                                                ' is used, taken one lower while a BETFOR99 is being
                                                ' held back from the previous batch.
                                                If oBatch.SequenceNoStart = -1 Then
                                                Else
                                                    iSeqNoToBeUsed = oBatch.SequenceNoStart
                                                    If bKeepBatch Then
                                                        iSeqNoToBeUsed = iSeqNoToBeUsed - 1
                                                    End If
                                                End If

                                            Case valdeNia.BabelFiles.SeqnoType.PerFilesetup
                                                ' Only the first envelope of the call reads the
                                                ' stored SeqNoTotal; later batches continue from the
                                                ' running number. Example: a stored total of 9999
                                                ' gives 10000, which wraps to 0.
                                                If bNewBatch Then
                                                    If bFirstRecord Then
                                                        iSeqNoToBeUsed = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal + 1
                                                        If iSeqNoToBeUsed > 9999 Then
                                                            iSeqNoToBeUsed = 0
                                                        End If
                                                    End If
                                                End If

                                            Case valdeNia.BabelFiles.SeqnoType.PerClient
                                                ' each client with own seqno sequence
                                                ' Find the matching client
                                                bClientFound = False
                                                ' The client is the one with an account whose
                                                ' Account equals the payer account of the selected
                                                ' payment. Without a match, the sequence number,
                                                ' client index and sClientNumber keep their earlier
                                                ' values.
                                                For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                                    For Each oAccount In oClient.Accounts
                                                        ' The client is found by comparing each client
                                                        ' account with the payer account of the payment
                                                        ' chosen in the search pass. Its SeqNoTotal + 1
                                                        ' starts numbering, and its Index is kept in
                                                        ' iFilenameOutIndex so the end of the batch stores
                                                        ' the last number back on that same client.
                                                        If oAccount.Account = oBatch.Payments.Item(iPaymentsToCurrentAccount).I_Account Then
                                                            iSeqNoToBeUsed = oClient.SeqNoTotal + 1
                                                            If iSeqNoToBeUsed > 9999 Then
                                                                iSeqNoToBeUsed = 0
                                                            End If
                                                            iFilenameOutIndex = oClient.Index
                                                            sClientNumber = oClient.ClientNo ' This one is used in BETFOR01 and BETFOR00
                                                            bClientFound = True
                                                            Exit For
                                                        End If
                                                    Next oAccount
                                                    If bClientFound Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                        End Select
                                    End If
                                Else
                                    ' Without a profile, numbering starts one above
                                    ' nSequenceNumberStart, and 9999 wraps to 0.
                                    iSeqNoToBeUsed = nSequenceNumberStart + 1
                                    If iSeqNoToBeUsed > 9999 Then
                                        iSeqNoToBeUsed = 0
                                    End If
                                    bChangeSEQNO = True
                                End If

                                'Find domestic or international!
                                If oBatch.Payments.Count = 0 Then
                                    ' An empty batch counts as domestic; otherwise the chosen
                                    ' payment's BANK_I_Domestic decides. A payment that is not
                                    ' domestic by that flag is still treated as domestic when the
                                    ' qualifying payment is of type S.
                                    bDomestic = True
                                ElseIf oBatch.Payments.Item(iPaymentsToCurrentAccount).BANK_I_Domestic Then
                                    bDomestic = True
                                Else
                                    If oPayment.PayType = "S" Then
                                        'SEPA payments will always be marked as domestic
                                        bDomestic = True
                                    Else
                                        bDomestic = False
                                    End If
                                End If

                                If Left(oBatch.Payments.Item(iPaymentsToCurrentAccount).BANK_I_SWIFTCode, 3) <> "ZENMETRO" Then
                                    bCurrentIsTKIO = True
                                Else
                                    bCurrentIsTKIO = False
                                End If
                                ' bLastWasNOK holds the previous batch's kind. When it differs
                                ' from this batch, a BETFOR99 held back from the previous batch is
                                ' written now and its BETFOR count restarts. Outside the
                                ' mass-without-details case a new envelope is also forced, so a
                                ' change of kind starts a fresh BETFOR00.
                                If bLastWasNOK <> bDomestic Then
                                    If bKeepBatch Then
                                        bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                        nNoOfBETFOR = 0
                                    End If
                                    If Not (Not bDetails_01_02_03_Written And (oPayment.PayType = "M" Or oPayment.PayType = "S")) Then
                                        bNewBatch = True
                                        bKeepBatch = False
                                    Else
                                        bKeepBatch = False
                                    End If
                                End If

                                If oBatch.Payments.Count = 0 Then
                                    bLastWasNOK = True
                                ElseIf oBatch.Payments.Item(iPaymentsToCurrentAccount).PayType = "I" Then
                                    bLastWasNOK = False
                                Else
                                    bLastWasNOK = True
                                End If
                                ' sTransDate must be set before the BETFOR00 below is built, since
                                ' ApplicationHeader copies it into the header.
                                If oBatch.DATE_Production <> "19900101" Then
                                    sTransDate = Right(oBatch.DATE_Production, 4)
                                Else
                                    sTransDate = Format(Now, "MMdd")
                                End If
                                bWriteAllInvoices = True
                                ' For a new envelope this decides whether BETFOR00 restarts the
                                ' header counter. With PerFilesetup or accounting-system setups
                                ' only the first envelope of the call does, with other sequence
                                ' types every new envelope does, and without a profile only the
                                ' first one does.
                                If bNewBatch Then
                                    nNoOfBETFOR = 0
                                    'Find the correct seqnotouse
                                    If oBatch.VB_ProfileInUse Then
                                        If oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType = valdeNia.BabelFiles.SeqnoType.PerFilesetup Or oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                            If bFirstRecord Then
                                                bChangeSEQNO = True
                                            Else
                                                bChangeSEQNO = False
                                            End If
                                        Else
                                            bChangeSEQNO = True
                                        End If
                                    Else
                                        If bFirstRecord Then
                                            bChangeSEQNO = True
                                        Else
                                            bChangeSEQNO = False
                                        End If
                                    End If
                                End If
                                ' Set before any record of the batch is built, because every
                                ' builder falls back to sI_EnterpriseNo when sCompanyNo is empty.
                                ' Example: company number 12345 becomes 00000012345.
                                If Len(sCompanyNo) <> 0 Then
                                    sI_EnterpriseNo = PadLeft(sCompanyNo, 11, "0")
                                Else
                                    sI_EnterpriseNo = PadLeft(oBatch.I_EnterpriseNo, 11, "0")
                                End If
                                ' Clearing bFirstRecord after the first BETFOR00 moves the batch
                                ' and sequence rules above to their continuing branches for all
                                ' later batches of this call. sLastAccount starts as the chosen
                                ' payment's account, so SurroundWith0099 only splits when a later
                                ' payment's account differs.
                                If bNewBatch Then
                                    nNoOfBETFOR = 0
                                    'Write a BETFOR00
                                    sLine = WriteBETFOR00(oBatch, bChangeSEQNO, iSeqNoToBeUsed, sBranch, sCompanyNo, sSpecial, "")
                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                    bFirstRecord = False
                                    bWriteAllInvoices = True
                                    sLastAccount = oBatch.Payments.Item(iPaymentsToCurrentAccount).I_Account
                                End If
                                ' lCounter is the position of the next payment the mass-payment
                                ' sum loop will read. It starts at 1 for each batch and only moves
                                ' forward, so a payment's amount is added to one total at most.
                                nNoOfPaymentsInBatch = 0
                                iInvoiceCounter = 0
                                lCounter = 1
                                For Each oPayment In oBatch.Payments
                                    ' The cap limits how many detail records one payment record
                                    ' may carry. Once iCount reaches it, iCount goes back to 0,
                                    ' and the next invoice of the same payment first writes a
                                    ' fresh BETFOR01/02/03 or BETFOR21 set.
                                    iMaxNumberOfBBRecs = CalculateMaxNoOfInvoices(oPayment)

                                    ' With SurroundWith0099, a change of payer account closes the
                                    ' envelope with BETFOR99 and opens a new BETFOR00 carrying the
                                    ' payment's client number. This only happens when more than
                                    ' the BETFOR00 itself has been written; the new BETFOR00 uses
                                    ' the bChangeSEQNO decided above.
                                    If SurroundWith0099 Then
                                        If oPayment.I_Account <> sLastAccount Then
                                            'Write 9900
                                            If nNoOfBETFOR > 1 Then
                                                sLine = WriteBETFOR99(oBatch, nNoOfBETFOR, iSeqNoToBeUsed, sCompanyNo, sVersion)
                                                bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                nNoOfBETFOR = 0
                                                sLine = WriteBETFOR00(oBatch, bChangeSEQNO, iSeqNoToBeUsed, sBranch, sCompanyNo, sSpecial, oPayment.VB_ClientNo)
                                                bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                            End If
                                            sLastAccount = oPayment.I_Account
                                        End If
                                    End If

                                    If Left(oPayment.BANK_I_SWIFTCode, 3) <> "ZENMETRO" Then
                                        bCurrentIsTKIO = True
                                    Else
                                        bCurrentIsTKIO = False
                                    End If
                                    If sSpecial = "SOLVETRO_LONN" Then
                                        If oPayment.VoucherType = "OCB" Then
                                            If oPayment.I_CountryCode = "SG" Then
                                                'Do not change file because of change from TKIO/TKRO
                                                bCurrentIsTKIO = False
                                            End If
                                        End If
                                    End If
                                    If sSpecial = "SOLVETRO_LONN" Then
                                        If oPayment.I_CountryCode = "US" Then
                                            'Do not change file because of change from TKIO/TKRO
                                            bCurrentIsTKIO = False
                                        End If
                                    End If
                                    ' A change between TKIO and non-TKIO payments closes the open
                                    ' envelope with a BETFOR99 if it holds more than its BETFOR00.
                                    ' bLastWasTKIO still holds the previous payment's flag at this
                                    ' point, so the trailer's transaction code matches the records
                                    ' it closes.
                                    If bCurrentIsTKIO <> bLastWasTKIO Then
                                        If nNoOfBETFOR > 1 Then
                                            sLine = WriteBETFOR99(oBatch, nNoOfBETFOR, iSeqNoToBeUsed, sCompanyNo, sVersion)
                                            bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                            nNoOfBETFOR = 0
                                            bNewBatch = True
                                            bWriteAllInvoices = True
                                        End If
                                    End If
                                    bLastWasTKIO = bCurrentIsTKIO
                                    ' bLocalExportInternationals decides whether this payment is
                                    ' written. bLastWasNO is reset for every payment and set only
                                    ' for mass payments, so the value left by the batch's last
                                    ' payment chooses how the batch is closed.
                                    bLocalExportInternationals = False
                                    bLastWasNO = False
                                    ' Third use of the selection rules, now per payment and
                                    ' limited to payments not yet marked Exported, so a payment
                                    ' written earlier is not picked again here.
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False Then

                                        If bExportInternationalsOnly And oPayment.PayType <> "I" Or (Not bExportInternationalsOnly And oPayment.PayType = "I") Then
                                            bLocalExportInternationals = False
                                        ElseIf oPayment.I_CountryCode = "NO" And Not IsIPBAustralia(oPayment) And Not IsIPBSingapore(oPayment) Then
                                            bLocalExportInternationals = False
                                        Else
                                            If bMultiFiles = False Then
                                                'Used with one filesetup for all clients
                                                bLocalExportInternationals = True
                                            Else
                                                'Used with filesetups for each client
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                        sOwnRefInPayment = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                    Else
                                                        sOwnRefInPayment = vbNullString
                                                    End If
                                                    If sOwnRefInPayment = sOwnRef Then
                                                        bLocalExportInternationals = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' SOLVETRO_LONN payments with voucher type OCB and country
                                        ' SG, and any with country US, are left out here.
                                        ' bCurrentIsTKIO is put back to the previous payment's
                                        ' value so they do not count as a change of TKIO kind.
                                        If sSpecial = "SOLVETRO_LONN" Then
                                            If oPayment.VoucherType = "OCB" Then
                                                If oPayment.I_CountryCode = "SG" Then
                                                    'Do not change file because of change from TKIO/TKRO
                                                    bLocalExportInternationals = False
                                                    bCurrentIsTKIO = bLastWasTKIO
                                                End If
                                            End If
                                        End If
                                        If sSpecial = "SOLVETRO_LONN" Then
                                            If oPayment.I_CountryCode = "US" Then
                                                'Do not change file because of change from TKIO/TKRO
                                                bLocalExportInternationals = False
                                                bCurrentIsTKIO = bLastWasTKIO
                                            End If
                                        End If

                                    End If

                                    If bLocalExportInternationals Then
                                        nNoOfPaymentsInBatch = nNoOfPaymentsInBatch + 1
                                        ' iCount counts the detail records written under the
                                        ' current payment record. A value of 0 at an invoice means
                                        ' the payment records must be written first.
                                        iCount = 0

                                        For Each oInvoice In oPayment.Invoices
                                            If iCount = 0 Then
                                                If oPayment.PayType = "I" Or Not oPayment.BANK_I_Domestic Then
                                                    ' ------------------------ International payments ------------------------------
                                                    sLine = WriteBETFOR01(oBatch, oPayment, iSeqNoToBeUsed, sCompanyNo, iFormat_ID, sSpecial)
                                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                    sLine = WriteBETFOR02(oPayment, iSeqNoToBeUsed, sCompanyNo)
                                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                    sLine = WriteBETFOR03(oPayment, iSeqNoToBeUsed, sCompanyNo)
                                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                    oPayment.Exported = True
                                                    bWriteAllInvoices = True
                                                ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then
                                                    ' ------------------------ Mass payments ------------------------------
                                                    If oPayment.Payment_ID <> sLastPayment_ID Then
                                                        bWriteAllInvoices = True
                                                    End If
                                                    If oPayment.I_Account <> sLastI_Account Then
                                                        bWriteAllInvoices = True
                                                        sLastI_Account = oPayment.I_Account
                                                    End If
                                                    If oPayment.DATE_Payment <> sLastDATE_Payment Then
                                                        bWriteAllInvoices = True
                                                        sLastDATE_Payment = oPayment.DATE_Payment
                                                    End If
                                                    If bWriteAllInvoices Then
                                                        If bDetails_01_02_03_Written Then
                                                            'Find the total amount of the payments belonging to this mass payment
                                                            nTransferredAmount = 0
                                                            sLastPayment_ID = oPayment.Payment_ID
                                                            bContinue = True
                                                            iInvoiceCounter = 0
                                                            ' Sums the invoice amounts of the run of payments
                                                            ' from lCounter on that match this format, are of
                                                            ' type M or S, debit sI_Account and share this
                                                            ' Payment_ID; only those whose REF_Own suffix after
                                                            ' &? equals sOwnRef count. The first payment failing
                                                            ' format, type, account or id ends the run without
                                                            ' being consumed; one failing only the reference is
                                                            ' skipped. Example: matching payments of 100, 250
                                                            ' and 50 give 400.
                                                            Do While bContinue
                                                                bMassPaymentFound = False
                                                                If Not (lCounter > oBatch.Payments.Count) Then
                                                                    oPaymentMass = oBatch.Payments.Item(lCounter)
                                                                    If oPaymentMass.VB_FilenameOut_ID = iFormat_ID And (oPaymentMass.PayType = "S" Or oPaymentMass.PayType = "M") Then
                                                                        If oPaymentMass.I_Account = sI_Account Then
                                                                            If oPaymentMass.Payment_ID = sLastPayment_ID Then
                                                                                If InStr(oPaymentMass.REF_Own, "&?") <> 0 Then
                                                                                    sOwnRefInPayment = Right(oPaymentMass.REF_Own, Len(oPaymentMass.REF_Own) - InStr(oPaymentMass.REF_Own, "&?") - 1)
                                                                                Else
                                                                                    sOwnRefInPayment = vbNullString
                                                                                End If
                                                                                If sOwnRefInPayment = sOwnRef Then
                                                                                    bMassPaymentFound = True
                                                                                End If
                                                                            Else
                                                                                Exit Do
                                                                            End If
                                                                        Else
                                                                            Exit Do
                                                                        End If
                                                                    Else
                                                                        Exit Do
                                                                    End If
                                                                    If bMassPaymentFound Then
                                                                        For Each oInvoiceMass In oPaymentMass.Invoices
                                                                            nTransferredAmount = nTransferredAmount + oInvoiceMass.MON_TransferredAmount
                                                                        Next oInvoiceMass
                                                                    End If
                                                                    lCounter = lCounter + 1
                                                                Else
                                                                    Exit Do
                                                                End If
                                                            Loop
                                                            ' WriteBETFOR21Mass resets the per-payment counters,
                                                            ' so it must be built before the group's BETFOR22
                                                            ' lines. It writes nTransferredAmount only for
                                                            ' status 02, and nNoOfDetailRecs restarts for the
                                                            ' new group.
                                                            sLine = WriteBETFOR21Mass(oPayment, iSeqNoToBeUsed, sCompanyNo, nTransferredAmount, iFormat_ID)
                                                            nNoOfDetailRecs = 0
                                                            bWriteAllInvoices = False
                                                            bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                            If sSpecial = "SOLVETRO_LONN" And oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                                                oPayment.Exported = False
                                                            Else
                                                                oPayment.Exported = True
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' ------------------------ Domestic invoice payments ------------------------------
                                                    sLine = WriteBETFOR21Invoice(oBatch, oPayment, iSeqNoToBeUsed, sCompanyNo, iFormat_ID, sSpecial)
                                                    ' Domestic payments get BETFOR21 followed by
                                                    ' BETFOR36 and are marked Exported as soon as both
                                                    ' are written, before their invoice lines. Building
                                                    ' BETFOR21 also resets the structured and counter
                                                    ' state that the BETFOR23 lines rely on.
                                                    nNoOfDetailRecs = 0
                                                    bWriteAllInvoices = True
                                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                    sLine = WriteBETFOR36(oPayment, iSeqNoToBeUsed, sCompanyNo)
                                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                    oPayment.Exported = True
                                                End If
                                            End If

                                            ' Own-account transfers of type D to a Norwegian
                                            ' account get no invoice lines. For every other
                                            ' payment, iInvoiceCounter numbers the invoices
                                            ' written since the batch started, or since the last
                                            ' mass BETFOR21, and the builders use it as the serial
                                            ' number.
                                            If Not (oPayment.ToOwnAccount And oPayment.PayType = "D" And oPayment.BANK_AccountCountryCode = "NO") Then
                                                iInvoiceCounter = iInvoiceCounter + 1
                                                If oPayment.PayType = "I" Then
                                                    iFreeTextIndex = 0
                                                    ' The free texts are trimmed, joined and cut into
                                                    ' 35-character pieces, one BETFOR04 per piece, with
                                                    ' iFreeTextIndex counting them; only piece 1 carries
                                                    ' the invoice amount. Example: 80 characters give
                                                    ' pieces of 35, 35 and 10, so three BETFOR04
                                                    ' records. An invoice without free text still gets
                                                    ' one BETFOR04 with empty text.
                                                    If oInvoice.Freetexts.Count > 0 Then
                                                        sString = ""
                                                        For Each oFreeText In oInvoice.Freetexts
                                                            sString = sString & Trim(oFreeText.Text)
                                                        Next oFreeText
                                                        Do
                                                            iFreeTextIndex = iFreeTextIndex + 1
                                                            sLine = WriteBETFOR04(oPayment, oInvoice, iInvoiceCounter, iSeqNoToBeUsed, sCompanyNo, Left(sString, 35), iFreeTextIndex)
                                                            iCount = iCount + 1
                                                            bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                            nNoOfDetailRecs = nNoOfDetailRecs + 1
                                                            sString = Mid(sString, 36)
                                                            If EmptyString(sString) Then
                                                                Exit Do
                                                            End If
                                                        Loop
                                                    Else
                                                        iFreeTextIndex = iFreeTextIndex + 1
                                                        sLine = WriteBETFOR04(oPayment, oInvoice, iInvoiceCounter, iSeqNoToBeUsed, sCompanyNo, vbNullString, iFreeTextIndex)
                                                        iCount = iCount + 1
                                                        bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                        nNoOfDetailRecs = nNoOfDetailRecs + 1
                                                    End If
                                                ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then
                                                    ' BETFOR22 lines are written only when the mass
                                                    ' details are. For payment dates after the cutoff
                                                    ' compared here, a BETFOR42 follows when the
                                                    ' beneficiary name is longer than 30 characters, or,
                                                    ' for type M, when the ultimate beneficiary name is
                                                    ' longer than 35. The comparison is on the yyyyMMdd
                                                    ' text.
                                                    If bDetails_01_02_03_Written Then
                                                        sLine = WriteBETFOR22(oPayment, oInvoice, iInvoiceCounter, iSeqNoToBeUsed, sCompanyNo, iFormat_ID)
                                                        iCount = iCount + 1
                                                        bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                        If oPayment.DATE_Payment > "20151201" Then
                                                            If oPayment.PayType = "M" Then
                                                                If Len(oPayment.E_Name) > 30 Or Len(oPayment.UltimateE_Name) > 35 Then
                                                                    sLine = WriteBETFOR42(oPayment, iSeqNoToBeUsed, sCompanyNo)
                                                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                                End If
                                                            ElseIf oPayment.PayType = "S" Then
                                                                If Len(oPayment.E_Name) > 30 Then
                                                                    sLine = WriteBETFOR42(oPayment, iSeqNoToBeUsed, sCompanyNo)
                                                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                                End If
                                                            End If
                                                        End If
                                                        If sSpecial = "SOLVETRO_LONN" And oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                                            oPayment.Exported = False
                                                        Else
                                                            oPayment.Exported = True
                                                        End If
                                                    End If
                                                    bLastWasNO = True
                                                Else
                                                    ' ----------------------- Domestic payments ------------------------
                                                    iFreeTextIndex = 0
                                                    ' iFreeTextIndex is passed ByRef to WriteBETFOR23,
                                                    ' which moves it past the free texts it places (up
                                                    ' to three per record). The loop runs while index -
                                                    ' 1 is below the free-text count. Example: five
                                                    ' texts fill 1-3 and then 4-5, two records, and
                                                    ' index 6 ends the loop. With no texts, one record
                                                    ' with a single dot is written.
                                                    Do While iFreeTextIndex - 1 < oInvoice.Freetexts.Count
                                                        If iFreeTextIndex = 0 Then
                                                            iFreeTextIndex = 1
                                                        End If
                                                        ' A numeric status above 99 is replaced by 02 or 00,
                                                        ' chosen by bFileFromBank, before the line is built.
                                                        ' For the bank code ZenmeTro, an invoice with
                                                        ' neither free text nor Unique_Id gets no BETFOR23
                                                        ' and ends the invoice loop for this payment.
                                                        If Val(oPayment.StatusCode) > 99 Then
                                                            If oBabelFile.BankByCode = BabelFiles.Bank.ZenmeTro Then
                                                                If oInvoice.Freetexts.Count > 0 Or oInvoice.Unique_Id <> vbNullString Then
                                                                    If bFileFromBank Then
                                                                        oPayment.StatusCode = "02"
                                                                    Else
                                                                        oPayment.StatusCode = "00"
                                                                    End If
                                                                    sLine = WriteBETFOR23(oPayment, oInvoice, iInvoiceCounter, iFreeTextIndex, iSeqNoToBeUsed, sCompanyNo, iFormat_ID, False)
                                                                    iCount = iCount + 1
                                                                    bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                                Else
                                                                    ' No output for 47001
                                                                    Exit For
                                                                End If
                                                            Else
                                                                If bFileFromBank Then
                                                                    oPayment.StatusCode = "02"
                                                                Else
                                                                    oPayment.StatusCode = "00"
                                                                End If
                                                                sLine = WriteBETFOR23(oPayment, oInvoice, iInvoiceCounter, iFreeTextIndex, iSeqNoToBeUsed, sCompanyNo, iFormat_ID, False)
                                                                iCount = iCount + 1
                                                                bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                                nNoOfDetailRecs = nNoOfDetailRecs + 1
                                                            End If
                                                        Else
                                                            ' Chooses bForceText. Structured lines are allowed
                                                            ' for paycode 301 with a Unique_Id starting 04, 71
                                                            ' or 75 on the first detail record since the
                                                            ' BETFOR21, for paycode 301 to NO or FI accounts,
                                                            ' and for SE accounts when the first invoice has a
                                                            ' Unique_Id. Every other case forces free text even
                                                            ' if a Unique_Id or invoice number exists.
                                                            If oPayment.PayCode = "301" And (Left(oInvoice.Unique_Id, 2) = "04" Or Left(oInvoice.Unique_Id, 2) = "71" Or Left(oInvoice.Unique_Id, 2) = "75") And nNoOfDetailRecs = 0 Then
                                                                sLine = WriteBETFOR23(oPayment, oInvoice, iInvoiceCounter, iFreeTextIndex, iSeqNoToBeUsed, sCompanyNo, iFormat_ID, False)
                                                            ElseIf oPayment.PayCode = "301" And (oPayment.BANK_AccountCountryCode = "NO" Or oPayment.BANK_AccountCountryCode = "FI") Then
                                                                sLine = WriteBETFOR23(oPayment, oInvoice, iInvoiceCounter, iFreeTextIndex, iSeqNoToBeUsed, sCompanyNo, iFormat_ID, False)
                                                            ElseIf Not EmptyString(oPayment.Invoices.Item(1).Unique_Id) And oPayment.BANK_AccountCountryCode = "SE" Then
                                                                sLine = WriteBETFOR23(oPayment, oInvoice, iInvoiceCounter, iFreeTextIndex, iSeqNoToBeUsed, sCompanyNo, iFormat_ID, False)
                                                            Else
                                                                sLine = WriteBETFOR23(oPayment, oInvoice, iInvoiceCounter, iFreeTextIndex, iSeqNoToBeUsed, sCompanyNo, iFormat_ID, True)
                                                            End If
                                                            iCount = iCount + 1
                                                            bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                                            nNoOfDetailRecs = nNoOfDetailRecs + 1
                                                        End If
                                                        ' A non-zero iStructuredPayment after a structured
                                                        ' line ends the loop unless the Unique_Id starts
                                                        ' with 75. After a free-text line it is 0, so the
                                                        ' loop goes on through the remaining free texts.
                                                        If iStructuredPayment Then
                                                            If Left(oInvoice.Unique_Id, 2) <> "75" Then
                                                                Exit Do
                                                            End If
                                                        End If
                                                    Loop
                                                End If
                                            End If
                                            ' Example: a structured payment to an NO bank has cap
                                            ' 1, so iCount returns to 0 after each invoice's line
                                            ' and every invoice gets its own BETFOR21 and
                                            ' BETFOR36.
                                            If iCount >= iMaxNumberOfBBRecs Then
                                                iCount = 0
                                            End If

                                        Next oInvoice
                                    End If
                                Next oPayment
                                ' Closes the batch. Unless it ended with mass payments whose
                                ' details are not written, a BETFOR99 is built once anything was
                                ' written. With a profile whose file setup has KeepBatch off, the
                                ' trailer is held in sLine instead of written, and the header
                                ' counter steps back so the next header takes the trailer's
                                ' number. Otherwise a trailer is written only after more than
                                ' BETFOR00.
                                If Not (Not bDetails_01_02_03_Written And bLastWasNO) Then
                                    If nNoOfBETFOR > 0 Then
                                        sLine = WriteBETFOR99(oBatch, nNoOfBETFOR, iSeqNoToBeUsed, sCompanyNo, sVersion)
                                        If oBatch.VB_ProfileInUse Then
                                            If oBatch.VB_Profile.FileSetups(iFormat_ID).KeepBatch Then
                                                bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                            Else
                                                bKeepBatch = True
                                                ApplicationHeader(False, "-1")
                                            End If
                                        Else
                                            bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                        End If
                                    End If
                                Else
                                    If nNoOfBETFOR > 1 Then
                                        sLine = WriteBETFOR99(oBatch, nNoOfBETFOR, iSeqNoToBeUsed, sCompanyNo, sVersion)
                                        bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                                    End If
                                End If

                                'Change the seqno
                                If oBatch.VB_ProfileInUse Then
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                    Else
                                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType

                                            Case valdeNia.BabelFiles.SeqnoType.FromImportfile

                                            Case valdeNia.BabelFiles.SeqnoType.PerFilesetup
                                                ' While a trailer is held, the stored total is the
                                                ' running number itself, and the header counter
                                                ' steps back once more. The status values then flag
                                                ' the profile and this file setup as changed.
                                                If bKeepBatch Then
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = iSeqNoToBeUsed
                                                    sString = ApplicationHeader(False, "-1")
                                                Else
                                                    If sSpecial <> "SOLVETRO_LONN" Then
                                                        ' Otherwise WriteLine has already moved one past the
                                                        ' last record, so the last used number is
                                                        ' iSeqNoToBeUsed - 1. Example: the last record
                                                        ' written with 42 leaves 43 here, 42 is stored, and
                                                        ' the next run starts at 43 through SeqNoTotal + 1.
                                                        ' SOLVETRO_LONN leaves the stored total as it was.
                                                        oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = iSeqNoToBeUsed - 1
                                                    End If
                                                End If
                                                oBatch.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.SeqNoChange
                                                bNewBatch = False

                                            Case valdeNia.BabelFiles.SeqnoType.PerClient
                                                ' each client with own seqno sequence
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Clients(iFilenameOutIndex).SeqNoTotal = iSeqNoToBeUsed - 1
                                                oBatch.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Clients(iFilenameOutIndex).Status = valdeNia.Profile.CollectionStatus.SeqNoChange
                                        End Select
                                    End If
                                End If

                            End If
                        Next oBatch
                    End If
                End If
            Next oBabelFile

            ' A trailer still held after the last file is written here. For PerClient setups on
            ' the first BabelFile's profile, the client total is then stored from the final
            ' running number in the same way as the per-batch update.
            If bKeepBatch Then
                bReturnValue = WriteLine(sLine, nNoOfBETFOR, iSeqNoToBeUsed, bUnix)
                'Must update the seqno for the clients.
                'Taking the last seqnotouse used and set the last clients seqno
                If oBabelFiles.Count > 0 Then
                    If oBabelFiles.Item(1).VB_ProfileInUse Then
                        If Not oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                            If oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).SeqnoType = valdeNia.BabelFiles.SeqnoType.PerClient Then
                                oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).Clients(iFilenameOutIndex).SeqNoTotal = iSeqNoToBeUsed - 1
                                oBabelFiles.Item(1).VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).Clients(iFilenameOutIndex).Status = valdeNia.Profile.CollectionStatus.SeqNoChange
                            End If
                        End If
                    End If
                End If
            End If
            nSequenceNumberEnd = iSeqNoToBeUsed

        Catch ex As Exception

            ' Any failure, including the errors the builders raise with Err.Raise, is rethrown as
            ' a PaymentException carrying the function name, the payment being handled and the
            ' output filename. The Finally block still closes the stream.
            Throw New Payment.PaymentException("Function: WriteTelepayPlus" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Only reached when no exception escaped the Try block.
        WriteTelepayPlusFile = True

    End Function
    ''' <summary>
    ''' Builds the envelope's opening record: the application header, which restarts the header
    ''' counter when bFirstLine is set, then BETFOR00 with the enterprise number, branch, four-digit
    ''' sequence number, MMdd date, a fixed version text, operator id and the batch's own reference.
    ''' The fields after the header add up to 760 characters, so a 40-character header makes 800.
    ''' </summary>
    Private Function WriteBETFOR00(ByVal oBatch As Batch, ByVal bFirstLine As Boolean, ByVal nSequenceNoTotal As Double, ByVal sBranch As String, ByVal sCompanyNo As String, ByVal sSpecial As String, Optional ByVal sClientNo As String = "") As String

        Dim sLine As String

        'FIXED Part
        sLine = vbNullString
        sLine = ApplicationHeader(bFirstLine, oBatch.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR00"

        'Enterprise number (11)
        If sSpecial = "SOLVETRO_LONN" Then
            ' For SOLVETRO_LONN the batch's own enterprise number takes precedence over sCompanyNo
            ' and also becomes the module-wide sI_EnterpriseNo.
            If EmptyString(oBatch.I_EnterpriseNo) Then
                sI_EnterpriseNo = PadLeft(sCompanyNo, 11, "0")
            Else
                sI_EnterpriseNo = PadLeft(oBatch.I_EnterpriseNo, 11, "0")
                ' sCompanyNo is a ByVal copy, so clearing it affects only the rest of this record.
                sCompanyNo = ""
            End If
            sLine = sLine & sI_EnterpriseNo
        Else
            If Len(sCompanyNo) <> 0 Then
                sLine = sLine & PadLeft(sCompanyNo, 11, "0")
            Else
                sLine = sLine & sI_EnterpriseNo
            End If
        End If

        'Branch (11)
        If Len(sBranch) <> 0 Then
            ' INGEN or BLANK, in any case, writes 11 spaces. An empty sBranch falls back to the
            ' batch's I_Branch.
            If UCase(sBranch) = "INGEN" Or UCase(sBranch) = "BLANK" Then
                sBranch = VB.Space(11)
            End If
            sLine = sLine & PadRight(sBranch, 11, " ")
        Else
            sLine = sLine & PadRight(oBatch.I_Branch, 11, " ")
        End If

        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Reserved (6)
        sLine = sLine & VB.Space(6)

        'Date of creating the order - MMDD (4)
        If Len(oBatch.DATE_Production) = 8 And oBatch.DATE_Production <> "19900101" Then
            sLine = sLine & VB.Right(oBatch.DATE_Production, 4) 'Month and Day
        Else
            sLine = sLine & VB.Format(Now(), "MMdd")
        End If

        'Reserved (10)
        sLine = sLine & VB.Space(10)

        ' Version ID (10)
        sLine = sLine & "VERSJON002"

        'Reserved (10)
        sLine = sLine & VB.Space(10)

        'Operator id (11)
        sLine = sLine & PadRight(oBatch.OperatorID, 11, " ")

        'Reserved space: 1
        sLine = sLine & VB.Space(1)

        'Reserved zero: 26
        sLine = sLine & StrDup(26, "0")

        'Reserved space: 1
        sLine = sLine & VB.Space(1)

        'Reserved space: 143
        sLine = sLine & VB.Space(143)

        'Own reference (15)
        If Len(oBatch.REF_Own) > 0 Then
            sLine = sLine & PadRight(oBatch.REF_Own, 15, " ")
        Else
            sLine = sLine & VB.Space(15)
        End If

        'Reserved space: 9
        sLine = sLine & VB.Space(9)

        'Reserved space: 480
        sLine = sLine & VB.Space(480)

        WriteBETFOR00 = sLine
    End Function
    ''' <summary>
    ''' First record of an international payment. It adds one to iNoOfBETFOR22_23 and raises error
    ''' 35043 past 999 regardless of RejectWrong. ChangeDateAll moves the payment date to GetBankday
    ''' for today in NO, while ChangeDateDue does so only for dates of today or earlier; the new
    ''' date stays on the payment. The finished record is upper-cased.
    ''' </summary>
    Private Function WriteBETFOR01(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, ByVal iFormat_ID As Integer, ByVal sSpecial As String) As String

        Dim sLine As String
        Dim sErrorString As String

        iNoOfBETFOR22_23 = iNoOfBETFOR22_23 + 1
        If iNoOfBETFOR22_23 > 999 Then
            sErrorString = LRS(35043, oPayment.MON_InvoiceCurrency, "TelepayPlus", Nothing)
            sErrorString = sErrorString & vbCrLf & vbCrLf & LRS(35001, Nothing, Nothing, Nothing) & sImportFilename
            sErrorString = sErrorString & vbCrLf & LRS(35030, Nothing, Nothing, Nothing) & oPayment.I_Account
            sErrorString = sErrorString & vbCrLf & LRS(35032, Nothing, Nothing, Nothing) & oPayment.REF_Own
            sErrorString = sErrorString & vbCrLf & LRS(35002, Nothing, Nothing, Nothing) & CStr(oPayment.MON_InvoiceAmount / 100)
            sErrorString = sErrorString & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & oPayment.E_Account
            sErrorString = sErrorString & vbCrLf & LRS(35003, Nothing, Nothing, Nothing) & oPayment.E_Name
            Err.Raise(35043, , sErrorString)
        End If

        ' FIXED Part
        sLine = vbNullString
        sLine = ApplicationHeader(False, oPayment.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR01"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If

        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Payment identification (6)
        sLine = sLine & PadRight(oPayment.Payment_ID, 6, " ")

        'Payment date (6)
        If oPayment.VB_ProfileInUse Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateAll Then
                oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, "NO", 0))
            End If
        End If
        If StringToDate(oPayment.DATE_Payment) <= Date.Today Then
            If oPayment.VB_ProfileInUse Then
                If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateDue Then
                    oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, "NO", 0))
                End If
            End If
        End If
        ' The last six characters of the yyyyMMdd text give yyMMdd.
        sLine = sLine & VB.Right(oPayment.DATE_Payment, 6)

        'Own reference (30)
        sLine = sLine & VB.Left(oPayment.REF_Own & VB.Space(30), 30)

        'Transfer currency (3)
        If Not Len(Trim(oPayment.MON_TransferCurrency)) = 3 Then
            sLine = sLine & "   "
        Else
            sLine = sLine & Trim(oPayment.MON_TransferCurrency)
        End If

        'Invoice currency (3)
        If Not Len(Trim(oPayment.MON_InvoiceCurrency)) = 3 Then
            sErrorString = LRS(35009, oPayment.MON_InvoiceCurrency, "TelepayPlus", Nothing)
            sErrorString = sErrorString & vbCrLf & vbCrLf & LRS(35001, Nothing, Nothing, Nothing) & sImportFilename
            sErrorString = sErrorString & vbCrLf & LRS(35030, Nothing, Nothing, Nothing) & oPayment.I_Account
            sErrorString = sErrorString & vbCrLf & LRS(35032, Nothing, Nothing, Nothing) & oPayment.REF_Own
            sErrorString = sErrorString & vbCrLf & LRS(35002, Nothing, Nothing, Nothing) & CStr(oPayment.MON_InvoiceAmount)
            sErrorString = sErrorString & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & oPayment.E_Account
            sErrorString = sErrorString & vbCrLf & LRS(35003, Nothing, Nothing, Nothing) & oPayment.E_Name
            Err.Raise(35009, , sErrorString)
        Else
            sLine = sLine & Trim(oPayment.MON_InvoiceCurrency)
        End If

        'Charges abroad (3)
        If oPayment.MON_ChargeMeAbroad Then
            sLine = sLine & "OUR"
        Else
            sLine = sLine & "BEN"
        End If

        'Charges domestic (3)
        If oPayment.MON_ChargeMeDomestic Then
            sLine = sLine & "OUR"
        Else
            sLine = sLine & "BEN"
        End If

        'Notification to beneficiary (30)
        If oPayment.NOTI_NotificationParty = 2 Or oPayment.ToOwnAccount Then
            If oPayment.ToOwnAccount Then
                sLine = sLine & PadRight("ACCTRN", 30, " ")
            Else
                Select Case oPayment.NOTI_NotificationType

                    Case "PHONE", "TELEFON"
                        sLine = sLine & "PHONE " & PadRight(oPayment.NOTI_NotificationIdent, 24, " ")

                    Case "TELEX"
                        sLine = sLine & "TELEX " & PadRight(oPayment.NOTI_NotificationIdent, 24, " ")

                    Case "FAX"
                        sLine = sLine & "FAX " & PadRight(oPayment.NOTI_NotificationIdent, 26, " ")

                    Case "OTHER"
                        sLine = sLine & "OTHER " & PadRight(oPayment.NOTI_NotificationIdent, 24, " ")

                    Case Else
                        sLine = sLine & PadRight(oPayment.NOTI_NotificationMessageToBank, 30, " ")

                End Select
            End If
        Else
            sLine = sLine & Space(30)
        End If

        'Priority (1)
        If oPayment.Priority Then
            If oPayment.ToOwnAccount Then
                sLine = sLine & " "
            Else
                sLine = sLine & "J"
            End If
        Else
            sLine = sLine & " "
        End If

        'Agreed exchange rate, integer part (4)
        sLine = sLine & PadLeft(Int(oPayment.ERA_ExchRateAgreed), 4, "0")

        'Agreed exchange rate, decimal part (4)
        sLine = sLine & PadLeft(oPayment.ERA_ExchRateAgreed * 10000 - (Int(oPayment.ERA_ExchRateAgreed) * 10000), 4, "0")

        'Forward contract number (6)
        sLine = sLine & PadRight(oPayment.FRW_ForwardContractNo, 6, " ")

        'Forward contract rate, integer part (4)
        sLine = sLine & PadLeft(Int(oPayment.FRW_ForwardContractRate), 4, "0")

        'Forward contract rate, decimal part (4)
        sLine = sLine & PadLeft(oPayment.FRW_ForwardContractRate * 10000 - (Int(oPayment.FRW_ForwardContractRate) * 10000), 4, "0")

        'Cheque (1)
        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
            sLine = sLine & " "
        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
            sLine = sLine & "2"
        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
            sLine = sLine & "1"
        End If

        'Reserved (6)
        sLine = sLine & Space(6)

        'Reserved (2)
        sLine = sLine & Space(2)

        'Exchange rate used (12)
        If oPayment.StatusCode <> "02" Then
            sLine = sLine & "000000000000"
        Else
            If oPayment.MON_TransferCurrency = oPayment.MON_AccountCurrency Then
                If oPayment.MON_TransferCurrency <> "NOK" Then
                    sLine = sLine & PadLeft(Int(oPayment.MON_LocalExchRate), 4, "0")
                    sLine = sLine & PadRight(Mid(Replace(Math.Round(oPayment.MON_LocalExchRate - Int(oPayment.MON_LocalExchRate), 8), ",", vbNullString), 2), 8, "0")
                Else
                    sLine = sLine & "000000000000"
                End If
            Else
                If oPayment.MON_AccountExchRate <> oPayment.MON_LocalExchRate Then
                    sLine = sLine & PadLeft(Int(oPayment.MON_AccountExchRate), 4, "0")
                    sLine = sLine & PadRight(Mid(Replace(Math.Round(oPayment.MON_AccountExchRate - Int(oPayment.MON_AccountExchRate), 8), ",", vbNullString), 2), 8, "0")
                Else
                    sLine = sLine & "000000000000"
                End If
            End If
        End If

        'Bank reference (12)
        sLine = sLine & PadLeft(oPayment.REF_Bank2, 12, " ")

        'Account amount (16)
        If oPayment.MON_AccountAmount <> 0 Then
            sLine = sLine & PadLeft(Str(oPayment.MON_AccountAmount), 16, "0")
        Else
            sLine = sLine & StrDup(16, "0")
        End If

        'Transferred amount (16)
        If oPayment.MON_TransferredAmount <> 0 And oPayment.StatusCode = "02" Then
            sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 16, "0")
        Else
            sLine = sLine & StrDup(16, "0")
        End If

        'Client (5)
        If Len(sClientNumber) > 0 Then
            sLine = sLine & PadLeft(oPayment.I_Client, 5, " ")
        Else
            sLine = sLine & VB.Space(5)
        End If

        'Bank reference 1 (6)
        sLine = sLine & PadLeft(oPayment.REF_Bank1, 6, "0")

        'Deal made with (6)
        sLine = sLine & PadRight(oPayment.ERA_DealMadeWith, 6, " ")

        'Cancellation (1)
        If oPayment.Cancel = True Then
            sLine = sLine & "S"
        Else
            sLine = sLine & Space(1)
        End If

        'Reserved (1)
        sLine = sLine & VB.Space(1)

        'Value date (6)
        If oPayment.DATE_Value = "19900101" Then
            'No date, set a zerostring
            sLine = sLine & StrDup(6, "0")
        Else
            sLine = sLine & VB.Right(oPayment.DATE_Value, 6)
        End If

        'Charges amount (9)
        sLine = sLine & PadLeft(Format(oPayment.MON_ChargesAmount, "###0"), 9, "0")

        'Local exchange rate (12)
        If oPayment.StatusCode <> "02" Then
            sLine = sLine & "000000000000"
        Else
            sLine = sLine & PadLeft(Int(oPayment.MON_LocalExchRate), 4, "0")
            sLine = sLine & PadRight(Mid(Replace(Math.Round(oPayment.MON_LocalExchRate - Int(oPayment.MON_LocalExchRate), 8), ",", vbNullString), 2), 8, "0")
        End If

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Not used (16)
        sLine = sLine & VB.Space(16)

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Not used (10)
        sLine = sLine & VB.Space(10)

        'Not used (15)
        sLine = sLine & VB.Space(15)

        'SWIFT address of the payers bank (11)
        sLine = sLine & PadRight(oPayment.BANK_I_SWIFTCode, 11, " ")

        'Payers account (35)
        If Not bCurrentIsTKIO Then
            sLine = sLine & PadRight(oPayment.I_Account, 35, " ")
        Else
            sLine = sLine & VB.Space(35)
        End If

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Payment code (3)
        sLine = sLine & bbGetPayCodeTelepayPlus(oPayment, "I")

        'Not used (15)
        sLine = sLine & VB.Space(15)

        'Ultimate payer name (35)
        sLine = sLine & PadRight(oPayment.UltimateI_Name, 35, " ")

        'Not used (35)
        sLine = sLine & VB.Space(35)

        'Not used (16)
        sLine = sLine & VB.Space(16)

        'Not used (35)
        sLine = sLine & VB.Space(35)

        'Not used (9)
        sLine = sLine & VB.Space(9)

        'Not used (2)
        sLine = sLine & VB.Space(2)

        'End-to-end reference (35)
        If Not EmptyString(oPayment.REF_EndToEnd) Then
            sLine = sLine & PadRight(oPayment.REF_EndToEnd, 35, " ")
        Else
            If Not EmptyString(oPayment.Text_E_Statement) Then
                sLine = sLine & PadRight(oPayment.Text_E_Statement, 35, " ")
            Else
                sLine = sLine & VB.Space(35)
            End If
        End If

        'Batch reference (35)
        sLine = sLine & PadRight(oBatch.REF_Own, 35, " ")

        'Reserved (2)
        sLine = sLine & VB.Space(2)

        'Own reference (35)
        sLine = sLine & PadRight(oPayment.REF_Own, 35, " ")

        'Space (3)
        sLine = sLine & Space(3)

        'Category purpose code (4)
        sLine = sLine & PadRight(oPayment.CategoryPurposeCode, 4, " ")

        'Purpose code (4)
        sLine = sLine & PadRight(oPayment.PurposeCode, 4, " ")

        'Reserved (151)
        sLine = sLine & VB.Space(151)

        WriteBETFOR01 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Second record of an international payment, with the beneficiary bank, correspondent bank and
    ''' message to the bank. For TKIO payments it also carries the trimmed payer account. The
    ''' finished record is upper-cased.
    ''' </summary>
    Private Function WriteBETFOR02(ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String) As String

        Dim sBatchOwnerNo As String
        Dim sLine As String

        'FIXED Part
        sLine = vbNullString
        sLine = ApplicationHeader(False, oPayment.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR02"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If

        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Payment_ID (6)
        sLine = sLine & PadRight(oPayment.Payment_ID, 6, " ")

        'SWIFT address of the beneficiary bank (11)
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCode, 11, " ")

        'Bank name (35)
        sLine = sLine & PadRight(oPayment.BANK_Name, 35, " ")

        'Bank address 1 (35)
        sLine = sLine & PadRight(oPayment.BANK_Adr1, 35, " ")

        'Bank address 2 (35)
        sLine = sLine & PadRight(oPayment.BANK_Adr2, 35, " ")

        'Bank address 3 (35)
        sLine = sLine & PadRight(oPayment.BANK_Adr3, 35, " ")

        'SWIFT address of the correspondent bank (11)
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCodeCorrBank, 11, " ")

        'Bank country code (2)
        If Len(oPayment.BANK_CountryCode) = 2 Then
            sLine = sLine & oPayment.BANK_CountryCode
        Else
            sLine = sLine & VB.Space(2)
        End If

        'National bank code (15)
        Select Case oPayment.BANK_BranchType

            Case valdeNia.BabelFiles.BankBranchType.Fedwire
                sLine = sLine & PadRight("FW" & oPayment.BANK_BranchNo, 15, " ")

            Case valdeNia.BabelFiles.BankBranchType.SortCode
                sLine = sLine & PadRight("SC" & oPayment.BANK_BranchNo, 15, " ")

            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                sLine = sLine & PadRight("BL" & oPayment.BANK_BranchNo, 15, " ")

            Case valdeNia.BabelFiles.BankBranchType.Chips
                sLine = sLine & PadRight("CH" & oPayment.BANK_BranchNo, 15, " ")

            Case valdeNia.BabelFiles.BankBranchType.CC
                sLine = sLine & PadRight("CC" & oPayment.BANK_BranchNo, 15, " ")

            Case Else 'None
                sLine = sLine & PadRight(oPayment.BANK_BranchNo, 15, " ")

        End Select

        'Payers account for TKIO (35)
        If bCurrentIsTKIO Then
            sBatchOwnerNo = Trim(oPayment.I_Account)
            sLine = sLine & PadRight(sBatchOwnerNo, 35, " ")
        Else
            sLine = sLine & VB.Space(35)
        End If

        'Not used (26)
        sLine = sLine & VB.Space(26)

        'Name and address of the correspondent bank (4 * 35)
        sLine = sLine & PadRight(oPayment.BANK_NameAddressCorrBank1, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_NameAddressCorrBank2, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_NameAddressCorrBank3, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_NameAddressCorrBank4, 35, " ")

        'Bank code of the correspondent bank (23)
        sLine = sLine & PadRight(oPayment.BANK_BranchNoCorrBank, 23, " ")

        'Message to bank (140)
        sLine = sLine & PadRight(oPayment.NOTI_NotificationMessageToBank, 140, " ")

        'Country code of the correspondent bank (2)
        sLine = sLine & PadRight(oPayment.BANK_CountryCodeCorrBank, 2, " ")

        'Reserved (175)
        sLine = sLine & Space(175)

        WriteBETFOR02 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Third record of an international payment, with the beneficiary's account, name, address,
    ''' country and telex or fax notice, and long name fields. The changes to E_Account made here
    ''' stay on the payment. The finished record is upper-cased.
    ''' </summary>
    Private Function WriteBETFOR03(ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String) As String

        Dim sLine As String

        sLine = vbNullString

        'Application header
        sLine = ApplicationHeader(False, oPayment.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR03"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If
        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Payment_ID (6)
        sLine = sLine & PadRight(oPayment.Payment_ID, 6, " ")

        'Beneficiary account (35)
        If oPayment.E_Account = "A CHEQUE" Then
            ' A placeholder cheque text is cleared from the account, and for paycode 406 an empty
            ' account is replaced by the beneficiary bank's SWIFT code.
            oPayment.E_Account = ""
        End If
        If oPayment.PayCode = "406" Then
            If EmptyString(oPayment.E_Account) Then
                oPayment.E_Account = oPayment.BANK_SWIFTCode
            End If
        End If
        sLine = sLine & PadRight(oPayment.E_Account, 35, " ")

        'Beneficiary name (35)
        sLine = sLine & PadRight(oPayment.E_Name, 35, " ")

        'Address 1 (35)
        sLine = sLine & PadRight(oPayment.E_Adr1, 35, " ")

        'Address 2 (35)
        sLine = sLine & PadRight(oPayment.E_Adr2, 35, " ")

        'Address 3 (35)
        sLine = sLine & PadRight(oPayment.E_Adr3, 35, " ")

        'Country code (2)
        If Len(oPayment.E_CountryCode) = 2 Then
            sLine = sLine & oPayment.E_CountryCode
        Else
            If Len(oPayment.BANK_CountryCode) = 2 Then
                sLine = sLine & oPayment.BANK_CountryCode
            Else
                sLine = sLine & "  "
            End If
        End If

        'Telex/fax notification (41)
        If oPayment.NOTI_NotificationParty = 1 Or oPayment.NOTI_NotificationParty = 3 Then
            If oPayment.NOTI_NotificationType = "TELEX" Then
                If oPayment.NOTI_NotificationIdent = vbNullString Or oPayment.NOTI_NotificationAttention = vbNullString Then
                    sLine = sLine & VB.Space(41)
                Else
                    sLine = sLine & "T"
                    sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 20, " ")
                    sLine = sLine & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")
                End If
            ElseIf oPayment.NOTI_NotificationType = "FAX" Then
                If oPayment.NOTI_NotificationIdent = vbNullString Or oPayment.NOTI_NotificationAttention = vbNullString Then
                    sLine = sLine & VB.Space(41)
                Else
                    sLine = sLine & "F  " 'fax
                    sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 18, " ")
                    sLine = sLine & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")
                End If
            Else
                sLine = sLine & VB.Space(41)
            End If
        Else
            sLine = sLine & VB.Space(41)
        End If
        'Not Used (22)
        sLine = sLine & VB.Space(22)
        'Ultimate beneficiary name (35)
        sLine = sLine & PadRight(oPayment.UltimateE_Name, 35, " ")
        'Not Used (35)
        sLine = sLine & VB.Space(35)
        'Not Used (16)
        sLine = sLine & VB.Space(16)
        'Not Used (35)
        sLine = sLine & VB.Space(35)
        'Not Used (9)
        sLine = sLine & VB.Space(9)
        'Not Used (2)
        sLine = sLine & VB.Space(2)

        'Beneficiary name, long (140)
        sLine = sLine & PadRight(oPayment.E_Name, 140, " ")
        'Ultimate beneficiary name, long (140)
        sLine = sLine & PadRight(oPayment.UltimateE_Name, 140, " ")

        'Not Used (68)
        sLine = sLine & VB.Space(68)

        WriteBETFOR03 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Invoice line of an international payment. iSerialNo is the invoice counter, sText is one
    ''' 35-character text piece and iCount its piece number. Only piece 1 carries the absolute
    ''' amount and can be marked K for a negative amount; later pieces carry zeros and D. The
    ''' finished record is upper-cased.
    ''' </summary>
    Private Function WriteBETFOR04(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal iSerialNo As Double, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, ByVal sText As String, ByVal iCount As Integer) As String

        Dim sLine As String

        sLine = vbNullString

        'Application header
        sLine = ApplicationHeader(False, oInvoice.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR04"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If

        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Invoice_ID (6)
        sLine = sLine & PadRight(oInvoice.Invoice_ID, 6, " ")

        'Text (35)
        sLine = sLine & VB.Left(sText & VB.Space(35), 35)

        'Own reference (35)
        sLine = sLine & VB.Left(oInvoice.REF_Own & VB.Space(35), 35)

        'Amount - only on the first record of the invoice (15)
        If iCount = 1 Then
            sLine = sLine & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        Else
            sLine = sLine & PadLeft("0", 15, "0")
        End If

        'Debit/Credit (1)
        If oInvoice.MON_InvoiceAmount < 0 And iCount = 1 Then
            sLine = sLine & "K"
        Else
            sLine = sLine & "D"
        End If

        'Statebank code (6)
        sLine = sLine & PadRight(oInvoice.STATEBANK_Code, 6, " ")

        'Statebank text (60)
        sLine = sLine & PadRight(oInvoice.STATEBANK_Text, 60, " ")

        'Own account (1)
        If oPayment.ToOwnAccount Then
            sLine = sLine & "J"
        Else
            sLine = sLine & Space(1)
        End If

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Zeros (6)
        sLine = sLine & StrDup(6, "0")

        'Space (1)
        sLine = sLine & VB.Space(1)

        'Zeros (6)
        sLine = sLine & StrDup(6, "0")

        'Not used (45)
        sLine = sLine & VB.Space(45)

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Serial number (3)
        If oInvoice.StatusCode = "00" Then
            sLine = sLine & "000"
        Else
            sLine = sLine & PadLeft(Str(iSerialNo), 3, "0")
        End If

        'Not used (24)
        sLine = sLine & VB.Space(24)

        'Reserved (480)
        sLine = sLine & VB.Space(480)

        WriteBETFOR04 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Opening record of a domestic payment. It resets iStructuredPayment, iNoOfBETFOR22_23 and
    ''' iNoOfTextLinesInBETFOR23, so it must be built before the payment's BETFOR23 lines. The
    ''' payment code comes from bbGetPayCode and may be overridden below. Payment dates follow the
    ''' same ChangeDateAll and ChangeDateDue rules as BETFOR01, and the changes stay on the payment.
    ''' </summary>
    Private Function WriteBETFOR21Invoice(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, ByVal iFormat_ID As Integer, ByVal sSpecial As String) As String

        Dim sLine As String
        Dim sPayCode As String
        Dim iNoOfBETFOR21 As Integer
        Dim oInvoice As Invoice
        Dim sErrorString As String
        Dim sTempStr As String

        iStructuredPayment = -1

        iNoOfBETFOR22_23 = 0
        iNoOfTextLinesInBETFOR23 = 0

        Dim sTmp As String = Trim(oPayment.PayCode)
        sPayCode = bbGetPayCode(sTmp, "TELEPAY", "", False, "", False)
        ' For accounts outside NO whose first invoice Unique_Id starts with 01 or 73, the payment
        ' code becomes 602. A zero or empty beneficiary account then overrides it with 603.
        If oPayment.Invoices.Count > 0 Then
            If oPayment.BANK_AccountCountryCode <> "NO" Then
                sTempStr = Left(oPayment.Invoices.Item(1).Unique_Id, 2)
                If sTempStr = "01" Then
                    sPayCode = "602"
                ElseIf sTempStr = "73" Then
                    sPayCode = "602"
                End If
            End If
        End If
        If oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Then
            sPayCode = "603"
        End If

        ' FIXED Part
        sLine = vbNullString
        sLine = ApplicationHeader(False, oPayment.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR21"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If

        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Payment identification (6)
        sLine = sLine & PadRight(oPayment.Payment_ID, 6, " ")

        'Payment date (6)
        If oPayment.VB_ProfileInUse Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateAll Then
                oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, "NO", 0))
            End If
        End If
        If oPayment.VB_ProfileInUse Then
            If StringToDate(oPayment.DATE_Payment) <= Date.Today Then
                If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateDue Then
                    oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, "NO", 0))
                End If
            End If
        End If
        sLine = sLine & VB.Right(oPayment.DATE_Payment, 6)

        'Own reference (30)
        sLine = sLine & VB.Left(oPayment.REF_Own & VB.Space(30), 30)

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Beneficiary account (11)
        If oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Or oPayment.PayCode = "160" And oPayment.BANK_AccountCountryCode = "NO" And oPayment.BANK_CountryCode = "NO" Then
            sLine = sLine & "00000000019"
            sPayCode = "603"
        Else
            If oPayment.BANK_AccountCountryCode = "NO" And oPayment.BANK_CountryCode = "NO" Then
                sLine = sLine & PadRight(oPayment.E_Account, 11, " ")
            Else
                sLine = sLine & Space(11)
            End If
        End If

        ' With CtrlAccount, a beneficiary account that fails CheckAccountNoNOR raises error 35047
        ' with the payment's details.
        If oPayment.VB_ProfileInUse Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).CtrlAccount Then
                If Not CheckAccountNoNOR(oPayment.E_Account) Then
                    sErrorString = LRS(35047, oPayment.E_Account, "Telepay2", Nothing)
                    sErrorString = sErrorString & vbCrLf & vbCrLf & LRS(35001, Nothing, Nothing, Nothing) & sImportFilename
                    sErrorString = sErrorString & vbCrLf & LRS(35030, Nothing, Nothing, Nothing) & oPayment.I_Account
                    sErrorString = sErrorString & vbCrLf & LRS(35032, Nothing, Nothing, Nothing) & oPayment.REF_Own
                    sErrorString = sErrorString & vbCrLf & LRS(35002, Nothing, Nothing, Nothing) & CStr(oPayment.MON_InvoiceAmount / 100)
                    sErrorString = sErrorString & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & oPayment.E_Account
                    sErrorString = sErrorString & vbCrLf & LRS(35003, Nothing, Nothing, Nothing) & oPayment.E_Name
                    Err.Raise(35047, , sErrorString)
                End If
            End If
        End If

        'Name (30)
        sLine = sLine & PadRight(oPayment.E_Name, 30, " ")

        'Address 1 (30)
        sLine = sLine & PadRight(oPayment.E_Adr1, 30, " ")

        'Address 2 (30)
        sLine = sLine & PadRight(oPayment.E_Adr2, 30, " ")

        'Zip code (4)
        sLine = sLine & PadRight(oPayment.E_Zip, 4, " ")

        'City (26)
        If EmptyString(oPayment.E_City) And Not EmptyString(oPayment.E_Adr3) Then
            sLine = sLine & PadRight(oPayment.E_Adr3, 26, " ")
        Else
            sLine = sLine & PadRight(oPayment.E_City, 26, " ")
        End If

        'Amount (15)
        If oPayment.ToOwnAccount Then
            iNoOfBETFOR21 = 0
            For Each oInvoice In oPayment.Invoices
                iNoOfBETFOR21 = iNoOfBETFOR21 + 1
                If iNoOfBETFOR21 > 1 Then
                Else
                    sLine = sLine & PadLeft(Str(oInvoice.MON_InvoiceAmount), 15, "0")
                End If
            Next
        Else
            sLine = sLine & New String("0"c, 15)
        End If

        'Payment code (3)
        sLine = sLine & sPayCode

        'Own account transfer (1)
        If oPayment.ToOwnAccount Then
            sLine = sLine & "E"
        Else
            sLine = sLine & "F"
        End If

        'Cancellation (1)
        If oPayment.Cancel = True Then
            sLine = sLine & "S"
        Else
            sLine = sLine & VB.Space(1)
        End If

        'Transferred amount (15)
        If oPayment.StatusCode = "00" Then
            sLine = sLine & StrDup(15, "0")
        ElseIf oPayment.StatusCode = vbNullString Then
            If bFileFromBank Then
                sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0")
            Else
                sLine = sLine & StrDup(15, "0")
            End If
        Else
            sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0")
        End If

        'Client (5)
        If Len(oPayment.I_Client) > 0 Then
            sLine = sLine & PadRight(oPayment.I_Client, 5, " ")
        Else
            sLine = sLine & StrDup(5, "0")
        End If

        'Value date (6)
        If oPayment.DATE_Value = "19900101" Or oPayment.StatusCode = "00" Then
            'No date, set a zerostring
            sLine = sLine & StrDup(6, "0")
        Else
            sLine = sLine & VB.Right(oPayment.DATE_Value, 6)
        End If

        'Zeros (6)
        If oPayment.StatusCode = "00" Then
            sLine = sLine & StrDup(6, "0")
        Else
            sLine = sLine & StrDup(6, "0")
        End If

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Not used (9)
        sLine = sLine & VB.Space(9)

        'Not used (10)
        sLine = sLine & VB.Space(10)

        'Not used (15)
        sLine = sLine & VB.Space(15)

        'SWIFT address of the payers bank (11)
        sLine = sLine & PadRight(oPayment.BANK_I_SWIFTCode, 11, " ")
        'Payers account (35)
        sLine = sLine & PadRight(oPayment.I_Account, 35, " ")
        'SWIFT address of the beneficiary bank (11)
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCode, 11, " ")

        'Beneficiary account (35)
        If (oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Or oPayment.PayCode = "160") And Not oPayment.ToOwnAccount Then
            sLine = sLine & PadRight("00000000019", 35, " ")
        Else
            sLine = sLine & PadRight(oPayment.E_Account, 35, " ")
        End If

        'Not used (15)
        sLine = sLine & VB.Space(15)

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Currency (3)
        sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")

        'Payment code
        sLine = sLine & bbGetPayCodeTelepayPlus(oPayment, "D")

        'Zip code (9)
        sLine = sLine & PadRight(oPayment.E_Zip, 9, " ")

        'Batch reference (35)
        sLine = sLine & PadRight(oBatch.REF_Own, 35, " ")

        'Country code (2)
        sLine = sLine & PadRight(oPayment.E_CountryCode, 2, " ")

        'Not used (132)
        sLine = sLine & VB.Space(132)

        'End-to-end reference (35)
        If Not EmptyString(oPayment.REF_EndToEnd) Then
            sLine = sLine & PadRight(oPayment.REF_EndToEnd, 35, " ")
        Else
            If Not EmptyString(oPayment.Text_E_Statement) Then
                sLine = sLine & PadRight(oPayment.Text_E_Statement, 35, " ")
            Else
                sLine = sLine & VB.Space(35)
            End If
        End If

        '(2)
        sLine = sLine & "IN"

        'Own reference (35)
        sLine = sLine & PadRight(oPayment.REF_Own, 35, " ")

        'National bank code (23)
        Select Case oPayment.BANK_BranchType

            Case valdeNia.BabelFiles.BankBranchType.Fedwire
                sLine = sLine & PadRight("FW" & oPayment.BANK_BranchNo, 23, " ")

            Case valdeNia.BabelFiles.BankBranchType.SortCode
                sLine = sLine & PadRight("SC" & oPayment.BANK_BranchNo, 23, " ")

            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                sLine = sLine & PadRight("BL" & oPayment.BANK_BranchNo, 23, " ")

            Case valdeNia.BabelFiles.BankBranchType.Chips
                sLine = sLine & PadRight("CH" & oPayment.BANK_BranchNo, 23, " ")

            Case valdeNia.BabelFiles.BankBranchType.CC
                sLine = sLine & PadRight("CC" & oPayment.BANK_BranchNo, 23, " ")

            Case valdeNia.BabelFiles.BankBranchType.BSB
                sLine = sLine & PadRight("AU" & oPayment.BANK_BranchNo, 23, " ")

            Case Else 'None
                sLine = sLine & PadRight(oPayment.BANK_BranchNo, 23, " ")

        End Select

        'Not used (3)
        sLine = sLine & Space(3)

        'Priority (1)
        If oPayment.Priority Then
            sLine = sLine & "J"
        Else
            sLine = sLine & " "
        End If

        'Category purpose code (4)
        sLine = sLine & PadRight(oPayment.CategoryPurposeCode, 4, " ")

        'Purpose code (4)
        sLine = sLine & PadRight(oPayment.PurposeCode, 4, " ")

        'Reserved (67)
        sLine = sLine & VB.Space(67)

        ' This builder returns the record without upper-casing it.
        WriteBETFOR21Invoice = sLine

    End Function
    ''' <summary>
    ''' Opening record of a mass payment group. It resets the same per-payment counters as the
    ''' invoice BETFOR21. The beneficiary fields are blank or zero, the transaction type is L for S
    ''' and M otherwise, and the transferred amount is the group total from the caller. Several
    ''' reference fields hold the current time in yyyyMMdd_HHmmss form.
    ''' </summary>
    Private Function WriteBETFOR21Mass(ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, ByVal nTransferredAmount As Double, ByVal iFormat_ID As Integer) As String

        Dim sLine As String
        Dim sErrorString As String

        iStructuredPayment = -1
        iNoOfBETFOR22_23 = 0
        iNoOfTextLinesInBETFOR23 = 0

        ' FIXED Part
        sLine = vbNullString
        sLine = ApplicationHeader(False, oPayment.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR21"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If
        Dim sTemp As String = Trim(oPayment.PayCode)
        Dim sPayCode As String = bbGetPayCode(sTemp, "TELEPAY", "M", False, "", False)

        ' Payments with paycode 621 carry the OCR reference in Text_E_Statement
        If sPayCode = "621" Then
            If Len(oPayment.Text_E_Statement) > 0 Then
                oPayment.REF_Own = oPayment.Text_E_Statement
            End If
        End If
        If Left(oPayment.BANK_I_SWIFTCode, 6) <> "DNBANO" Then
            sLine = sLine & StrDup(11, "0")
        Else
            'I_Account (11)
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        End If
        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Payment identification (6)
        sLine = sLine & PadRight(oPayment.Payment_ID, 6, " ")

        'Payment date (6)
        If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateAll Then
            oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, "NO", 0))
        End If
        If StringToDate(oPayment.DATE_Payment) <= Date.Today Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateDue Then
                oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, "NO", 0))
            End If
        End If
        sLine = sLine & VB.Right(oPayment.DATE_Payment, 6)

        'Reference, timestamp (30)
        sLine = sLine & VB.Left(Format(Now, "yyyyMMdd_HHmmss") & VB.Space(30), 30)

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Beneficiary account (11)
        sLine = sLine & "00000000000"

        ' With CtrlAccount, an invalid beneficiary account raises error 35047, even though this
        ' record writes a zero account.
        If oPayment.VB_Profile.FileSetups(iFormat_ID).CtrlAccount Then
            If Not CheckAccountNoNOR(oPayment.E_Account) Then
                sErrorString = LRS(35047, oPayment.E_Account, "TelepayPlus", Nothing)
                sErrorString = sErrorString & vbCrLf & vbCrLf & LRS(35001, Nothing, Nothing, Nothing) & sImportFilename
                sErrorString = sErrorString & vbCrLf & LRS(35030, Nothing, Nothing, Nothing) & oPayment.I_Account
                sErrorString = sErrorString & vbCrLf & LRS(35032, Nothing, Nothing, Nothing) & oPayment.REF_Own
                sErrorString = sErrorString & vbCrLf & LRS(35002, Nothing, Nothing, Nothing) & CStr(oPayment.MON_InvoiceAmount / 100)
                sErrorString = sErrorString & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & oPayment.E_Account
                sErrorString = sErrorString & vbCrLf & LRS(35003, Nothing, Nothing, Nothing) & oPayment.E_Name
                Err.Raise(35047, , sErrorString)
            End If
        End If

        'Name (30)
        sLine = sLine & VB.Space(30)
        'Address 1 (30)
        sLine = sLine & VB.Space(30)
        'Address 2 (30)
        sLine = sLine & VB.Space(30)
        'Zip code (4)
        sLine = sLine & "0000"
        'City (26)
        sLine = sLine & VB.Space(26)

        'Amount (15)
        sLine = sLine & StrDup(15, "0")

        'Payment code (3)
        sLine = sLine & sPayCode

        'Transaction type (1)
        If oPayment.PayType = "S" Then
            sLine = sLine & "L"
        Else
            sLine = sLine & "M"
        End If

        'Cancellation (1)
        If oPayment.Cancel = True Then
            sLine = sLine & "S"
        Else
            sLine = sLine & VB.Space(1)
        End If

        'Transferred amount (15)
        If oPayment.StatusCode <> "02" Then
            sLine = sLine & StrDup(15, "0")
        Else
            sLine = sLine & PadLeft(Str(nTransferredAmount), 15, "0")
        End If

        'Client (5)
        If Len(oPayment.I_Client) > 0 Then
            sLine = sLine & PadRight(oPayment.I_Client, 5, " ")
        Else
            sLine = sLine & StrDup(5, "0")
        End If

        'Value date (6)
        If oPayment.DATE_Value = "19900101" Or oPayment.StatusCode = "00" Then
            'No date, set a zerostring
            sLine = sLine & StrDup(6, "0")
        Else
            sLine = sLine & VB.Right(oPayment.DATE_Value, 6)
        End If

        'Zeros (6)
        If oPayment.StatusCode = "00" Then
            sLine = sLine & StrDup(6, "0")
        Else
            sLine = sLine & StrDup(6, "0")
        End If

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Not used (9)
        sLine = sLine & VB.Space(9)

        'Not used (10)
        sLine = sLine & VB.Space(10)

        'Not used (15)
        sLine = sLine & VB.Space(15)

        'SWIFT address of the payers bank (11)
        sLine = sLine & PadRight(oPayment.BANK_I_SWIFTCode, 11, " ")

        'Payers account (35)
        sLine = sLine & PadRight(oPayment.I_Account, 35, " ")

        'Not used (11)
        sLine = sLine & VB.Space(11)

        'Not used (35)
        sLine = sLine & VB.Space(35)

        'Not used (15)
        sLine = sLine & VB.Space(15)

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Currency (3)
        sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")

        'Payment code
        sLine = sLine & bbGetPayCodeTelepayPlus(oPayment, "M")

        'Not used (9)
        sLine = sLine & VB.Space(9)

        'Reference, timestamp (35)
        sLine = sLine & PadRight(Format(Now, "yyyyMMdd_HHmmss"), 35, " ")

        'Country code (2)
        sLine = sLine & PadRight(oPayment.E_CountryCode, 2, " ")

        'Not used (132)
        sLine = sLine & VB.Space(132)

        'End-to-end reference (35)
        If Not EmptyString(oPayment.REF_EndToEnd) Then
            sLine = sLine & PadRight(oPayment.REF_EndToEnd, 35, " ")
        Else
            sLine = sLine & PadRight(Format(Now, "yyyyMMdd_HHmmss"), 35, " ")
        End If

        '(2)
        sLine = sLine & "IN"

        'Reference, timestamp (35)
        sLine = sLine & PadRight(Format(Now, "yyyyMMdd_HHmmss"), 35, " ")

        'National bank code (15)
        Select Case oPayment.BANK_BranchType

            Case valdeNia.BabelFiles.BankBranchType.Fedwire
                sLine = sLine & PadRight("FW" & oPayment.BANK_BranchNo, 15, " ")

            Case valdeNia.BabelFiles.BankBranchType.SortCode
                sLine = sLine & PadRight("SC" & oPayment.BANK_BranchNo, 15, " ")

            Case valdeNia.BabelFiles.BankBranchType.Bankleitzahl
                sLine = sLine & PadRight("BL" & oPayment.BANK_BranchNo, 15, " ")

            Case valdeNia.BabelFiles.BankBranchType.Chips
                sLine = sLine & PadRight("CH" & oPayment.BANK_BranchNo, 15, " ")

            Case valdeNia.BabelFiles.BankBranchType.CC
                sLine = sLine & PadRight("CC" & oPayment.BANK_BranchNo, 15, " ")

            Case Else 'None
                sLine = sLine & PadRight(oPayment.BANK_BranchNo, 15, " ")

        End Select

        'Reserved (87)
        sLine = sLine & VB.Space(87)

        WriteBETFOR21Mass = UCase(sLine)

    End Function
    Private Function WriteBETFOR35(ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, ByVal bMassPayment As Boolean) As String

        Dim sLine As String

        sLine = vbNullString
        sLine = ApplicationHeader(False, oPayment.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR35"
        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If
        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Payment identification (6)
        'Ultimate payer name (35)
        sLine = sLine & PadRight(oPayment.Payment_ID, 6, " ")
        sLine = sLine & PadRight(oPayment.UltimateI_Name, 35, " ")

        'Not used (205)
        sLine = sLine & VB.Space(205)

        If Not bMassPayment Then
            sLine = sLine & PadRight(oPayment.UltimateE_Name, 35, " ")
        Else
            sLine = sLine & VB.Space(35)
        End If

        'Not used (97)
        sLine = sLine & VB.Space(97)

        'Beneficiary name (35)
        sLine = sLine & PadRight(oPayment.E_Name, 35, " ")

        'Address (3 * 35)
        sLine = sLine & PadRight(oPayment.E_Adr1, 35, " ")
        sLine = sLine & PadRight(oPayment.E_Adr2, 35, " ")
        If Not EmptyString(oPayment.E_City) Then
            sLine = sLine & PadRight(oPayment.E_City, 35, " ")
        Else
            sLine = sLine & PadRight(oPayment.E_Adr3, 35, " ")
        End If

        'Ultimate payer name, long (140)
        sLine = sLine & PadRight(oPayment.UltimateI_Name, 140, " ")
        'Not used (68)
        sLine = sLine & VB.Space(68)

        WriteBETFOR35 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Bank-details record written right after a domestic BETFOR21. It carries the beneficiary bank
    ''' and correspondent bank, the charge choices, the deal and forward contract details, and the
    ''' notification fields. The finished record is upper-cased.
    ''' </summary>
    Private Function WriteBETFOR36(ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String) As String

        Dim sLine As String

        sLine = vbNullString
        sLine = ApplicationHeader(False, oPayment.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR36"
        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If
        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Payment_ID (6)
        sLine = sLine & PadRight(oPayment.Payment_ID, 6, " ")

        sLine = sLine & PadRight(oPayment.BANK_Name, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_Adr1, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_Adr2, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_Adr3, 35, " ")
        If Len(oPayment.BANK_CountryCode) = 2 Then
            sLine = sLine & oPayment.BANK_CountryCode
        Else
            sLine = sLine & "  "
        End If
        sLine = sLine & PadRight(oPayment.BANK_NameAddressCorrBank1, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_NameAddressCorrBank2, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_NameAddressCorrBank3, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_NameAddressCorrBank4, 35, " ")

        Select Case oPayment.BANK_BranchNoCorrBank

            Case 2 'vbBabel.BabelFiles.BankBranchType.Fedwire
                oPayment.BANK_BranchNoCorrBank = "FW" & oPayment.BANK_BranchNo

            Case 3 ' vbBabel.BabelFiles.BankBranchType.SortCode
                oPayment.BANK_BranchNoCorrBank = "SC" & oPayment.BANK_BranchNo

            Case 4 'vbBabel.BabelFiles.BankBranchType.Bankleitzahl
                oPayment.BANK_BranchNoCorrBank = "BL" & oPayment.BANK_BranchNo

            Case 5 'vbBabel.BabelFiles.BankBranchType.Chips
                oPayment.BANK_BranchNoCorrBank = "CH" & oPayment.BANK_BranchNo

            Case 10 'vbBabel.BabelFiles.BankBranchType.CC
                oPayment.BANK_BranchNoCorrBank = "CC" & oPayment.BANK_BranchNo

            Case Else 'None

        End Select
        sLine = sLine & PadRight(oPayment.BANK_BranchNoCorrBank, 23, " ")
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCodeCorrBank, 11, " ")
        ' Charges abroad and at home are each written as OUR when the payer bears them and BEN
        ' otherwise.
        If oPayment.MON_ChargeMeAbroad Then
            sLine = sLine & "OUR"
        Else
            sLine = sLine & "BEN"
        End If
        If oPayment.MON_ChargeMeDomestic Then
            sLine = sLine & "OUR"
        Else
            sLine = sLine & "BEN"
        End If
        sLine = sLine & PadRight(oPayment.ERA_DealMadeWith, 35, " ")
        sLine = sLine & PadRight(oPayment.ERA_ExchRateAgreed, 8, " ")
        sLine = sLine & PadRight(oPayment.FRW_ForwardContractNo, 20, " ")
        sLine = sLine & PadRight(oPayment.NOTI_NotificationType, 1, " ")
        sLine = sLine & PadRight(oPayment.NOTI_NotificationAttention, 100, " ")
        sLine = sLine & PadRight(oPayment.NOTI_NotificationMessageToBank, 140, " ")
        ' A notification type longer than one character is written in front of the ident in the
        ' 30-character field.
        If Len(oPayment.NOTI_NotificationType) > 1 Then
            sLine = sLine & PadRight(oPayment.NOTI_NotificationType & oPayment.NOTI_NotificationIdent, 30, " ")
        Else
            sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
        End If
        sLine = sLine & PadRight(oPayment.BANK_CountryCodeCorrBank, 2, " ")

        sLine = sLine & VB.Space(62) 'Not used (62)

        WriteBETFOR36 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Invoice line of a domestic payment, in one of three text layouts: structured with a
    ''' Unique_Id (120 spaces plus a 27-character reference), structured with only an invoice number
    ''' (147 spaces), or free text taken from index iCount, up to three 40-character lines. iCount
    ''' is ByRef, so the caller's text loop sees how far this record got. bForceText forces the
    ''' free-text layout.
    ''' </summary>
    Private Function WriteBETFOR23(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal iSerialNo As Double, ByRef iCount As Integer, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, ByVal iFormat_ID As Integer, ByVal bForceText As Boolean) As String

        Dim sLine As String
        Dim i As Integer
        Dim bStructuredPayment As Boolean
        Dim sErrorString As String

        iNoOfBETFOR22_23 = iNoOfBETFOR22_23 + 1
        If iNoOfBETFOR22_23 > 999 Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).RejectWrong Then
                sErrorString = LRS(35043, oPayment.MON_InvoiceCurrency, "TelepayPlus", Nothing)
                sErrorString = sErrorString & vbCrLf & vbCrLf & LRS(35001, Nothing, Nothing, Nothing) & sImportFilename
                sErrorString = sErrorString & vbCrLf & LRS(35030, Nothing, Nothing, Nothing) & oPayment.I_Account
                sErrorString = sErrorString & vbCrLf & LRS(35032, Nothing, Nothing, Nothing) & oPayment.REF_Own
                sErrorString = sErrorString & vbCrLf & LRS(35002, Nothing, Nothing, Nothing) & CStr(oPayment.MON_InvoiceAmount / 100)
                sErrorString = sErrorString & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & oPayment.E_Account
                sErrorString = sErrorString & vbCrLf & LRS(35003, Nothing, Nothing, Nothing) & oPayment.E_Name
                Err.Raise(35043, , sErrorString)
            End If
        End If

        sLine = vbNullString
        sLine = ApplicationHeader(False, oInvoice.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR23"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If
        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Invoice_ID (6)
        If oInvoice.StatusCode = "00" Then
            sLine = sLine & VB.Space(6)
        Else
            sLine = sLine & PadRight(oInvoice.Invoice_ID, 6, " ")
        End If

        ' iCount is counted here and in the calling function, and is passed ByRef
        i = 0
        If Not EmptyString(oInvoice.Unique_Id) And Not bForceText Then
            'Structured payment - Unique_Id is filled
            sLine = sLine & VB.Space(120)
            ' For accounts outside NO, SE and FI, the first two characters of the Unique_Id are
            ' dropped. Example: 71ABC is written as ABC.
            If oPayment.BANK_AccountCountryCode <> "NO" And oPayment.BANK_AccountCountryCode <> "SE" And oPayment.BANK_AccountCountryCode <> "FI" Then
                sLine = sLine & PadRight(Mid(oInvoice.Unique_Id, 3), 27, " ")
            Else
                sLine = sLine & PadRight(oInvoice.Unique_Id, 27, " ")
            End If
            ' A Unique_Id starting with 75 leaves iCount unchanged. Any other one sets it to the
            ' free-text count + 2, which ends the caller's text loop and, with three or more free
            ' texts, makes iCount exceed 4, so the amount is written as zeros.
            If Left(oInvoice.Unique_Id, 2) = "75" Then
            Else
                iCount = oInvoice.Freetexts.Count + 2
            End If
            bStructuredPayment = True
        Else
            If Not EmptyString(oInvoice.InvoiceNo) And Not bForceText Then
                sLine = sLine & VB.Space(147)
                bStructuredPayment = True
            Else
                'Freetext
                If Not (oInvoice.Freetexts.Count < iCount) Then
                    ' Each pass places the text at iCount, cut or padded to 40 characters, as long
                    ' as one is left. PadLine then fills the line to 227 characters, the end of
                    ' the 147-character text area that starts after the first 80 characters when
                    ' the header is 40.
                    For i = 1 To 3
                        If Not (oInvoice.Freetexts.Count < iCount) Then
                            sLine = sLine & PadRight(VB.Left(oInvoice.Freetexts.Item(iCount).Text, 40), 40, " ")
                            iCount = iCount + 1
                            iNoOfTextLinesInBETFOR23 = iNoOfTextLinesInBETFOR23 + 1
                        End If
                    Next i
                    sLine = PadLine(sLine, 227, " ")
                    If iNoOfTextLinesInBETFOR23 > 25 Then
                        If oPayment.VB_Profile.FileSetups(iFormat_ID).RejectWrong Then
                            sErrorString = LRS(35045, oPayment.MON_InvoiceCurrency, "TelepayPlus", Nothing)
                            sErrorString = sErrorString & vbCrLf & vbCrLf & LRS(35001, Nothing, Nothing, Nothing) & sImportFilename
                            sErrorString = sErrorString & vbCrLf & LRS(35030, Nothing, Nothing, Nothing) & oPayment.I_Account
                            sErrorString = sErrorString & vbCrLf & LRS(35032, Nothing, Nothing, Nothing) & oPayment.REF_Own
                            sErrorString = sErrorString & vbCrLf & LRS(35002, Nothing, Nothing, Nothing) & CStr(oPayment.MON_InvoiceAmount / 100)
                            sErrorString = sErrorString & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & oPayment.E_Account
                            sErrorString = sErrorString & vbCrLf & LRS(35003, Nothing, Nothing, Nothing) & oPayment.E_Name
                            Err.Raise(35045, , sErrorString)
                        End If
                    End If
                Else
                    ' With no free text left at iCount, the text area is a single dot followed by
                    ' 146 spaces.
                    sLine = sLine & "." & VB.Space(146)
                End If
                bStructuredPayment = False
            End If
        End If

        ' Once a payment has one line, every later line must keep the same structured or free-text
        ' kind; a mix raises error 35042 under RejectWrong.
        If iStructuredPayment > -1 Then
            If (iStructuredPayment = 0 And bStructuredPayment) Or (iStructuredPayment = 1 And Not bStructuredPayment) Then
                ' Mix of structured and unstructured invoices in the same payment
                If oPayment.VB_Profile.FileSetups(iFormat_ID).RejectWrong Then
                    sErrorString = LRS(35042, oPayment.MON_InvoiceCurrency, "TelepayPlus", Nothing)
                    sErrorString = sErrorString & vbCrLf & vbCrLf & LRS(35001, Nothing, Nothing, Nothing) & sImportFilename
                    sErrorString = sErrorString & vbCrLf & LRS(35030, Nothing, Nothing, Nothing) & oPayment.I_Account
                    sErrorString = sErrorString & vbCrLf & LRS(35032, Nothing, Nothing, Nothing) & oPayment.REF_Own
                    sErrorString = sErrorString & vbCrLf & LRS(35002, Nothing, Nothing, Nothing) & CStr(oPayment.MON_InvoiceAmount / 100)
                    sErrorString = sErrorString & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & oPayment.E_Account
                    sErrorString = sErrorString & vbCrLf & LRS(35003, Nothing, Nothing, Nothing) & oPayment.E_Name
                    Err.Raise(35042, , sErrorString)
                End If
            End If
        End If
        If bStructuredPayment Then
            ' Store info about the structured status. All lines shall be like this
            iStructuredPayment = 1
        Else
            iStructuredPayment = 0
        End If
        'Own reference (30)
        sLine = sLine & VB.Left(oInvoice.REF_Own & VB.Space(30), 30)

        'Invoice amount (15)
        If VB.Left(oInvoice.Unique_Id, 2) = "75" And Not bStructuredPayment Then
            sLine = sLine & New String("0"c, 15)
        ElseIf iCount > 4 Then
            sLine = sLine & New String("0"c, 15)
        Else
            If oPayment.ToOwnAccount Then
                sLine = sLine & New String("0"c, 15)
            Else
                sLine = sLine & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
            End If
        End If

        'Debit/Credit (1)
        If iCount > 4 Then
            sLine = sLine & "D"
        ElseIf oInvoice.MON_InvoiceAmount < 0 Then
            sLine = sLine & "K"
        Else
            sLine = sLine & "D"
        End If

        'Invoice number (20)
        If Len(Trim(oInvoice.InvoiceNo)) > 0 And Len(Trim(oInvoice.Unique_Id)) = 0 Then
            sLine = sLine & PadRight(oInvoice.InvoiceNo, 20, " ")
        Else
            sLine = sLine & VB.Space(20)
        End If
        'Serial number (3)
        If oInvoice.StatusCode = "00" Then
            sLine = sLine & "000"
        ElseIf oInvoice.StatusCode = vbNullString Then
            If bFileFromBank Then
                sLine = sLine & PadLeft(Str(iSerialNo), 3, "0")
            Else
                sLine = sLine & "000"
            End If
        Else
            sLine = sLine & PadLeft(Str(iSerialNo), 3, "0")
        End If

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'Customer number (15)
        If Len(Trim(oInvoice.CustomerNo)) > 0 And Len(Trim(oInvoice.Unique_Id)) = 0 Then
            sLine = sLine & PadRight(oInvoice.CustomerNo, 15, " ")
        Else
            sLine = sLine & VB.Space(15)
        End If
        'Invoice date (8)
        sLine = sLine & PadRight(oInvoice.InvoiceDate, 8, " ")

        'Not used (6)
        sLine = sLine & VB.Space(6)

        'Not used (132)
        sLine = sLine & VB.Space(132)

        'Not used (342)
        sLine = sLine & VB.Space(342)

        WriteBETFOR23 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Detail line of a mass payment, one per invoice. It adds one to iNoOfBETFOR22_23 and raises
    ''' error 35044 above 9999 under RejectWrong. The line carries the beneficiary account, name,
    ''' absolute amount, bank code, end-to-end reference, joined free texts up to 140 characters and
    ''' the beneficiary address. The finished record is upper-cased.
    ''' </summary>
    Private Function WriteBETFOR22(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal iSerialNo As Double, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, ByVal iFormat_ID As Integer) As String

        Dim sLine As String
        Dim sText As String
        Dim oFreeText As Freetext
        Dim sErrorString As String

        iNoOfBETFOR22_23 = iNoOfBETFOR22_23 + 1
        If iNoOfBETFOR22_23 > 9999 Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).RejectWrong Then
                sErrorString = LRS(35044, oPayment.MON_InvoiceCurrency, "TelepayPlus", Nothing)
                sErrorString = sErrorString & vbCrLf & vbCrLf & LRS(35001, Nothing, Nothing, Nothing) & sImportFilename
                sErrorString = sErrorString & vbCrLf & LRS(35030, Nothing, Nothing, Nothing) & oPayment.I_Account
                sErrorString = sErrorString & vbCrLf & LRS(35032, Nothing, Nothing, Nothing) & oPayment.REF_Own
                sErrorString = sErrorString & vbCrLf & LRS(35002, Nothing, Nothing, Nothing) & CStr(oPayment.MON_InvoiceAmount / 100)
                sErrorString = sErrorString & vbCrLf & LRS(35031, Nothing, Nothing, Nothing) & oPayment.E_Account
                sErrorString = sErrorString & vbCrLf & LRS(35003, Nothing, Nothing, Nothing) & oPayment.E_Name
                Err.Raise(35044, , sErrorString)
            End If
        End If
        sLine = vbNullString
        sLine = ApplicationHeader(False, oInvoice.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR22"
        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If

        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")
        If oInvoice.StatusCode = "00" Then
            sLine = sLine & VB.Space(6)
        Else
            'Invoice_ID (6)
            sLine = sLine & PadLeft(oInvoice.Invoice_ID, 6, " ")
        End If

        'Beneficiary account (11)
        If oPayment.BANK_CountryCode = "NO" Then
            sLine = sLine & PadRight(oPayment.E_Account, 11, " ")
        Else
            sLine = sLine & StrDup(11, "0")
        End If

        'Beneficiary name (30)
        sLine = sLine & PadRight(oPayment.E_Name, 30, " ")

        'Amount (15)
        sLine = sLine & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        'Cancellation (1)
        If oPayment.Cancel Then
            sLine = sLine & "S"
        Else
            sLine = sLine & VB.Space(1)
        End If

        'Own reference (35)
        sLine = sLine & VB.Left(oInvoice.REF_Own & VB.Space(35), 35)

        'Not used (110)
        sLine = sLine & VB.Space(110)

        'Extra1 (10)
        sLine = sLine & PadRight(oInvoice.Extra1, 10, " ")

        'Serial number (4)
        If oInvoice.StatusCode = "00" Or Len(Trim(oInvoice.StatusCode)) = 0 Then
            sLine = sLine & "0000"
        Else
            sLine = sLine & PadLeft(Str(iSerialNo), 4, "0")
        End If

        'Reserved (1)
        sLine = sLine & VB.Space(1)
        'Reserved (23)
        sLine = sLine & VB.Space(23)
        'Reserved (2)
        sLine = sLine & VB.Space(2)

        'Purpose code (4)
        sLine = sLine & PadRight(oPayment.PurposeCode, 4, " ")

        'Bank code or SWIFT address (11)
        If (oPayment.BANK_CountryCode = "GB" Or oPayment.BANK_CountryCode = "JE" Or oPayment.BANK_CountryCode = "GG" Or oPayment.BANK_CountryCode = "IM" Or oPayment.BANK_CountryCode = "GI") And Not EmptyString(oPayment.BANK_BranchNo) Then
            sLine = sLine & PadRight("SC" & Replace(oPayment.BANK_BranchNo, "SC", ""), 11, " ")
        ElseIf oPayment.BANK_CountryCode = "SG" And Not EmptyString(oPayment.BANK_BranchNo) Then
            sLine = sLine & PadRight(oPayment.BANK_BranchNo, 11, " ")
        Else
            sLine = sLine & PadRight(oPayment.BANK_SWIFTCode, 11, " ")
        End If
        'Beneficiary account (35)
        sLine = sLine & PadRight(oPayment.E_Account, 35, " ")

        'Not used (1)
        sLine = sLine & VB.Space(1)

        'End-to-end reference (35)
        sLine = sLine & PadRight(oPayment.REF_EndToEnd, 35, " ")

        For Each oFreeText In oInvoice.Freetexts
            sText = sText & Trim(oFreeText.Text)
        Next oFreeText

        'Freetext (140)
        sLine = sLine & PadRight(sText, 140, " ")
        sLine = sLine & VB.Space(12)

        'Beneficiary address
        sLine = sLine & PadRight(oPayment.E_Adr1, 35, " ")
        sLine = sLine & PadRight(oPayment.E_Adr2, 16, " ")
        If EmptyString(oPayment.E_City) And Not EmptyString(oPayment.E_Adr3) Then
            sLine = sLine & PadRight(oPayment.E_Adr3, 35, " ")
        Else
            sLine = sLine & PadRight(oPayment.E_City, 35, " ")
        End If
        sLine = sLine & PadRight(oPayment.E_Zip, 9, " ")
        sLine = sLine & PadRight(oPayment.E_CountryCode, 2, " ")

        'Ultimate beneficiary name (35)
        sLine = sLine & PadRight(oPayment.UltimateE_Name, 35, " ")

        'Not used (35)
        sLine = sLine & VB.Space(35)
        'Not used (16)
        sLine = sLine & VB.Space(16)
        'Not used (35)
        sLine = sLine & VB.Space(35)
        'Not used (9)
        sLine = sLine & VB.Space(9)
        'Not used (2)
        sLine = sLine & VB.Space(2)

        'Not used (11)
        sLine = sLine & VB.Space(11)

        WriteBETFOR22 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Closing record of an envelope. The header is built as a trailer, so its transaction code
    ''' follows bLastWasTKIO or bDomestic. The count field is nBETFORnumber + 1 to include the
    ''' trailer itself. Example: BETFOR00 and five detail records give an nNoOfBETFOR of 6 and a
    ''' count of 7. The record is padded to 320 and then given 480 spaces, 800 in all.
    ''' </summary>
    Private Function WriteBETFOR99(ByVal oBatch As Batch, ByVal nBETFORnumber As Double, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, ByVal sVersion As String) As String

        Dim sLine As String

        'FIXED Part
        sLine = vbNullString
        If bLastWasTKIO Then
            sLine = ApplicationHeader(False, oBatch.StatusCode, True, True)
        Else
            sLine = ApplicationHeader(False, oBatch.StatusCode, True)
        End If

        'Transaction indicator (4)
        sLine = sLine & "BETFOR99"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'Not used (11)
        sLine = sLine & VB.Space(11)

        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Not used (6)
        sLine = sLine & VB.Space(6)

        'Production date - MMDD (4)
        If oBatch.DATE_Production <> "19900101" Then
            sLine = sLine & VB.Right(oBatch.DATE_Production, 4)
        Else
            sLine = sLine & VB.Format(Now(), "MMdd")
        End If

        'Not used (4)
        sLine = sLine & VB.Space(4)

        'Not used (15)
        sLine = sLine & VB.Space(15)

        'No of BETFOR records in the batch (5)
        sLine = sLine & PadLeft(Str(nBETFORnumber + 1), 5, "0")

        'Not used (163)
        sLine = sLine & VB.Space(163)

        'Not used (4)
        sLine = sLine & VB.Space(4)
        'Not used (1)
        sLine = sLine & VB.Space(1)
        'Not used (1)
        sLine = sLine & VB.Space(1)
        'Not used (1)
        sLine = sLine & VB.Space(1)
        'Not used (18)
        sLine = sLine & VB.Space(18)

        'Program version (16)
        sLine = sLine & PadRight("PELNOVIKP" & Replace(sVersion, ".", ""), 16, " ")
        'Fill to 320
        sLine = PadRight(sLine, 320, " ")

        'Reserved (480)
        sLine = sLine & VB.Space(480)

        WriteBETFOR99 = sLine

    End Function
    ''' <summary>
    ''' Public so other code can build or step back the same header. A status of -1 only takes one
    ''' off nHeaderSeqNo and returns an empty string. Every other call moves the counter, fills an
    ''' empty status from bFileFromBank and chooses the transaction code from the module flags, so
    ''' these must be set for the record being built.
    ''' </summary>
    Public Function ApplicationHeader(ByVal bFirstLine As Boolean, ByVal sStatusCode As String, Optional ByVal bISBetfor99 As Boolean = False, Optional ByVal TKIOfor99 As Boolean = False) As String

        ' Builds the application header:
        ' "AH2" + statuscode + transaction code + date + sequence number + 8 spaces + 11 spaces + "10"
        If sStatusCode = "-1" Then
            ' Used when a totaly empty BETFOR99 should be written
            nHeaderSeqNo = nHeaderSeqNo - 1
            ApplicationHeader = vbNullString
        Else
            If bFirstLine Then
                nHeaderSeqNo = 1
            Else
                nHeaderSeqNo = nHeaderSeqNo + 1 'Seqnr
            End If

            If sStatusCode = vbNullString Then
                If bFileFromBank Then
                    sStatusCode = "02"
                Else
                    sStatusCode = "00"
                End If
            End If

            ApplicationHeader = vbNullString
            ApplicationHeader = "AH2"
            ApplicationHeader = ApplicationHeader & sStatusCode
            If sStatusCode = "00" Then
                If bISBetfor99 Then
                    If TKIOfor99 Then
                        ApplicationHeader = ApplicationHeader & "TKIO"
                    Else
                        If bDomestic Then
                            ApplicationHeader = ApplicationHeader & "TKII"
                        Else
                            ApplicationHeader = ApplicationHeader & "TKIU"
                        End If
                    End If
                Else
                    If bCurrentIsTKIO Then
                        ApplicationHeader = ApplicationHeader & "TKIO"
                    Else
                        If bDomestic Then
                            ApplicationHeader = ApplicationHeader & "TKII"
                        Else
                            ApplicationHeader = ApplicationHeader & "TKIU"
                        End If
                    End If
                End If
            Else
                If bISBetfor99 Then
                    If TKIOfor99 Then
                        ApplicationHeader = ApplicationHeader & "TKRO"
                    Else
                        If bDomestic Then
                            ApplicationHeader = ApplicationHeader & "TKRI"
                        Else
                            ApplicationHeader = ApplicationHeader & "TKRU"
                        End If
                    End If
                Else
                    If bCurrentIsTKIO Then
                        ApplicationHeader = ApplicationHeader & "TKRO"
                    Else
                        If bDomestic Then
                            ApplicationHeader = ApplicationHeader & "TKRI"
                        Else
                            ApplicationHeader = ApplicationHeader & "TKRU"
                        End If
                    End If
                End If
            End If
            ' A blank sTransDate, before any batch has set it, falls back to today's MMdd.
            If Trim(sTransDate) = vbNullString Then
                'If no batch created or date missing
                ApplicationHeader = ApplicationHeader & Format(Now, "MMdd")
            Else
                ApplicationHeader = ApplicationHeader & sTransDate
            End If
            ApplicationHeader = ApplicationHeader & PadLeft(Str(nHeaderSeqNo), 6, "0") 'Sequence number
            ApplicationHeader = ApplicationHeader & VB.Space(8)
            ApplicationHeader = ApplicationHeader & VB.Space(11)
            ApplicationHeader = ApplicationHeader & "10"
        End If

    End Function
    ''' <summary>
    ''' Cuts the record into ten consecutive 80-character pieces covering positions 1 to 800. With
    ''' bUnix each piece ends with LF, otherwise the stream's own WriteLine ends the line. It then
    ''' adds one to both the caller's BETFOR count and its sequence number, and the sequence number
    ''' wraps from 9999 to 0.
    ''' </summary>
    Private Function WriteLine(ByVal sLine As String, ByRef nNoOfBETFOR As Double, ByRef nSequenceNoTotal As Double, ByVal bUnix As Boolean) As Boolean
        '-----------------------------------
        'This function writes to disk
        '-----------------------------------
        'Writes records of length 80 to file
        '-----------------------------------
        If bUnix Then
            oFile.Write(VB.Mid(sLine, 1, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 81, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 161, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 241, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 321, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 401, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 481, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 561, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 641, 80) & vbLf)
            oFile.Write(VB.Mid(sLine, 721, 80) & vbLf)
        Else
            oFile.WriteLine(VB.Mid(sLine, 1, 80))
            oFile.WriteLine(VB.Mid(sLine, 81, 80))
            oFile.WriteLine(VB.Mid(sLine, 161, 80))
            oFile.WriteLine(VB.Mid(sLine, 241, 80))
            oFile.WriteLine(VB.Mid(sLine, 321, 80))
            oFile.WriteLine(VB.Mid(sLine, 401, 80))
            oFile.WriteLine(VB.Mid(sLine, 481, 80))
            oFile.WriteLine(VB.Mid(sLine, 561, 80))
            oFile.WriteLine(VB.Mid(sLine, 641, 80))
            oFile.WriteLine(VB.Mid(sLine, 721, 80))
        End If
        nNoOfBETFOR = nNoOfBETFOR + 1
        nSequenceNoTotal = nSequenceNoTotal + 1
        If nSequenceNoTotal > 9999 Then
            nSequenceNoTotal = 0
        End If

    End Function
    ''' <summary>
    ''' Sets the most detail records one payment record may carry, by payment type, bank country and
    ''' reference kind. Example: a DK structured payment whose first Unique_Id starts with 73 or 75
    ''' allows 41, and an FI structured payment allows 9 when any invoice is negative and 1
    ''' otherwise. For CA and AU banks, the LOCALLOW, LOCALHIGH and LOCALCHECK pay types override
    ''' the result with 1, 4 and 4.
    ''' </summary>
    Private Function CalculateMaxNoOfInvoices(ByVal oPayment As Payment) As Integer

        Dim iMaxNumberOfBBRecs As Integer = 1
        Dim nNoOfNeg As Integer
        Dim oInvoice As Invoice

        ' Find max no of detail records pr. payment

        If oPayment.PayType = "I" And Not oPayment.BANK_I_Domestic Then
            ' International payments that are not domestic allow 4 when IsSEPAPayment accepts
            ' them, 999 for NO accounts and 4 for all others.
            If IsSEPAPayment(oPayment, "", True, False) Then
                iMaxNumberOfBBRecs = 4
            ElseIf oPayment.BANK_AccountCountryCode = "NO" Then
                iMaxNumberOfBBRecs = 999
            Else
                iMaxNumberOfBBRecs = 4
            End If
        ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then
            'Mass payment
            If oPayment.BANK_CountryCode = "GB" Then
                iMaxNumberOfBBRecs = 9999
            ElseIf oPayment.BANK_CountryCode = "SG" Then
                iMaxNumberOfBBRecs = 9999
            Else
                iMaxNumberOfBBRecs = 9999
            End If
        ElseIf IsOCR(oPayment.PayCode) Or oPayment.Structured Then
            ' Structured payments
            If oPayment.BANK_CountryCode = "SE" Then
                iMaxNumberOfBBRecs = 1
            ElseIf oPayment.BANK_CountryCode = "NO" Then
                iMaxNumberOfBBRecs = 1
            ElseIf oPayment.BANK_CountryCode = "FI" Then
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MON_InvoiceAmount < 0 Then
                        nNoOfNeg = nNoOfNeg + 1
                    End If
                Next oInvoice
                If nNoOfNeg > 0 Then
                    iMaxNumberOfBBRecs = 9
                Else
                    iMaxNumberOfBBRecs = 1
                End If

            ElseIf oPayment.BANK_CountryCode = "DK" Then
                Select Case Left(oPayment.Invoices.Item(1).Unique_Id, 2)
                    Case "71"
                        iMaxNumberOfBBRecs = 1 'Only one invoice pr. payment
                    Case "73"
                        iMaxNumberOfBBRecs = 41
                    Case "75"
                        iMaxNumberOfBBRecs = 41
                    Case "01"
                        iMaxNumberOfBBRecs = 2
                    Case "04"
                        iMaxNumberOfBBRecs = 1
                    Case Else
                        iMaxNumberOfBBRecs = 1
                End Select
            Else
                iMaxNumberOfBBRecs = 1
            End If
        Else
            'Freetext payment
            If oPayment.BANK_CountryCode = "NO" Then
                iMaxNumberOfBBRecs = 1
            ElseIf oPayment.BANK_CountryCode = "SE" Then
                iMaxNumberOfBBRecs = 1
            ElseIf oPayment.BANK_CountryCode = "DK" Then
                iMaxNumberOfBBRecs = 41
            ElseIf oPayment.BANK_CountryCode = "SG" Then
                iMaxNumberOfBBRecs = 4
            ElseIf oPayment.BANK_CountryCode = "US" Then
                iMaxNumberOfBBRecs = 4
            ElseIf oPayment.BANK_CountryCode = "GB" Then
                iMaxNumberOfBBRecs = 4
            ElseIf IsSEPAPayment(oPayment, "", True, False) Then
                iMaxNumberOfBBRecs = 2
            Else
                iMaxNumberOfBBRecs = 2
            End If
        End If

        If oPayment.BANK_CountryCode = "CA" Or oPayment.BANK_CountryCode = "AU" Then
            If oPayment.DnBNORTBIPayType = "LOCALLOW" Then
                iMaxNumberOfBBRecs = 1
            ElseIf oPayment.DnBNORTBIPayType = "LOCALHIGH" Then
                iMaxNumberOfBBRecs = 4
            ElseIf oPayment.DnBNORTBIPayType = "LOCALCHECK" Then
                iMaxNumberOfBBRecs = 4
            End If
        End If

        Return iMaxNumberOfBBRecs

    End Function
    ''' <summary>
    ''' Extra record written after a mass payment's BETFOR22 when the names are too long for that
    ''' record's 30- and 35-character fields. It carries E_Name and UltimateE_Name in 140-character
    ''' fields. The finished record is upper-cased.
    ''' </summary>
    Private Function WriteBETFOR42(ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String) As String

        Dim sLine As String

        sLine = vbNullString
        sLine = ApplicationHeader(False, oPayment.StatusCode)

        'Transaction indicator (4)
        sLine = sLine & "BETFOR42"

        'Enterprise number (11)
        If Len(sCompanyNo) <> 0 Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        'I_Account (11)
        If Left(oPayment.BANK_I_SWIFTCode, 6) = "DNBANO" Then
            sLine = sLine & PadRight(oPayment.I_Account, 11, "0")
        Else
            sLine = sLine & StrDup(11, "0")
        End If
        'Transfer Sequence no identification - 4 Digit (4)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        'Payment_ID (6)
        sLine = sLine & PadRight(oPayment.Payment_ID, 6, " ")

        'Beneficiary name, long (140)
        sLine = sLine & PadRight(oPayment.E_Name, 140, " ")
        'Not used (100)
        sLine = sLine & VB.Space(100)
        'Ultimate beneficiary name, long (140)
        sLine = sLine & PadRight(oPayment.UltimateE_Name, 140, " ")

        'Not used (340)
        sLine = sLine & VB.Space(340)

        WriteBETFOR42 = UCase(sLine)

    End Function
End Module
