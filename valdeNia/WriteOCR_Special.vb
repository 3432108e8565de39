' Writes payments as fixed-width 80-character OCR text records (file start, batch start, two
' transaction records per invoice, batch end, file end), either into a new file or appended to an
' existing OCR file whose end record is first removed and whose totals are carried on.
' WriteOCRFile_Special drives the run: it picks eligible payments, calls the Wr_* record builders
' in file, batch and transaction order, and writes their output. The builders share the
' module-level batch and file counters. A batch start resets the batch counters, each transaction
' record adds to them, and a batch end folds them into the file totals that the file end record
' reports. A second pass writes OCR_FBO batches with their own record types, and CheckIfMovedToK90
' separately flags matched invoices found by a configured database query and runs a report.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles
Imports valdeNia.DAL
Imports valdeNia.Payment

''' <summary>
''' Module-level counters are shared state between the record writers, so Wr_OCRBatchStart must run
''' before the transaction writers and Wr_OCRBatchEnd before Wr_OCRFileEnd for the totals to come
''' out right.
''' </summary>
Module WriteOCR_Special
    Dim sLine As String
    Dim i As Double
    Dim oBatch As Batch
    ''' <summary>
    ''' Batch totals are reset by Wr_OCRBatchStart, raised by Wr_OCRPayOne and Wr_FBO, and added to
    ''' the file totals in Wr_OCRBatchEnd.
    ''' </summary>
    Dim nBatchNoRecords As Double
    Dim nBatchSumAmount As Double
    Dim nBatchNoTransactions As Double
    Dim dBatchLastDate As Date
    Dim dBatchFirstDate As Date
    ''' <summary>
    ''' File totals are reset by Wr_OCRFileStart or loaded from an existing end record, and are
    ''' written out by Wr_OCRFileEnd.
    ''' </summary>
    Dim nFileNoRecords As Double
    Dim nFileSumAmount As Double
    Dim nFileNoTransactions As Double

    ''' <summary>
    ''' Returns True after writing, or False if sFilenameOut already exists but has no end record in
    ''' its last two lines. Only payments whose VB_FilenameOut_ID equals iFormat_ID are written, and
    ''' with bMultiFiles they must also have VB_ClientNo equal to sClientNo. With bFalseOCR,
    ''' bOCRTransactions selects either the OCR pay codes or the non-OCR pay codes. Written payments
    ''' get Exported set to True.
    ''' </summary>
    Public Function WriteOCRFile_Special(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sAdditionalID As String, ByRef sClientNo As String, ByRef bFalseOCR As Boolean, ByRef bOCRTransactions As Boolean, ByRef sSpecial As String) As Object

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim i As Double
        Dim X As Short

        Dim oBabelFile As BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim bContinue As Boolean
        Dim oFileSetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim nTransactionNo As Double
        Dim bExportoBabel As Boolean, bFileHeaderExported As Boolean
        Dim bBatchHasExported As Boolean
        Dim bBatchIsExported As Boolean
        Dim nFBOTransactionNo As Double
        Dim nOppdragsNr As Double
        Dim nPaymentsInBatch As Double
        Dim bTransactionHasExported As Boolean
        Dim bTransactionIsExported As Boolean
        Dim bIsInBatch As Boolean
        Dim sTmpFilename As String
        Dim oTmpFile As Scripting.TextStream
        Dim oNewFile As Scripting.TextStream
        Dim bAccountMatch As Boolean
        Dim bFileStart As Boolean
        Dim dMaxProductionDate As Date
        Dim bAnyMoved As Boolean
        Dim sSpecial_ContractNo As String
        Dim sNoMatchAccount As String
        Dim sNoMatchGLAccount As String

        Try

            oFs = New Scripting.FileSystemObjectClass

            nBatchSumAmount = 0
            nBatchNoRecords = 0
            nBatchNoTransactions = 0
            dBatchLastDate = Date.MinValue
            dBatchFirstDate = Date.MinValue

            nFileSumAmount = 0
            nFileNoRecords = 0
            nFileNoTransactions = 0

            bIsInBatch = True
            bFileStart = False
            bFileHeaderExported = False

            ' Starts below any real production date, so the file end falls back to today's date
            ' when no regular batch is written.
            dMaxProductionDate = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
            sSpecial_ContractNo = ""
            sNoMatchAccount = ""

            bAnyMoved = False

            ' An existing file is appended to. The first pass counts its lines into i so that the
            ' last two lines can be checked for the end record.
            If oFs.FileExists(sFilenameOut) Then
                bFileStart = True
                bContinue = False
                i = 0
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading)

                ' The temporary copy sits in the same folder as the output file and is overwritten
                ' if it already exists.
                sTmpFilename = Left(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\BBFile.tmp"
                Do While Not oFile.AtEndOfStream
                    i = i + 1
                    oFile.SkipLine()
                Loop
                oFile.Close()
                oFile = Nothing

                'Open the existing file
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading)
                ' TextStream.Line is 1-based, so this stops with line i-1 next. The loop below
                ' then reads line i-1 (X = 1) and line i (X = 0).
                Do While oFile.Line < i - 1
                    oFile.SkipLine()
                Loop
                ' Check if the same type of file
                For X = 1 To 0 Step -1
                    If oFile.AtEndOfStream Then Exit For
                    sLine = oFile.ReadLine
                    If Len(sLine) > 8 Then
                        If Left(sLine, 8) = "NY000089" Then
                            'Old EndRecord found, replace with new one
                            i = i - X
                            ' If the end record is on line i-1 (a trailing line follows it), i
                            ' drops by one so that i always points at the end record itself.
                            bContinue = True
                            Exit For
                        End If
                    End If
                Next X
                oFile.Close()
                oFile = Nothing

                ' Nothing is written when no end record is found, so a file that is not OCR is
                ' left untouched.
                If bContinue = False Then
                    MsgBox("The existing file is not an OCR-file")
                    WriteOCRFile_Special = False
                    Exit Function
                End If

                ' The file is moved to the temporary name and rebuilt, copying every line before
                ' the end record.
                oFs.CopyFile(sFilenameOut, sTmpFilename, True)
                oFs.DeleteFile(sFilenameOut, False)

                oTmpFile = oFs.OpenTextFile(sTmpFilename, Scripting.IOMode.ForReading)
                oNewFile = oFs.CreateTextFile(sFilenameOut, True, False) 'Not Unicode

                ' Copy all records over to new file, except the endrecord
                Do While Not (oTmpFile.Line > i - 1)
                    sLine = oTmpFile.ReadLine
                    oNewFile.WriteLine(sLine)
                Loop

                'Save endrecord for later use
                sLine = oTmpFile.ReadLine
                ' The old end record holds transaction count at 9-16, record count at 17-24 and
                ' amount at 25-41. One record is subtracted because Wr_OCRFileEnd counts the new
                ' end record again. For example, a stored 10 becomes 9 and is written back as 10
                ' plus whatever new records are added.
                nFileNoTransactions = Val(Mid(sLine, 9, 8))
                nFileNoRecords = Val(Mid(sLine, 17, 8)) - 1
                nFileSumAmount = Val(Mid(sLine, 25, 17))
                oTmpFile.Close()
                oTmpFile = Nothing
                oNewFile.Close()
                oNewFile = Nothing

                oFs.DeleteFile(sTmpFilename, False)

            End If

            ' Opened for appending either way, so new records follow the copied lines or start a
            ' fresh file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, 0) 'Can create file if it doesnt exists

            For Each oBabelFile In oBabelFiles
                ' The first pass over this BabelFile only decides whether anything in it
                ' qualifies. It does not check Exported; the second pass does.
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' OCR_FBO batches are never written here. They only set bAnyMoved for the
                        ' separate FBO pass further down.
                        If oBatch.FormatType = "OCR_FBO" Then
                            bAnyMoved = True
                            Exit For
                        Else
                            ' The first payment that fails the OCR/non-OCR filter ends the scan of
                            ' that batch, so the order of payments decides whether later ones are
                            ' looked at.
                            If (Not bFalseOCR) Or (bFalseOCR And bOCRTransactions And IsOCR(oPayment.PayCode)) Or (bFalseOCR And Not bOCRTransactions And Not IsOCR(oPayment.PayCode)) Then
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportoBabel = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            '13.12.2011 Added next If
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportoBabel = True
                                                End If
                                            Else
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                Exit For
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

                If bExportoBabel Then
                    ' The file start record is written once per run and never when appending,
                    ' because the copied file already has one.
                    If (Not bFileHeaderExported) And (Not bFileStart) Then
                        bFileHeaderExported = True
                        sLine = Wr_OCRFileStart(oBabelFile, sAdditionalID, bFalseOCR, bOCRTransactions, sSpecial)
                        oFile.WriteLine(sLine)
                    End If

                    ' This counter is only incremented; the batch number itself comes from
                    ' Wr_OCRBatchStart.
                    nOppdragsNr = 0

                    For Each oBatch In oBabelFile.Batches
                        bBatchHasExported = False
                        For Each oPayment In oBatch.Payments
                            If oBatch.FormatType = "OCR_FBO" Then
                                bAnyMoved = True
                                Exit For
                            Else
                                If (Not bFalseOCR) Or (bFalseOCR And bOCRTransactions And IsOCR(oPayment.PayCode)) Or (bFalseOCR And Not bOCRTransactions And Not IsOCR(oPayment.PayCode)) Then
                                    ' The same filter as the first pass, with already exported
                                    ' payments now skipped.
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then

                                        If Not bMultiFiles Then
                                            bBatchHasExported = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                '13.12.2011 Added next If
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    ' Once a client number decides eligibility, batch
                                                    ' numbers come from Wr_OCRBatchStart's running
                                                    ' counter and not from Batch_ID.
                                                    bIsInBatch = False
                                                    If oPayment.VB_ClientNo = sClientNo Then
                                                        bBatchHasExported = True
                                                    End If
                                                Else
                                                    bBatchHasExported = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    Exit For
                                End If
                            End If
                            If bBatchHasExported Then
                                ' 14.05.2019 №5314
                                If bFalseOCR Then
                                    ' For false OCR, the contract number is looked up by finding
                                    ' the account, in the batch profile's setups and clients,
                                    ' whose number equals the first payment's I_Account. The first
                                    ' match with a non-empty ContractNo wins.
                                    bIsInBatch = False
                                    sSpecial_ContractNo = ""
                                    bAccountMatch = False

                                    For Each oFileSetup In oBatch.VB_Profile.FileSetups
                                        For Each oClient In oFileSetup.Clients
                                            For Each oaccount In oClient.Accounts
                                                If oaccount.Account = oBatch.Payments.Item(1).I_Account Then
                                                    sSpecial_ContractNo = oaccount.ContractNo
                                                    If sSpecial = "NORLALIX" Then
                                                        sNoMatchGLAccount = bb_utils.GetNoMatchAccount(1, CInt(oClient.Client_ID), "", "", "", "", "", "", "", "", "", "")
                                                    End If
                                                    If Len(sSpecial_ContractNo) > 0 Then
                                                        bAccountMatch = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next oaccount
                                            If bAccountMatch Then
                                                Exit For
                                            End If
                                        Next oClient
                                        If bAccountMatch Then
                                            Exit For
                                        End If
                                    Next oFileSetup
                                    ' Raised inside the Try, so it reaches the caller wrapped in a
                                    ' PaymentException naming the output file.
                                    If Not bAccountMatch Then
                                        Err.Raise(35023, , LRS(35023, oBatch.Payments.Item(1).I_Account, "Avtale-ID") & vbCrLf & LRS(35004, "OCR", , ) & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                                    End If

                                    ' sGroupNumber from DATE_Production in batch
                                    sNoMatchAccount = "99" & VB6.Format(StringToDate(oBatch.DATE_Production), "DD") & "9" & PadLeft(Trim(Str(oBatch.Index)), 5, "0")

                                    ' 15.08.2012 is contract has length of 9, ignore the group number
                                    If Len(oBatch.REF_Own) = 9 Then
                                        ' An empty contract number makes Wr_OCRBatchStart fall
                                        ' back to the first nine characters of REF_Own.
                                        sSpecial_ContractNo = ""
                                    End If

                                End If
                                ' Only the first eligible payment is needed to decide the batch.
                                ' The next loop writes all of its payments.
                                Exit For
                            End If
                        Next oPayment
                        ' A batch start record is written lazily before the first payment that
                        ' passes the per-payment test. A batch end record follows whenever
                        ' bBatchHasExported is set.
                        If bBatchHasExported Then

                            nTransactionNo = 0
                            bTransactionHasExported = False
                            bBatchIsExported = False
                            nPaymentsInBatch = 0

                            For Each oPayment In oBatch.Payments

                                bTransactionIsExported = False
                                If (Not bFalseOCR) Or (bFalseOCR And bOCRTransactions And IsOCR(oPayment.PayCode)) Or (bFalseOCR And Not bOCRTransactions And Not IsOCR(oPayment.PayCode)) Then
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then

                                        If Not bMultiFiles Then
                                            bTransactionIsExported = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                '13.12.2011 Added next If
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    If oPayment.VB_ClientNo = sClientNo Then
                                                        bTransactionIsExported = True
                                                    End If
                                                Else
                                                    bTransactionIsExported = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If bTransactionIsExported Then

                                    ' Written at most once per batch, and this also resets the
                                    ' shared batch counters that the transaction writers add to.
                                    If Not bBatchIsExported Then
                                        nOppdragsNr = nOppdragsNr + 1

                                        sLine = Wr_OCRBatchStart(oBatch, bIsInBatch, sSpecial_ContractNo, False)
                                        oFile.WriteLine(sLine)
                                        bBatchIsExported = True
                                    End If

                                    nPaymentsInBatch = nPaymentsInBatch + 1
                                    For Each oInvoice In oPayment.Invoices
                                        ' For non-OCR false OCR, only invoices with MATCH_Final
                                        ' are written. The payment stays unexported unless another
                                        ' of its invoices is written.
                                        If bFalseOCR And Not bOCRTransactions And Not oInvoice.MATCH_Final Then
                                            ' do nothing
                                        Else
                                            ' For NORLALIX, zero-amount invoices are left out of
                                            ' the file but still mark the payment exported.
                                            If sSpecial = "NORLALIX" And oInvoice.MON_InvoiceAmount = 0 Then
                                                ' Don't export invoices with amount = 0
                                                ' need to set exported, otherwise warning on diff. amounts btw Hdr and footer
                                                oPayment.Exported = True
                                            Else
                                                ' Transaction numbers restart at 1 in each batch,
                                                ' and the two records of one invoice share the same
                                                ' number.
                                                nTransactionNo = nTransactionNo + 1

                                                ' sNoMatchAccount is the group number only for false
                                                ' OCR: "99", the two-digit day of the batch
                                                ' production date, "9", then the batch Index padded
                                                ' to five digits. For example, day 07 and Index 3
                                                ' give 9907900003. Otherwise it is empty and REF_Own
                                                ' is used.
                                                sLine = Wr_OCRPayOne(oPayment, oInvoice, nTransactionNo, sNoMatchAccount, bFalseOCR, bOCRTransactions, sSpecial)
                                                oFile.WriteLine(sLine)
                                                sLine = Wr_OCRPayTwo(oPayment, nTransactionNo, bFalseOCR, sSpecial)
                                                oFile.WriteLine(sLine)

                                                oPayment.Exported = True
                                            End If
                                        End If
                                    Next oInvoice
                                End If

                            Next oPayment
                            ' The batch end record adds this batch's records, transactions and
                            ' amount into the file totals. The latest production date among
                            ' written batches goes into the file end record.
                            sLine = Wr_OCRBatchEnd(oBatch, False)
                            oFile.WriteLine(sLine)
                            'Find Latest Date
                            If StringToDate(oBatch.DATE_Production) > dMaxProductionDate Then
                                dMaxProductionDate = StringToDate(oBatch.DATE_Production)
                            End If
                        End If

                    Next oBatch


                End If


            Next oBabelFile

            ' The FBO pass only takes payments whose I_Account equals sI_Account. It writes a file
            ' start if none exists yet and an FBO batch start and end around each batch that has a
            ' match.
            If bAnyMoved Then
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        bBatchIsExported = False
                        nFBOTransactionNo = 0
                        If oBatch.FormatType = "OCR_FBO" Then
                            For Each oPayment In oBatch.Payments
                                If sI_Account = oPayment.I_Account Then
                                    If (Not bFileHeaderExported) And (Not bFileStart) Then
                                        sLine = Wr_OCRFileStart(oBabelFile, sAdditionalID, bFalseOCR, bOCRTransactions, sSpecial)
                                        oFile.WriteLine(sLine)
                                        bFileHeaderExported = True
                                    End If

                                    If Not bBatchIsExported Then
                                        ' bFBO = True selects the FBO batch codes. The contract
                                        ' number is whatever was last set in the regular pass, or
                                        ' empty.
                                        sLine = Wr_OCRBatchStart(oBatch, bIsInBatch, sSpecial_ContractNo, True)
                                        oFile.WriteLine(sLine)
                                        bBatchIsExported = True
                                    End If

                                    ' FBO transaction numbers restart at 1 for every batch.
                                    nFBOTransactionNo = nFBOTransactionNo + 1
                                    sLine = Wr_FBO(oPayment, nFBOTransactionNo)
                                    oFile.WriteLine(sLine)
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                            If bBatchIsExported Then
                                sLine = Wr_OCRBatchEnd(oBatch, True)
                                oFile.WriteLine(sLine)
                            End If
                        End If
                    Next oBatch
                Next oBabelFile
            End If
            ' The count is zero only when no file start was written and nothing was appended to.
            ' An empty new file is then deleted instead of getting an end record.
            If nFileNoRecords > 0 Then
                sLine = Wr_OCRFileEnd(dMaxProductionDate)
                oFile.WriteLine(sLine)
                oFile.Close()
                oFile = Nothing
            Else
                oFile.Close()
                oFile = Nothing
                oFs.DeleteFile(sFilenameOut)
            End If


        Catch oException As Exception
            ' The stream is closed before rethrowing, so the partial file is not left open.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            ' oPayment is the last payment being looked at when the error occurred, which gives
            ' the exception some context.
            Throw New Payment.PaymentException("Function: WriteOCRFile_Special" & vbCrLf & oException.Message, oException, oPayment, "", sFilenameOut)

        Finally
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Only reached when the Try completed, because errors rethrow and the non-OCR case exits
        ' earlier.
        WriteOCRFile_Special = True

    End Function
    ''' <summary>
    ''' Resets the file counters, counting this start record as record 1. The record is "NY000010",
    ''' an eight-character data sender, a seven-character file number and an eight-character
    ''' receiver, then filled out with "0" through PadLine to 80.
    ''' </summary>
    Public Function Wr_OCRFileStart(ByRef oBabelFile As BabelFile, ByRef sAdditionalID As String, ByRef bFalseOCR As Boolean, ByRef bOCRTransactions As Boolean, Optional ByRef sSpecial As String = "") As String
        Dim sTmp As String

        nFileSumAmount = 0
        nFileNoRecords = 1
        nFileNoTransactions = 0

        sTmp = "NY000010"

        ' Only the false OCR path ignores IDENT_Sender. It uses one of two fixed codes chosen by
        ' bOCRTransactions.
        If bFalseOCR Then
            If bOCRTransactions Then
                sTmp = sTmp & "00008080"
            Else
                sTmp = sTmp & "82735532"
            End If
        Else
            If Len(oBabelFile.IDENT_Sender) = 0 Then
                sTmp = sTmp & "00008080"
            Else
                sTmp = sTmp & PadLeft(Mid(oBabelFile.IDENT_Sender, 1, 8), 8, "0")
            End If
        End If
        ' NORLALIX builds the file number from the clock: the last three digits of the MMDD
        ' month-day, then minutes and seconds ("NnSs"), seven digits in all.
        If sSpecial = "NORLALIX" Then
            sTmp = sTmp & Right(Right(VB6.Format(Now, "mmdd"), 3) & VB6.Format(Now, "NnSs"), 7)
        Else
            ' A short File_id is used from its start, for example "12345" gives "12345" before
            ' padding. A File_id of 8 or more keeps its last seven characters, for example
            ' "123456789" gives "3456789".
            If Len(oBabelFile.File_id) < 8 Then
                sTmp = sTmp & PadLeft(Mid(oBabelFile.File_id, 1, 7), 7, "0") 'FileNo. Always numeric?
            Else
                sTmp = sTmp & Right(oBabelFile.File_id, 7) '17.08.2022 was 6
            End If
        End If

        'Can be used to deliver a different code for some customers
        If sAdditionalID <> "" Then
            ' A non-empty sAdditionalID replaces IDENT_Receiver in the last field.
            sTmp = sTmp & PadLeft(sAdditionalID, 8, "0")
        Else
            sTmp = sTmp & PadLeft(Mid(oBabelFile.IDENT_Receiver, 1, 8), 8, "0")
        End If

        sTmp = PadLine(sTmp, 80, "0")

        Wr_OCRFileStart = sTmp


    End Function
    ''' <summary>
    ''' Builds the first of the two transaction records for one invoice and books it into the batch:
    ''' two records, one transaction and the invoice's MON_TransferredAmount. The record is pay
    ''' code, type "30", transaction number, date, group number or REF_Own, currency "0", 17-digit
    ''' amount and a 25-character invoice identifier.
    ''' </summary>
    Private Function Wr_OCRPayOne(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef nTransactionNo As Double, ByRef sGroupNumber As String, ByRef bFalseOCR As Boolean, ByRef bOCRTransactions As Boolean, ByRef sSpecial As String) As String
        Dim sTmp As String

        nBatchSumAmount = nBatchSumAmount + oInvoice.MON_TransferredAmount
        nBatchNoRecords = nBatchNoRecords + 2
        nBatchNoTransactions = nBatchNoTransactions + 1

        ' Wr_OCRBatchStart sets last and first dates 1000 days either side of now, so the first
        ' payment date normally replaces both.
        If StringToDate(oPayment.DATE_Payment) > dBatchLastDate Then
            dBatchLastDate = StringToDate(oPayment.DATE_Payment)
        End If

        If StringToDate(oPayment.DATE_Payment) < dBatchFirstDate Then
            dBatchFirstDate = StringToDate(oPayment.DATE_Payment)
        End If

        sTmp = "NY09"
        If sSpecial = "NORLALIX" Then
            sTmp = sTmp & "10"
        Else
            sTmp = sTmp & bbGetPayCode(Trim(oPayment.PayCode), "OCR", "", False, "", False)
        End If

        'Typetransaksjon
        sTmp = sTmp & "30"

        sTmp = sTmp & PadLeft(Str(nTransactionNo), 7, "0")

        ' Payment dates within the last 1000 days, or in the future, are written as they are.
        ' Anything older is replaced by today's date.
        If StringToDate(oPayment.DATE_Payment) > Date.FromOADate(Now.ToOADate - 1000) Then
            sTmp = sTmp & VB6.Format(StringToDate(oPayment.DATE_Payment), "ddmmyy")
        Else
            sTmp = sTmp & VB6.Format(Now, "ddmmyy")
        End If

        ' The group number comes from the caller's sNoMatchAccount and is only non-empty for false
        ' OCR.
        If Len(sGroupNumber) > 0 Then
            sTmp = sTmp & sGroupNumber
        Else
            sTmp = sTmp & oPayment.REF_Own
        End If

        'Valuta = Norske kr
        sTmp = sTmp & "0"

        sTmp = sTmp & PadLeft(Str(oInvoice.MON_TransferredAmount), 17, "0")

        ' Non-OCR false OCR identifies the invoice by its trimmed MATCH_ID. All other cases use
        ' Unique_Id.
        If bFalseOCR And Not bOCRTransactions Then
            sTmp = sTmp & PadLeft(Trim(oInvoice.MATCH_ID), 25, " ") ' invoiceidentifier - invoice.match_id
        Else
            sTmp = sTmp & PadLeft(oInvoice.Unique_Id, 25, " ") ' invoiceidentifier - invoice.unique_id
        End If

        sTmp = PadLine(sTmp, 80, "0")

        Wr_OCRPayOne = sTmp

    End Function
    ''' <summary>
    ''' Builds the type "31" record that follows each Wr_OCRPayOne record under the same transaction
    ''' number. It holds REF_Bank2, REF_Bank1, ExtraD5, value date and E_Account. It changes no
    ''' counters, because Wr_OCRPayOne already counted both records.
    ''' </summary>
    Private Function Wr_OCRPayTwo(ByRef oPayment As Payment, ByRef nTransactionNo As Double, ByRef bFalseOCR As Boolean, ByRef sSpecial As String) As String
        Dim sTmp As String
        Dim sTemp As String
        Dim i As Integer

        sTmp = "NY09"
        If sSpecial = "NORLALIX" Then
            sTmp = sTmp & "10"
        Else
            sTmp = sTmp & bbGetPayCode(Trim(oPayment.PayCode), "OCR", "", False, "", False)
        End If

        'Typetransaksjon
        sTmp = sTmp & "31"
        sTmp = sTmp & PadLeft(Str(nTransactionNo), 7, "0")
        ' Only the first 9 characters of REF_Bank1 are taken when it is numeric as a whole.
        sTmp = sTmp & PadLeft(oPayment.REF_Bank2, 10, "0")

        If bFalseOCR Then
            ' For false OCR, a REF_Bank1 that is not numeric is trimmed and every non-digit
            ' character is replaced by "0". For example, "AB123" becomes "00123" before padding to
            ' nine.
            If IsNumeric(oPayment.REF_Bank1) = True Then
                sTmp = sTmp & PadLeft(Mid(oPayment.REF_Bank1, 1, 9), 9, "0")
            Else
                sTemp = Trim(oPayment.REF_Bank1)
                For i = 1 To Len(sTemp)
                    If Not IsNumeric(Mid(sTemp, i, 1)) Then
                        If i <> Len(sTemp) Then
                            sTemp = Left(sTemp, i - 1) & "0" & Mid(sTemp, i + 1)
                        Else
                            sTemp = Left(sTemp, i - 1) & "0"
                        End If
                    End If
                Next i
                sTmp = sTmp & PadLeft(sTemp, 9, "0")
            End If
        Else
            sTmp = sTmp & PadLeft(Mid(oPayment.REF_Bank1, 1, 9), 9, "0")
        End If

        sTmp = sTmp & PadLeft(Mid(oPayment.ExtraD5, 1, 7), 7, "0")
        ' "19900101" marks a missing value date and is written as six zeros.
        If oPayment.DATE_Value = "19900101" Then
            sTmp = sTmp & New String("0"c, 6)
        Else
            sTmp = sTmp & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYY")
        End If

        sTmp = sTmp & PadLeft(Mid(oPayment.E_Account, 1, 11), 11, "0")

        sTmp = PadLine(sTmp, 80, "0")

        Wr_OCRPayTwo = sTmp

    End Function
    ''' <summary>
    ''' Builds the single FBO record per payment: "NY219470", the FBO transaction number, the
    ''' OCR_FBO pay code, the first invoice's Unique_Id in 25 characters, and "J" for PAPER
    ''' notification or "N" otherwise. It counts one record and one transaction but no amount.
    ''' </summary>
    Private Function Wr_FBO(ByRef oPayment As Payment, ByRef nFBOTransactionNo As Double) As String
        Dim sTmp As String

        'Connect line to batchheader
        nBatchNoRecords = nBatchNoRecords + 1
        nBatchNoTransactions = nBatchNoTransactions + 1

        sTmp = "NY219470"
        sTmp = sTmp & PadLeft(Str(nFBOTransactionNo), 7, "0")

        sTmp = sTmp & bbGetPayCode(Trim(oPayment.PayCode), "OCR_FBO", "", False, "", False)

        ' The payment must have at least one invoice, because Invoices(1) is read.
        sTmp = sTmp & PadLeft(oPayment.Invoices(1).Unique_Id, 25, " ") ' invoiceidentifier - invoice.unique_id

        If oPayment.NOTI_NotificationType = "PAPER" Then
            sTmp = sTmp & "J"
        Else
            sTmp = sTmp & "N"
        End If
        sTmp = PadLine(sTmp, 80, "0")


        Wr_FBO = sTmp

    End Function
    ''' <summary>
    ''' Counts itself as a record, then writes the file totals built up by Wr_OCRBatchEnd (or loaded
    ''' from an old end record) and a DDMMYY date.
    ''' </summary>
    Private Function Wr_OCRFileEnd(ByRef dProductionDate As Date) As String
        Dim sTmp As String

        nFileNoRecords = nFileNoRecords + 1

        sTmp = "NY000089"

        sTmp = sTmp & PadLeft(Str(nFileNoTransactions), 8, "0")
        sTmp = sTmp & PadLeft(Str(nFileNoRecords), 8, "0")
        sTmp = sTmp & PadLeft(Str(nFileSumAmount), 17, "0")
        ' 10.01.2008 - added next If
        If dProductionDate > DateSerial("1999", "12", "01") Then
            ' Production dates not later than the cutoff in the condition, including the initial
            ' value set by WriteOCRFile_Special, are replaced by today's date.
            sTmp = sTmp & VB6.Format(dProductionDate, "DDMMYY")
        Else
            sTmp = sTmp & VB6.Format(Now, "ddmmyy")
        End If

        sTmp = PadLine(sTmp, 80, "0")

        Wr_OCRFileEnd = sTmp


    End Function
    ''' <summary>
    ''' Resets the batch counters and date range, then writes record code (FBO "NY212420" or
    ''' "NY090020"), a nine-character contract number, a seven-character batch number and the first
    ''' payment's eleven-character I_Account. The batch must hold at least one payment.
    ''' </summary>
    Public Function Wr_OCRBatchStart(ByRef oBatch As Batch, ByRef bKeepOppdragsNr As Boolean, ByRef sContractNo As String, ByRef bFBO As Boolean) As String
        Dim sTmp As String
        ' Static keeps the count across calls for the life of the process, so running batch
        ' numbers keep rising between output files.
        Static nBatchCounter As Integer

        nBatchSumAmount = 0
        nBatchNoRecords = 1
        nBatchNoTransactions = 0

        ' Last date starts in the past and first date in the future, so any real payment date
        ' moves both.
        dBatchLastDate = Date.FromOADate(Now.ToOADate - 1000)
        dBatchFirstDate = Date.FromOADate(Now.ToOADate + 1000)

        If bFBO Then
            sTmp = "NY212420"
        Else
            sTmp = "NY090020"
        End If


        ' A non-empty contract number comes from the account lookup in WriteOCRFile_Special.
        ' Otherwise the first nine characters of REF_Own are used.
        If Len(sContractNo) > 0 Then
            sTmp = sTmp & PadLeft(sContractNo, 9, "0")
        Else
            sTmp = sTmp & PadLeft(Mid(oBatch.REF_Own, 1, 9), 9, "0")
        End If

        ' When true, the batch number is the first seven characters of Batch_ID. Otherwise it is
        ' the next value of the running counter.
        If bKeepOppdragsNr Then
            sTmp = sTmp & PadLeft(Mid(oBatch.Batch_ID, 1, 7), 7, "0")
        Else
            nBatchCounter = nBatchCounter + 1
            sTmp = sTmp & PadLeft(Str(nBatchCounter), 7, "0") ' or Str(oBatch.Index)
        End If

        sTmp = sTmp & PadLeft(Mid(oBatch.Payments.Item(1).I_Account, 1, 11), 11, "0")

        sTmp = PadLine(sTmp, 80, "0")

        Wr_OCRBatchStart = sTmp

    End Function
    ''' <summary>
    ''' Counts itself as a record, then adds the batch totals to the file totals. For example, three
    ''' invoices give 1 start + 6 transaction records + 1 end = 8 records and 3 transactions. With
    ''' one such batch, the file end reports 1 + 8 + 1 = 10 records.
    ''' </summary>
    Public Function Wr_OCRBatchEnd(ByRef oBatch As Batch, ByRef bFBO As Boolean) As String
        Dim sTmp As String

        nBatchNoRecords = nBatchNoRecords + 1

        ' This must come after the batch's last transaction record and before the next
        ' Wr_OCRBatchStart, which resets these counters.
        nFileSumAmount = nFileSumAmount + nBatchSumAmount
        nFileNoRecords = nFileNoRecords + nBatchNoRecords
        nFileNoTransactions = nFileNoTransactions + nBatchNoTransactions

        sTmp = ""
        If bFBO Then
            sTmp = "NY212488"
        Else
            sTmp = "NY090088"
        End If


        sTmp = sTmp & PadLeft(Str(nBatchNoTransactions), 8, "0")
        sTmp = sTmp & PadLeft(Str(nBatchNoRecords), 8, "0")
        ' FBO batch ends carry zeros for amount and all three dates. Regular ones carry the
        ' amount, the production date and the first and last payment dates.
        If bFBO Then
            sTmp = sTmp & "00000000000000000"
            sTmp = sTmp & "000000"
            sTmp = sTmp & "000000"
            sTmp = sTmp & "000000"
        Else
            sTmp = sTmp & PadLeft(Str(nBatchSumAmount), 17, "0")
            ' "19900101" marks a missing production date, and today's date is written in its
            ' place.
            If oBatch.DATE_Production <> "19900101" Then
                sTmp = sTmp & VB6.Format(StringToDate(oBatch.DATE_Production), "DDMMYY")
            Else
                sTmp = sTmp & VB6.Format(Now, "ddmmyy")
            End If
            sTmp = sTmp & VB6.Format(dBatchFirstDate, "ddmmyy")
            sTmp = sTmp & VB6.Format(dBatchLastDate, "ddmmyy")
        End If

        sTmp = PadLine(sTmp, 80, "0")

        Wr_OCRBatchEnd = sTmp

    End Function
    ''' <summary>
    ''' Opens the ERP database with company and profile 1 and finds the stored query named
    ''' MIGRATED_K90. It runs that query for each final, matched invoice not matched on GL, in
    ''' unexported non-FBO payments of this format. Invoices for which the query returns a row are
    ''' tagged for the special report, and then report 2 is run. The function returns True whenever
    ''' it completes without throwing.
    ''' </summary>
    Friend Function CheckIfMovedToK90(oBabelFiles As valdeNia.BabelFiles, iFormat_ID As Integer, bSilent As Boolean) As Boolean

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim bReturnValue As Boolean
        Dim bDataExist As Boolean
        Dim oReport As valdeNia.BabelReport

        bReturnValue = True

        Dim oDal As valdeNia.DAL = Nothing

        ' A failed connection throws with the DAL's own error message before any invoice is looked
        ' at.
        oDal = New DAL()
        oDal.TypeOfDB = DAL.DatabaseType.ERPDB
        oDal.Company_ID = 1
        oDal.DBProfile_ID = 1
        If oDal.ConnectToDB() = False Then
            Throw New System.Exception(oDal.ErrorMessage)
        End If

        Dim sTxt As String
        Dim iCounter As Long
        Dim aResults(,,) As String
        Dim sFilePath As String
        Dim oFileSetup As valdeNia.FileSetup

        iCounter = 1 ' First record in table holds the SQL
        ' Index 2 of the second dimension holds the entry name, compared without regard to case.
        ' Index 0 holds the SQL text. If no entry matches, sFilePath stays empty and the invoice
        ' loop is skipped.
        aResults = bb_utils.GetERPDBInfo(1, 5, -1)
        For iCounter = 0 To UBound(aResults, 3) Step 1
            sTxt = UCase(aResults(0, 2, iCounter))
            If sTxt = "MIGRATED_K90" Then
                sFilePath = Trim(aResults(0, 0, iCounter))
                Exit For
            End If
        Next iCounter

        If vb_Utils.EmptyString(sFilePath) = False Then

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        bDataExist = False
                        ' A payment qualifies only if it is Matched and has at least one final
                        ' invoice not matched on GL. Only then are its invoices queried.
                        If oBatch.FormatType <> "OCR_FBO" Then
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then

                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final Then
                                            If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                                                bDataExist = True
                                                Exit For
                                            End If
                                        End If
                                    Next oInvoice
                                End If
                            End If
                        End If

                        If bDataExist Then
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final Then
                                    If oInvoice.MATCH_Matched = True Then
                                        If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then

                                            ' The placeholder BB_InvoiceIdentifier becomes
                                            ' MATCH_ID when RunTime() is true and InvoiceNo
                                            ' otherwise. Single quotes are doubled so the value
                                            ' stays inside an SQL string literal.
                                            If vb_Utils.RunTime() Then
                                                oDal.SQL = sFilePath.Replace("BB_InvoiceIdentifier", Replace(oInvoice.MATCH_ID, "'", "''"))
                                            Else
                                                oDal.SQL = sFilePath.Replace("BB_InvoiceIdentifier", Replace(oInvoice.InvoiceNo, "'", "''"))
                                            End If

                                            ' Any returned row is enough. The invoice is marked
                                            ' for the special report with "K90" in MyField3, and
                                            ' reading stops.
                                            If oDal.Reader_Execute(-1) Then
                                                Do While oDal.Reader_ReadRecord
                                                    If oDal.Reader_HasRows Then
                                                        oInvoice.ToSpecialReport = True
                                                        oInvoice.MyField3 = "K90"
                                                        Exit Do
                                                    End If
                                                Loop

                                            End If

                                        End If
                                    End If
                                End If
                            Next oInvoice
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If

        ' The report runs over all the BabelFiles, with logging off and silent mode when bSilent
        ' is set. The wait cursor is shown only while it runs.
        oReport = New BabelReport
        oReport.LoggingActivated = False
        oReport.BabelFiles = oBabelFiles

        oReport.VB_ReportTime = BabelFiles.ReportTime.Inside_SpecialRoutines
        If bSilent Then
            oReport.BBIsInSilentMode()
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If Not oReport.RunReports(2) Then
        End If

        oReport = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Return True

    End Function
End Module
