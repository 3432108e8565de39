' Three writers append status records for a set of imported files to one text file: a BANSTA
' writer for payments whose status codes are above 2, a FINSTA writer that emits one detail record
' per qualifying batch, and a CONTRL writer that emits header records per qualifying file. Each
' one first scans a file to see whether it holds any payment of the requested format, and in
' multi-file mode also of the requested client and own reference. For a qualifying file it reads
' the file setup, then writes records built by the WriteValrobex_0xx functions. Payments are
' flagged Exported as they are handled, and some are flagged without any output. Option Compare
' Text makes every string equality test in these functions ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports System.Xml.Schema
Imports valdeNia.BabelFiles
Imports valdeNia.BabelFile
Imports valdeNia.Batch
Imports valdeNia.Payment
Imports valdeNia.Invoice
Imports valdeNia.Structures

Partial Module WriteSpecial

    ''' <summary>
    ''' Writes a BANSTA message: one 000 and 010 header pair for the first qualifying file, then a
    ''' 040 and a 073 record for each payment that passes the status and client tests. The same
    ''' status test runs three times per payment: in the file scan, the batch scan and the write
    ''' loop. A change to the rule must be made in all three places. Returns True after closing the
    ''' file; any failure is rethrown as a PaymentException rather than returned as False.
    ''' </summary>
    Public Function WriteValrobex_S2000_BANSTA(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef sOwnRef As String) As Boolean
        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oMyFile As Scripting.TextStream = Nothing
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oInvoice As Invoice
        Dim oPayment As Payment = Nothing
        Dim oFreetext As Freetext
        Dim sPaymentOwnRef As String
        Dim sLine As String
        Dim sMessageNo As String = Nothing
        Dim bFileStartWritten As Boolean
        Dim bExportoBabel As Boolean
        Dim bExportBatch As Boolean
        Dim bExportPayment As Boolean
        Dim bExportoFilenameOut As Boolean
        Dim sDATE_Production As String = ""
        Dim oFileSetup As FileSetup
        Dim sEI_MessageNo As String = ""

        Try

            bExportoFilenameOut = False

            '-------------------------------------------------------------------------------------
            ' Export OCR/BANSTA-output
            ' =========================
            '
            '-------------------------------------------------------------------------------------

            oFs = New Scripting.FileSystemObject
            oFile = Nothing
            oBatch = Nothing
            oInvoice = Nothing
            oPayment = Nothing
            bExportoBabel = False
            bExportBatch = False
            bExportPayment = False

            ' bFileStartWritten is set once per call, not per file, so the header pair is written
            ' only for the first qualifying file. The file is then opened with mode 8
            ' (ForAppending) and create flag True, so existing content is kept and a missing file
            ' is created.
            bFileStartWritten = False

            ' Open the outputfile;
            oMyFile = oFs.OpenTextFile(sFilenameOut, 8, True)


            ' File scan: it stops at the first payment that will be exported, so bExportoBabel
            ' only tells whether the file needs any output at all.
            For Each oFile In oBabelFiles

                bExportoBabel = False

                For Each oBatch In oFile.Batches

                    For Each oPayment In oBatch.Payments

                        ' Reset for every payment; a payment of another format leaves it False and
                        ' is neither written nor flagged.
                        bExportoFilenameOut = False

                        'Only export payments matching the present export format
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            'Must have outgoing StatusCode >= 3 to export the BANSTA_submessage
                            If IsNumeric(oPayment.StatusCode) Then
                                ' Val above 2 means status 3 or higher. A qualifying numeric
                                ' status marks the payment for the checks below. A non-numeric
                                ' status also marks it.
                                If Val(oPayment.StatusCode) > 2 Then
                                    bExportoFilenameOut = True
                                End If
                            Else
                                ' An empty StatusCode is not numeric, so a payment with no status
                                ' is marked as well.
                                bExportoFilenameOut = True
                            End If
                            ' Invoices can only raise the flag, never clear it. The first invoice
                            ' with a status above 2, or with a non-numeric status, marks the
                            ' payment and ends the loop; invoices at 0 to 2 are passed over. A
                            ' payment at status 3 therefore stays marked even if every invoice is
                            ' at 1.
                            For Each oInvoice In oPayment.Invoices
                                If IsNumeric(oInvoice.StatusCode) Then
                                    If Val(oInvoice.StatusCode) > 2 Then
                                        bExportoFilenameOut = True

                                        Exit For
                                    End If
                                Else
                                    ' Export payments with no invoiceinfo;

                                    bExportoFilenameOut = True

                                    Exit For
                                End If

                            Next oInvoice

                            If bExportoFilenameOut Then

                                If Not bMultiFiles Then

                                    'Export only payments with StatusCode >= 3
                                    bExportoBabel = True
                                Else

                                    ' In multi-file mode the payment must also belong to
                                    ' sClientNo; with Option Compare Text this match ignores case.
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' The own reference is the text after the first "&?"
                                            ' marker. For REF_Own "ABC&?XYZ", InStr gives 4 and
                                            ' Len gives 8, so Right takes 8 - 4 - 1 = 3
                                            ' characters: "XYZ". A reference without the marker
                                            ' yields an empty string, which only matches an empty
                                            ' sOwnRef.
                                            sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sPaymentOwnRef = ""
                                        End If

                                        If sPaymentOwnRef = sOwnRef Then
                                            'Export only payments with StatusCode >= 3
                                            bExportoBabel = True
                                        End If
                                    End If

                                End If
                            Else
                                ' A payment of this format whose own status and invoice statuses
                                ' all stay at 2 or below is flagged Exported here, without any
                                ' record being written.
                                oPayment.Exported = True
                            End If

                        End If

                        ' Leaving at the first hit means later non-qualifying payments of this
                        ' file are not flagged in this pass; the batch pass below visits them
                        ' again.
                        If bExportoBabel Then
                            Exit For
                        End If

                    Next oPayment

                    If bExportoBabel Then
                        Exit For
                    End If

                Next oBatch

                ' The setup values are cleared first, so a file without a matching setup passes
                ' empty strings rather than the previous file's values.
                If bExportoBabel Then
                    sDATE_Production = ""
                    sEI_MessageNo = ""

                    ' Finn filsetupinfo;
                    For Each oFileSetup In oFile.VB_Profile.FileSetups
                        ' The setup is matched against the format of the first payment of the
                        ' first batch, not against iFormat_ID. The first match with a non-empty
                        ' CompanyNo supplies CompanyNo as sEI_MessageNo and AdditionalNo as
                        ' sDATE_Production, and later setups are ignored.
                        If oFileSetup.FileSetup_ID = oFile.Batches.Item(1).Payments.Item(1).VB_FilenameOut_ID Then
                            If Not EmptyString(oFileSetup.CompanyNo) Then
                                sEI_MessageNo = oFileSetup.CompanyNo
                                sDATE_Production = oFileSetup.AdditionalNo
                                Exit For
                            End If
                        End If
                    Next oFileSetup
                    If Not bFileStartWritten Then
                        ' The 000 header receives the setup values found just above.
                        sLine = WriteValrobex_000(oFile, sDATE_Production, sEI_MessageNo)
                        oMyFile.WriteLine(sLine)

                        '140730 Added block for areated EDI_MessageNo
                        If oFile.Batches.Count > 0 Then
                            If oFile.Batches(1).Payments.Count > 0 Then

                                If EmptyString(oFile.EDI_MessageNo) Then
                                    ' With no EDI_MessageNo on the file, a 14-character number is
                                    ' built: today's date as YYMMDD, the current time as HHMM,
                                    ' then 0001. Otherwise the stored number is used with leading
                                    ' and trailing blanks trimmed.
                                    sMessageNo = VB6.Format(Date.Today, "YYMMDD") & VB6.Format(TimeOfDay, "HHMM") & "0001"
                                Else
                                    sMessageNo = Trim$(oFile.EDI_MessageNo)
                                End If
                            End If
                        End If


                        'IEC 100
                        'Applikasjonsreferanse (høyrejustert, foranstilt nuller)
                        'Filreferanse/unik ID
                        'EDI_MessageNo
                        sLine = WriteValrobex_010(oFile, "BANSTA", sMessageNo)
                        oMyFile.WriteLine(sLine)

                        ' The flag is never reset, so a second qualifying file in the same call
                        ' gets no header pair. Its 040 and 073 records follow directly under the
                        ' first file's header.
                        bFileStartWritten = True
                    End If

                    ' 2. run through and pick up all BatchObjects;
                    For Each oBatch In oFile.Batches

                        ' Batch scan: bExportBatch only tells whether this batch holds at least
                        ' one payment to write, found with the same tests as the file scan.
                        bExportBatch = False

                        For Each oPayment In oBatch.Payments

                            bExportoFilenameOut = False

                            'Only export payments matching the present export format
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                'Must have outgoing StatusCode >= 3 to export the BANSTA_submessage
                                If IsNumeric(oPayment.StatusCode) Then
                                    If Val(oPayment.StatusCode) > 2 Then
                                        bExportoFilenameOut = True
                                    End If
                                Else
                                    bExportoFilenameOut = True
                                End If

                                For Each oInvoice In oPayment.Invoices
                                    If IsNumeric(oInvoice.StatusCode) Then
                                        If Val(oInvoice.StatusCode) > 2 Then
                                            bExportoFilenameOut = True

                                            Exit For
                                        End If
                                    Else
                                        ' Export payments with no invoiceinfo;

                                        bExportoFilenameOut = True

                                        Exit For
                                    End If

                                Next oInvoice

                                If bExportoFilenameOut Then

                                    If Not bMultiFiles Then

                                        'Export only payments with StatusCode >= 3
                                        bExportBatch = True
                                    Else

                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sPaymentOwnRef = ""
                                            End If

                                            If sPaymentOwnRef = sOwnRef Then
                                                'Export only payments with StatusCode >= 3
                                                bExportBatch = True
                                            End If
                                        End If

                                    End If
                                Else
                                    ' As in the file scan, a non-qualifying payment of this format
                                    ' is flagged without output.
                                    oPayment.Exported = True
                                End If

                            End If

                            If bExportBatch Then
                                Exit For
                            End If
                        Next oPayment

                        ' The write loop re-tests every payment of the batch, because the batch
                        ' scan stopped at the first hit and says nothing about the rest.
                        If bExportBatch Then

                            For Each oPayment In oBatch.Payments

                                ' Both flags start False for each payment, so a result never
                                ' carries over from the previous payment.
                                bExportPayment = False
                                bExportoFilenameOut = False

                                'Only export payments matching the present export format
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    'Must have outgoing StatusCode >= 3 to export the BANSTA_submessage
                                    If IsNumeric(oPayment.StatusCode) Then
                                        If Val(oPayment.StatusCode) > 2 Then
                                            bExportoFilenameOut = True
                                        End If
                                    Else
                                        bExportoFilenameOut = True
                                    End If

                                    For Each oInvoice In oPayment.Invoices
                                        If IsNumeric(oInvoice.StatusCode) Then
                                            If Val(oInvoice.StatusCode) > 2 Then
                                                bExportoFilenameOut = True

                                                Exit For
                                            End If
                                        Else
                                            ' Export payments with no invoiceinfo;

                                            bExportoFilenameOut = True

                                            Exit For
                                        End If

                                    Next oInvoice

                                    If bExportoFilenameOut Then

                                        If Not bMultiFiles Then

                                            'Export only payments with StatusCode >= 3
                                            bExportPayment = True
                                        Else

                                            If oPayment.VB_ClientNo = sClientNo Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sPaymentOwnRef = ""
                                                End If

                                                If sPaymentOwnRef = sOwnRef Then
                                                    'Export only payments with StatusCode >= 3
                                                    bExportPayment = True
                                                End If
                                            End If

                                        End If
                                    Else
                                        oPayment.Exported = True
                                    End If

                                    ' Only a payment that passed the status test, and in
                                    ' multi-file mode the client and own-reference test, gets a
                                    ' 040 record followed by a 073 record. A payment that passed
                                    ' the status test but failed the client or reference test is
                                    ' neither written nor flagged.
                                    If bExportPayment Then


                                        ' Write BANSTA - SubMessage
                                        ' ==========================
                                        sLine = WriteValrobex_040(oPayment)
                                        oMyFile.WriteLine(sLine)

                                        'IEC 2000
                                        'Referanse RFF + GK

                                        sLine = WriteValrobex_073(oPayment)
                                        oMyFile.WriteLine(sLine)

                                        ' Mark payment as exported;
                                        oPayment.Exported = True

                                    End If   'If bExportPayment Then

                                End If   'If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            Next oPayment
                        End If   'If bExportBatch Then
                    Next oBatch

                End If   'If bExportoBabel Then

            Next oFile

        Catch ex As Exception

            ' Any error, including one from opening the file, is wrapped with the function name,
            ' the payment being handled (Nothing if none yet) and the output file name.
            Throw New Payment.PaymentException("Function: WriteValrobex_S2000_BANSTA" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' The stream is closed on both the normal and the error path, since this runs before
            ' the rethrown exception leaves the function.
            If Not oMyFile Is Nothing Then
                oMyFile.Close()
                oMyFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when no exception occurred, because the Catch always rethrows; the function
        ' never returns False.
        WriteValrobex_S2000_BANSTA = True

    End Function

    ''' <summary>
    ''' Writes a FINSTA statement with one detail record per qualifying batch, taking its values
    ''' from the batch's first payment. Unlike the BANSTA writer there is no status test: a payment
    ''' qualifies by format alone, plus client and own reference in multi-file mode. The 000 and 010
    ''' header pair is written again whenever the balance date or account differs from the previous
    ''' written batch. The 020 and 030 account records are written again whenever the account
    ''' differs.
    ''' </summary>
    Public Function WriteValrobex_S2000_FINSTA(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef sOwnRef As String) As Boolean
        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oMyFile As Scripting.TextStream = Nothing
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oInvoice As Invoice
        Dim oPayment As Payment = Nothing
        ' sOldIAccount and sOldI_Account both hold the last account seen but drive different
        ' records. sOldI_Account triggers the header pair through bWriteMinMax; sOldIAccount
        ' triggers the 020 and 030 account records.
        Dim sOldIAccount As String = ""
        Dim oFreetext As Freetext
        Dim sPaymentOwnRef As String
        Dim sLine As String
        Dim bFileStartWritten As Boolean
        Dim bExportoBabel As Boolean
        Dim bExportBatch As Boolean
        Dim bExportPayment As Boolean
        Dim bExportoFilenameOut As Boolean
        Dim sMessageNo As String = Nothing
        Dim sDATE_Production As String = ""
        Dim oFileSetup As FileSetup
        Dim sEI_MessageNo As String = ""
        ' These trackers are set once per call and not reset per file. A batch in the next file
        ' with the same balance date and account as the last written batch therefore continues
        ' under the existing header, with no new 000 record.
        Dim bWriteMinMax As Boolean = False
        Dim sOldDate_BalanceIN As String = ""
        Dim sOldI_Account As String = ""

        Try

            '-------------------------------------------------------------------------------------
            ' Export OCR/FINSTA-output
            ' =========================
            '
            '-------------------------------------------------------------------------------------

            oFs = New Scripting.FileSystemObject
            oFile = Nothing
            oBatch = Nothing
            oInvoice = Nothing
            oPayment = Nothing
            bExportoBabel = False
            bExportBatch = False
            bExportPayment = False
            bExportoFilenameOut = False
            bFileStartWritten = False

            ' Open the outputfile;
            oMyFile = oFs.OpenTextFile(sFilenameOut, 8, True)

            ' File scan: stops at the first payment of the requested format (and client and own
            ' reference in multi-file mode); unlike BANSTA, nothing is flagged here.
            For Each oFile In oBabelFiles

                bExportoBabel = False

                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                            If Not bMultiFiles Then

                                bExportoBabel = True
                            Else

                                If oPayment.VB_ClientNo = sClientNo Then
                                    If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                        ' Same own-reference extraction as in the BANSTA writer:
                                        ' the text after the first "&?", or empty if the marker is
                                        ' absent.
                                        sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                    Else
                                        sPaymentOwnRef = ""
                                    End If

                                    If sPaymentOwnRef = sOwnRef Then
                                        bExportoBabel = True
                                    End If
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


                If bExportoBabel Then
                    sDATE_Production = ""
                    sEI_MessageNo = ""

                    ' Finn filsetupinfo;
                    For Each oFileSetup In oFile.VB_Profile.FileSetups
                        ' Setup lookup works as in the BANSTA writer, keyed on the first batch's
                        ' first payment.
                        If oFileSetup.FileSetup_ID = oFile.Batches.Item(1).Payments.Item(1).VB_FilenameOut_ID Then
                            If Not EmptyString(oFileSetup.CompanyNo) Then
                                sEI_MessageNo = oFileSetup.CompanyNo
                                sDATE_Production = oFileSetup.AdditionalNo
                                Exit For
                            End If
                        End If
                    Next oFileSetup
                    ' Here the one-time step only fixes sMessageNo; the header records themselves
                    ' are written in the batch loop whenever bWriteMinMax is set.
                    If Not bFileStartWritten Then

                        '140730 Added block for areated EDI_MessageNo
                        If oFile.Batches.Count > 0 Then
                            If oFile.Batches(1).Payments.Count > 0 Then

                                If EmptyString(oFile.EDI_MessageNo) Then
                                    ' Same fallback as in the BANSTA writer. Because this runs
                                    ' only for the first qualifying file, every 010 record in the
                                    ' call carries that file's number.
                                    sMessageNo = VB6.Format(Date.Today, "YYMMDD") & VB6.Format(TimeOfDay, "HHMM") & "0001"
                                Else
                                    sMessageNo = Trim$(oFile.EDI_MessageNo)
                                End If
                            End If
                        End If


                        bFileStartWritten = True
                    End If

                    ' 2. run through and pick up all BatchObjects;
                    ' ==============================================
                    For Each oBatch In oFile.Batches

                        bExportBatch = False

                        ' Batch scan with the same format, client and own-reference tests as the
                        ' file scan; it only decides whether the batch is written.
                        For Each oPayment In oBatch.Payments
                            bExportoFilenameOut = False
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then

                                If Not bMultiFiles Then

                                    bExportBatch = True
                                Else

                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sPaymentOwnRef = ""
                                        End If

                                        If sPaymentOwnRef = sOwnRef Then
                                            bExportBatch = True
                                        End If
                                    End If

                                End If

                            End If

                            If bExportBatch Then
                                Exit For
                            End If
                        Next oPayment

                        ' The detail comes from the batch's first payment, even when that payment
                        ' is not the one that matched the format or client test.
                        If bExportBatch Then
                            ' Bruker kun 1. oPayment i en batch,
                            ' Godkjenner under den forutsetningen at alle Payments i en Batch
                            ' har samme I_Account, Statcode, Bokdato, + sammetypekode;

                            oPayment = oBatch.Payments.Item(1)

                            ' A new balance date forces a new header pair. The first batch
                            ' triggers it because the tracker starts empty, unless its date is
                            ' empty too.
                            If sOldDate_BalanceIN <> oBatch.DATE_BalanceIN Then
                                bWriteMinMax = True
                                sOldDate_BalanceIN = oBatch.DATE_BalanceIN
                            End If
                            ' Her vet vi at vi har eksportert 1 Payment på denne Batch
                            ' 130704 added some lines;
                            If sOldI_Account <> oPayment.I_Account Then
                                ' A change of account also forces the header pair, so a new header
                                ' follows every account switch, even within one balance date.
                                bWriteMinMax = True
                                sOldI_Account = oPayment.I_Account
                            End If


                            ' Example with four written batches. B1 (date D1, account A) gets 000,
                            ' 010, 020, 030 and 040. B2 (D1, A) gets only 040. B3 (D2, A) gets
                            ' 000, 010 and 040, with no account records. B4 (D2, C) gets 000, 010,
                            ' 020, 030 and 040.
                            If bWriteMinMax Then

                                sLine = WriteValrobex_000(oFile, sDATE_Production, sEI_MessageNo)
                                oMyFile.WriteLine(sLine)

                                ' Write kontoutskrift startrecord oppføring - SubMessage;
                                '=====================================
                                sLine = WriteValrobex_010_FINSTA(oFile, "KONTOUT", sMessageNo, oBatch.DATE_BalanceIN)
                                ' This 010 record carries the batch's balance date along with the
                                ' message number fixed earlier.
                                oMyFile.WriteLine(sLine)
                                ' Clearing the flag here means a header pair is written once per
                                ' change, not once per batch.
                                bWriteMinMax = False
                            End If

                            ' The 020 and 030 records depend only on the account, so a date change
                            ' alone does not repeat them.
                            If sOldIAccount <> oPayment.I_Account Then
                                sOldIAccount = oPayment.I_Account

                                ' Write oppdragsreference level 1 - SubMessage;
                                '===============================================
                                sLine = WriteValrobex_020_FINSTA(oBatch, oPayment.MON_AccountCurrency)
                                oMyFile.WriteLine(sLine)


                                ' Write kontonummer LIN - SubMessage;
                                '=============================================

                                sLine = WriteValrobex_030(oBatch, oPayment)
                                oMyFile.WriteLine(sLine)
                            End If

                            ' Write Detail level - SubMessage;
                            '==================================
                            sLine = WriteValrobex_040_FINSTA(oBatch, oPayment)
                            ' The 040 detail line is written for every qualifying batch, whether
                            ' or not headers were repeated.
                            oMyFile.WriteLine(sLine)

                            ' Mark all payments in Batch as exported;

                            For Each oPayment In oBatch.Payments
                                ' Every payment of the batch is flagged Exported, whatever its
                                ' format or client, because the whole batch is reported as one
                                ' detail line.
                                oPayment.Exported = True
                            Next oPayment

                        End If   'If bExportBatch Then

                    Next oBatch   'oBatches

                End If   'If bExportoBabel Then

            Next oFile

        Catch ex As Exception

            ' Wrapped as in the BANSTA writer; oPayment may be the batch's first payment or the
            ' last one flagged, rather than the one being scanned.
            Throw New Payment.PaymentException("Function: WriteValrobex_S2000_FINSTA" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oMyFile Is Nothing Then
                oMyFile.Close()
                oMyFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' As in the BANSTA writer, this is reached only on success.
        WriteValrobex_S2000_FINSTA = True

    End Function

    ''' <summary>
    ''' Writes CONTRL records: a 000 header once per call, then a 001 and a 010 CONTRL record for
    ''' each file that holds a payment with status above 2. No payment lines are written, and every
    ''' payment of a reported file is flagged Exported. When the input came from pain.002 files,
    ''' statuses are first rewritten so the same test can select them.
    ''' </summary>
    Public Function WriteValrobex_S2000_CONTRL(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef sOwnRef As String) As Boolean
        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oMyFile As Scripting.TextStream = Nothing
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oInvoice As Invoice
        Dim oPayment As Payment = Nothing
        Dim oFreetext As Freetext
        Dim sPaymentOwnRef As String
        Dim sLine As String
        Dim sMessageNo As String
        Dim bFileStartWritten As Boolean
        Dim bExportoBabel As Boolean
        Dim bExportBatch As Boolean
        Dim bExportPayment As Boolean
        Dim bExportoFilenameOut As Boolean
        Dim sDATE_Production As String = ""
        Dim oFileSetup As FileSetup
        Dim sEI_MessageNo As String = ""

        Try

            '
            ' NB 3072 Hvis det leses inn pain.002.003.03-filer, må de settes som eksportert her i funksjonen,
            '         Benytter funksjonen for å skrive en CONTRL-fil basert på innlest pain.002-fil
            '
            If oBabelFiles.Count > 0 Then
                ' Only the first file's ImportFormat is checked, but the rewrite then runs over
                ' every file in the set.
                If oBabelFiles.Item(1).ImportFormat = BabelFiles.FileType.Pain002 Or oBabelFiles.Item(1).ImportFormat = BabelFiles.FileType.Pain002_Rejected Then
                    For Each oFile In oBabelFiles

                        ' The file id becomes the EDI message number for each file.
                        oFile.EDI_MessageNo = oFile.File_id

                        ' File and batch codes 01 or 02 become 7, and every other code becomes 4;
                        ' both results are above 2.
                        If oFile.StatusCode = "01" Or oFile.StatusCode = "02" Then
                            oFile.StatusCode = "7"
                        Else
                            oFile.StatusCode = "4"
                        End If

                        For Each oBatch In oFile.Batches

                            If oBatch.StatusCode = "01" Or oBatch.StatusCode = "02" Then
                                oBatch.StatusCode = "7"
                            Else
                                oBatch.StatusCode = "4"
                            End If

                            For Each oPayment In oBatch.Payments

                                ' Payments at 01 or 02 become 7 and pass the status test below.
                                ' Other payment codes are left as they are and qualify only if Val
                                ' reads them as above 2.
                                If oPayment.StatusCode = "01" Or oPayment.StatusCode = "02" Then
                                    oPayment.StatusCode = "7"
                                End If

                            Next

                        Next

                    Next

                End If
            End If
            '
            '-------------------------------------------------------------------------------------
            ' Export OCR/CONTRL-output
            ' =========================
            '
            '-------------------------------------------------------------------------------------

            oFs = New Scripting.FileSystemObject
            oFile = Nothing
            oBatch = Nothing
            oInvoice = Nothing
            oPayment = Nothing
            bExportoBabel = False
            bExportBatch = False
            bExportPayment = False

            bExportoFilenameOut = False


            ' Open the outputfile;
            oMyFile = oFs.OpenTextFile(sFilenameOut, 8, True)


            For Each oFile In oBabelFiles

                bExportoBabel = False

                For Each oBatch In oFile.Batches

                    For Each oPayment In oBatch.Payments

                        bExportoFilenameOut = False

                        'Only export payments matching the present export format
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            ' Unlike BANSTA there is no IsNumeric check. Val reads leading digits
                            ' only, so "3A" counts as 3 and qualifies, while an empty or
                            ' letter-led status gives 0 and does not.
                            If Val(oPayment.StatusCode) > 2 Then
                                bExportoFilenameOut = True
                            End If

                            For Each oInvoice In oPayment.Invoices
                                ' Invoices can only add a qualifying status; the first one above 2
                                ' marks the payment and ends the loop.
                                If Val(oInvoice.StatusCode) > 2 Then
                                    bExportoFilenameOut = True

                                    Exit For
                                End If

                            Next oInvoice

                            If bExportoFilenameOut Then

                                If Not bMultiFiles Then

                                    'Export only payments with StatusCode >= 3
                                    bExportoBabel = True
                                Else

                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            sPaymentOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sPaymentOwnRef = ""
                                        End If

                                        If sPaymentOwnRef = sOwnRef Then
                                            'Export only payments with StatusCode >= 3
                                            bExportoBabel = True
                                        End If
                                    End If

                                End If
                            Else
                                ' Payments of this format that do not qualify are flagged Exported
                                ' without output, as in BANSTA.
                                oPayment.Exported = True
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
                    sDATE_Production = ""
                    sEI_MessageNo = ""

                    ' Finn filsetupinfo;
                    For Each oFileSetup In oFile.VB_Profile.FileSetups
                        ' Setup lookup works as in the other writers, keyed on the first batch's
                        ' first payment.
                        If oFileSetup.FileSetup_ID = oFile.Batches.Item(1).Payments.Item(1).VB_FilenameOut_ID Then
                            If Not EmptyString(oFileSetup.CompanyNo) Then
                                sEI_MessageNo = oFileSetup.CompanyNo
                                sDATE_Production = oFileSetup.AdditionalNo
                                Exit For
                            End If
                        End If
                    Next oFileSetup
                    ' Only the 000 header is once per call here; the 001 and 010 records below
                    ' repeat for every qualifying file.
                    If Not bFileStartWritten Then
                        sLine = WriteValrobex_000(oFile, sDATE_Production, sEI_MessageNo)
                        oMyFile.WriteLine(sLine)

                        bFileStartWritten = True
                    End If

                    ' Remark - Writes for each vedlegg 001-record;
                    '131011
                    sLine = WriteValrobex_001(oFile, sDATE_Production, sEI_MessageNo)
                    ' The 001 record receives the same setup values as the 000 header.
                    oMyFile.WriteLine(sLine)

                    'IEC 010 CONTRL segmentet angir filtype CONTRL for logistikkhåndtering
                    sLine = WriteValrobex_010(oFile, "CONTRL", "")
                    ' The 010 record is written with an empty message number, so sMessageNo plays
                    ' no part in this writer.
                    oMyFile.WriteLine(sLine)

                    ' Every payment of the reported file is flagged Exported, including payments
                    ' of other formats or clients.
                    For Each oBatch In oFile.Batches

                        For Each oPayment In oBatch.Payments
                            oPayment.Exported = True
                        Next oPayment

                    Next oBatch


                End If   'If bExportoBabel Then

            Next oFile

        Catch ex As Exception

            ' Errors from the pain.002 rewrite are wrapped as well, since it runs inside the same
            ' Try; oPayment then holds the last payment visited there.
            Throw New Payment.PaymentException("Function: WriteValrobex_S2000_CONTRL" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oMyFile Is Nothing Then
                oMyFile.Close()
                oMyFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only on success, since the Catch always rethrows.
        WriteValrobex_S2000_CONTRL = True

    End Function

End Module
