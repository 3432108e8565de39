' Writes payment data from a BabelFiles tree (files, batches, payments, invoices) into three
' different text layouts, each appended to the output file. Every writer makes two passes over
' each BabelFile. The first scan checks whether any payment meets the writer's selection rule, and
' the second pass works batch by batch and writes lines only for the payments that qualify.
' Selection depends on bMultiFiles: when it is False every candidate payment is taken, and when it
' is True the account and client number must match the arguments. Option Compare Text makes every
' string = comparison below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles

Partial Module WriteSpecial
    ''' <summary>
    ''' Writes one semicolon-separated line per selected payment: name, Adr2, Adr1, zip, city and
    ''' amount. A payment is selected when its StatusCode is not "-1". In multi-file mode it must
    ''' also have an I_Account equal to sI_Account (or sI_Account is empty) and a client number that
    ''' is empty or equals sClientNo. After each batch it updates the sequence-number state of the
    ''' batch's profile. Returns True on success; any error is rethrown as a PaymentException.
    ''' </summary>
    Public Function WriteOneTimeFormat(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef iFormat As BabelFiles.FileType) As Boolean

        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oFile As Scripting.TextStream = Nothing
        Dim nTotalAmount As Double
        Dim nInvoiceAmount As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim i As Short
        Dim sMySQL As String
        Dim sRemittanceText As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client = Nothing
        Dim oaccount As Account
        Dim bWriteBatch As Boolean, bExportoBabel As Boolean, bWritePayment As Boolean, bWriteInvoice As Boolean
        Dim sLine As String
        Dim bFirstAccountWritten As Boolean
        ' Starts at zero and is read from the file setup only in the PerFilesetup case below.
        Dim dSeqNoTotal As Double = 0
        Dim bAccountIsProcessed As Boolean
        Dim sVoucherNo As String
        Dim sVoucherPrefix As String = Nothing
        Dim iVoucherNoLength As Short = 0
        Dim sOldAccount As String
        Dim sOwnRef As String
        Dim sText As String
        Dim bCorrectPayment As Boolean

        Try
            bWriteInvoice = False
            bAccountIsProcessed = False
            bFirstAccountWritten = True
            sOwnRef = ""
            sText = ""
            sOwnRef = ""

            'Open the file
            oFs = New Scripting.FileSystemObject
            ' ForAppending with create = True creates the file if it is missing and otherwise
            ' keeps its existing content. TristateFalse opens it as ASCII text.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabelFile In oBabelFiles
                ' Reset for each BabelFile, so one file's match does not carry over to the next.
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Payments with status "-1" never qualify in any of the three passes of
                        ' this function.
                        If oPayment.StatusCode <> "-1" Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            Else
                                ' Or evaluates both sides; an empty sI_Account acts as a wildcard
                                ' that accepts every account.
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    ' A payment without a client number is accepted for any
                                    ' sClientNo. One with a client number must equal sClientNo,
                                    ' compared case-insensitively.
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBabel = True
                                        End If
                                    Else
                                        bExportoBabel = True
                                    End If
                                End If
                            End If
                            If bExportoBabel Then
                                ' One qualifying payment is enough. This exit and the one after
                                ' the batch loop end the scan early.
                                Exit For
                            End If
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch

                ' BabelFiles with no qualifying payment produce no lines and no profile updates.
                If bExportoBabel Then
                    nTotalAmount = 0
                    For Each oBatch In oBabelFile.Batches
                        bWriteBatch = False
                        ' This batch scan visits every payment without stopping early. It only
                        ' decides whether the batch gets its write pass.
                        For Each oPayment In oBatch.Payments
                            If oPayment.StatusCode <> "-1" Then
                                If Not bMultiFiles Then
                                    bWriteBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bWriteBatch = True
                                            End If
                                        Else
                                            bWriteBatch = True
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment

                        ' bWriteBatch only gates the write pass; the profile update after it runs
                        ' for every batch.
                        If bWriteBatch Then
                            bAccountIsProcessed = False
                            nInvoiceAmount = 0
                            For Each oPayment In oBatch.Payments
                                ' Reset per payment, so a payment that fails the test is never
                                ' written because of the previous one.
                                bWritePayment = False
                                'Only output to file for correct client...
                                If oPayment.StatusCode <> "-1" Then
                                    If Not bMultiFiles Then
                                        bWritePayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bWritePayment = True
                                                End If
                                            Else
                                                bWritePayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bWritePayment Then
                                    sLine = ""
                                    If EmptyString(oPayment.E_Name) Then
                                        sLine = sLine
                                    End If
                                    ' The assignment starts the line afresh with the name; the
                                    ' columns then come in the order name, Adr2, Adr1, zip, city,
                                    ' all trimmed.
                                    sLine = Trim(oPayment.E_Name) & ";"
                                    sLine = sLine & Trim(oPayment.E_Adr2) & ";"
                                    sLine = sLine & Trim(oPayment.E_Adr1) & ";"
                                    If EmptyString(oPayment.E_Zip) Then
                                        sLine = sLine
                                    End If
                                    sLine = sLine & Trim(oPayment.E_Zip) & ";"
                                    If EmptyString(oPayment.E_City) Then
                                        sLine = sLine
                                    End If
                                    sLine = sLine & Trim(oPayment.E_City) & ";"
                                    ' MON_InvoiceAmount is held in hundredths and divided by 100.
                                    ' For example 123456 gives "1234.56" and 5 gives "0.05", since
                                    ' "##0.00" keeps one integer digit. The decimal separator
                                    ' comes from the current culture, because no Replace is
                                    ' applied here.
                                    sLine = sLine & VB6.Format(oPayment.MON_InvoiceAmount / 100, "##0.00")
                                    oFile.WriteLine(sLine)
                                    ' Flags the payment so later steps can tell it has been
                                    ' written.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If

                        ' Runs after every batch of a qualifying BabelFile, whether or not the
                        ' batch had lines written. It uses the file setup selected by iFormat_ID.
                        If oBatch.VB_ProfileInUse Then
                            Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                ' The file setup's SeqNoTotal is stored back, and the profile and
                                ' setup statuses are set so the profile collection records a
                                ' change.
                                Case BabelFiles.SeqnoType.PerFilesetup
                                    dSeqNoTotal = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = dSeqNoTotal
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
                                Case BabelFiles.SeqnoType.PerClient
                                    ' Str puts a leading space before non-negative numbers, so
                                    ' Trim is needed before padding the sequence number with zeros
                                    ' to iVoucherNoLength after the prefix.
                                    sVoucherNo = sVoucherPrefix & PadLeft(Trim(Str(dSeqNoTotal)), iVoucherNoLength, "0")
                                    ' The client's voucher number and status are updated only when
                                    ' a client object is present; the profile and setup are
                                    ' flagged in either case.
                                    If Not oClient Is Nothing Then
                                        oClient.VoucherNo = sVoucherNo
                                        oClient.Status = Profile.CollectionStatus.Changed
                                    End If
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                                Case Else
                                    ' Any other sequence type raises error 12002. The Catch below
                                    ' turns it into a PaymentException, which ends the export with
                                    ' the file closed.
                                    Err.Raise(12002, "WriteGenericPelnoVik_InnbetalingsFile", LRS(12002, "Navision", sFilenameOut, Nothing))
                            End Select
                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception
            ' oPayment is the payment last reached by a loop, which gives the exception the record
            ' being handled when the failure occurred.
            Throw New Payment.PaymentException("Function: WriteOneTimeFormat" & vbNewLine & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Runs on both success and failure, so lines already written are flushed and the file
            ' handle is released.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when no exception was thrown; callers learn of failures through the
        ' PaymentException.
        Return True

    End Function

    ''' <summary>
    ''' Writes a tab-separated file: a header row, then one row per invoice of each selected
    ''' payment. A payment is selected when its VB_FilenameOut_ID equals iFormat_ID and it is not
    ''' marked OmitExport. In multi-file mode its client number must also equal sClientNo.
    ''' eTypeofRecords then limits the output to OCR or non-OCR payments. Returns True on success;
    ''' errors are rethrown as PaymentException.
    ''' </summary>
    Public Function WriteSGClientCSV(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeofRecords As BabelFiles.TypeofRecords) As Boolean

        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oFile As Scripting.TextStream = Nothing
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bWriteBatch As Boolean, bExportoBabel As Boolean, bWritePayment As Boolean
        Dim lCounter As Integer, iSum As Integer

        Try
            lCounter = 0
            oFs = New Scripting.FileSystemObject
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            ' The header has 17 columns, and each data row below fills the same 17 in order.
            ' Because the file is opened for appending, every call adds a header, even when no
            ' data rows follow.
            sLine = "Kontonr" & vbTab & "Navn" & vbTab & "Adresse1" & vbTab & "Adresse2" & vbTab & "Bokf.dato" & vbTab & "Val.dato" & vbTab & "Forfall" & vbTab & "Kode" & vbTab & "Tekst" & vbTab & "Bilagsnr" & vbTab & "Transbeløp" & vbTab & "Valutakode" & vbTab & "Valutabeløp" & vbTab & "Refnr." & vbTab & "Selger" & vbTab & "Prosjekt" & vbTab & "Fritekst"
            oFile.WriteLine(sLine)

            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only payments routed to this output (VB_FilenameOut_ID equal to
                        ' iFormat_ID) take part.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            Else
                                ' The outer equality already requires a matching client number, so
                                ' the inner checks pass exactly when the two numbers are equal,
                                ' including when both are empty.
                                If oPayment.VB_ClientNo = sClientNo Then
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
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch

                If bExportoBabel Then
                    For Each oBatch In oBabelFile.Batches
                        bWriteBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bWriteBatch = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bWriteBatch = True
                                            End If
                                        Else
                                            bWriteBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            ' Unlike WriteOneTimeFormat, the batch scan stops at the first
                            ' qualifying payment.
                            If bWriteBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bWriteBatch Then
                            For Each oPayment In oBatch.Payments
                                bWritePayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bWritePayment = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bWritePayment = True
                                                End If
                                            Else
                                                bWritePayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                ' OmitExport removes a payment from the output even when it
                                ' qualifies by output id and client.
                                If bWritePayment And Not oPayment.OmitExport Then
                                    ' NotOcr takes non-OCR payments plus cancelled OCR ones, and
                                    ' OCRonly takes OCR payments that are not cancelled. With any
                                    ' other eTypeofRecords value nothing is written.
                                    If (eTypeofRecords = BabelFiles.TypeofRecords.NotOcr And (Not IsOCR(oPayment.PayCode) Or oPayment.Cancel)) Or (eTypeofRecords = BabelFiles.TypeofRecords.OCRonly And (IsOCR(oPayment.PayCode) And Not oPayment.Cancel)) Then
                                        ' Payment-level fields are repeated on every invoice row,
                                        ' and a payment without invoices writes no rows.
                                        For Each oInvoice In oPayment.Invoices
                                            lCounter = lCounter + 1
                                            sLine = ""
                                            sLine = sLine & oInvoice.CustomerNo & vbTab
                                            sLine = sLine & oPayment.E_Name & vbTab
                                            sLine = sLine & oPayment.E_Adr1 & vbTab
                                            sLine = sLine & oPayment.E_Adr2 & vbTab
                                            ' The dates are concatenated as they are; Option
                                            ' Strict Off lets them convert to text implicitly.
                                            sLine = sLine & oPayment.DATE_Payment & vbTab
                                            sLine = sLine & oPayment.DATE_Value & vbTab
                                            ' The Forfall column is always left empty.
                                            sLine = sLine & vbTab
                                            ' The Kode column holds only "OCR" or "OTHER", based
                                            ' on the payment's PayCode.
                                            If IsOCR(oPayment.PayCode) Then
                                                sLine = sLine & "OCR" & vbTab
                                            Else
                                                sLine = sLine & "OTHER" & vbTab
                                            End If
                                            ' The invoice's bank reference fills the Tekst column,
                                            ' and the payment's VoucherNo fills Bilagsnr.
                                            sLine = sLine & oInvoice.REF_Bank & vbTab
                                            sLine = sLine & oPayment.VoucherNo & vbTab
                                            'Negative amounts are written with the opposite sign
                                            sLine = sLine & Replace(VB6.Format(oPayment.MON_InvoiceAmount / -100, "####0.00"), ",", ".") & vbTab
                                            sLine = sLine & oPayment.MON_InvoiceCurrency & vbTab
                                            ' "###00.00" forces at least two integer digits. For
                                            ' example an original amount of 500 gives "-05.00".
                                            sLine = sLine & Replace(VB6.Format(oPayment.MON_OriginallyPaidAmount / -100, "###00.00"), ",", ".") & vbTab
                                            sLine = sLine & oInvoice.InvoiceNo & vbTab
                                            sLine = sLine & oPayment.ExtraD1 & vbTab
                                            sLine = sLine & oPayment.ExtraD2 & vbTab
                                            ' Only the first free text of the invoice is written;
                                            ' any further free texts are left out.
                                            If oInvoice.Freetexts.Count > 0 Then
                                                sLine = sLine & oInvoice.Freetexts(1).Text
                                            Else
                                                sLine = sLine & ""
                                            End If
                                            oFile.WriteLine(sLine)
                                        Next oInvoice
                                        ' Only non-OCR payments are flagged as exported. OCR
                                        ' payments written in OCRonly mode keep their Exported
                                        ' value.
                                        If Not IsOCR(oPayment.PayCode) Then
                                            oPayment.Exported = True
                                        End If
                                    End If
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception
            ' The same wrapping as in WriteOneTimeFormat, with this function's name in the
            ' message.
            Throw New Payment.PaymentException("Function: WriteSGClientCSV" & vbNewLine & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Closes the file on both success and failure.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Writes semicolon-separated direct-payment-letter records, one per qualifying invoice. A
    ''' payment qualifies when its VB_FilenameOut_ID equals iFormat_ID, its ExtraD1 is "DIR" and its
    ''' MATCH_Matched is greater than 1. In multi-file mode it must also have an I_Account equal to
    ''' sI_Account and a client number that is empty or equals sClientNo. Most columns come from
    ''' tab-separated fields of the invoice's Extra1, and the rest are fixed values. Payments are
    ''' not flagged as exported here.
    ''' </summary>
    Public Function WriteSG_DirekteBetalingsbrev(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeofRecords As BabelFiles.TypeofRecords) As Boolean

        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oFile As Scripting.TextStream = Nothing
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bWriteBatch As Boolean, bExportoBabel As Boolean, bWritePayment As Boolean
        Dim lCounter As Integer, iSum As Integer

        Try
            lCounter = 0
            oFs = New Scripting.FileSystemObject
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            Else
                                ' Unlike WriteOneTimeFormat, an empty sI_Account is not a
                                ' wildcard; the account must match exactly, ignoring case.
                                If oPayment.I_Account = sI_Account Then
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
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch

                If bExportoBabel Then
                    For Each oBatch In oBabelFile.Batches
                        bWriteBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bWriteBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bWriteBatch = True
                                            End If
                                        Else
                                            bWriteBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            ' The batch scan stops at the first qualifying payment, as in
                            ' WriteSGClientCSV.
                            If bWriteBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bWriteBatch Then
                            For Each oPayment In oBatch.Payments
                                bWritePayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bWritePayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bWritePayment = True
                                                End If
                                            Else
                                                bWritePayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                ' eTypeofRecords plays no part in selection in this function.
                                If bWritePayment Then
                                    ' UCase together with Option Compare Text means any casing of
                                    ' "dir" matches.
                                    If UCase(oPayment.ExtraD1) = "DIR" And oPayment.MATCH_Matched > 1 Then
                                        For Each oInvoice In oPayment.Invoices
                                            ' An invoice must be both final and matched before its
                                            ' match type is checked.
                                            If oInvoice.MATCH_Final And oInvoice.MATCH_Matched Then
                                                ' Only invoices matched on customer or on invoice
                                                ' produce a line; every other match type is skipped.
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    lCounter = lCounter + 1
                                                    sLine = ""
                                                    sLine = sLine & "2825;"
                                                    sLine = sLine & "Direct Payment Letter;"
                                                    ' Extra1 is split on tabs by xDelim. The field
                                                    ' positions are used in the order 9, 1, 2, 3, 4, 6,
                                                    ' 5, 7, 10, 8, with the client number and blanks
                                                    ' placed between them.
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 9, "", "", "") & ";"
                                                    sLine = sLine & oInvoice.MATCH_ClientNo & ";"
                                                    sLine = sLine & ";"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 1, "", "", "") & ";"
                                                    sLine = sLine & "no_NO;"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 2, "", "", "") & ";"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 3, "", "", "") & ";"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 4, "", "", "") & ";"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 6, "", "", "") & ";"
                                                    sLine = sLine & ";"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 5, "", "", "") & ";"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 7, "", "", "") & ";"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 10, "", "", "") & ";"
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 8, "", "", "") & ";"
                                                    ' CStr writes the invoice amount in its stored units
                                                    ' without dividing by 100, unlike the other two
                                                    ' writers. Its text form follows the current
                                                    ' culture.
                                                    sLine = sLine & CStr(oInvoice.MON_InvoiceAmount) & ";"
                                                    ' The due date column holds the date of the export
                                                    ' run, not a date taken from the payment or invoice.
                                                    sLine = sLine & VB6.Format(Now, "DD.MM.YY") & ";" 'Forfall
                                                    sLine = sLine & ";" 'Bonus_Payment
                                                    sLine = sLine & ";" 'Reminder_PreHandlingCode
                                                    sLine = sLine & ";" 'Reminder_SpecialMessage
                                                    sLine = sLine & ";" 'Reminder_SpecialPrint
                                                    sLine = sLine & ";" 'Reminder_Reminder
                                                    sLine = sLine & ";" 'Reminder_Interest
                                                    sLine = sLine & ";"
                                                    sLine = sLine & ";"
                                                    ' From here most columns are constant literals,
                                                    ' written the same on every line.
                                                    sLine = sLine & "DABANO22;" 'PrintmeterID
                                                    ' Extra1 field 10 appears a second time here; it was
                                                    ' already written a few columns earlier.
                                                    sLine = sLine & xDelim(oInvoice.Extra1, vbTab, 10, "", "", "") & ";" 'CustomerNo
                                                    sLine = sLine & ";"
                                                    sLine = sLine & ";" 'ZipCode
                                                    sLine = sLine & ";" 'City
                                                    ' The payment's currency fills the PaymentCurrency
                                                    ' column.
                                                    sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'PaymentCurrency
                                                    sLine = sLine & "0012345678;" 'BIC
                                                    sLine = sLine & "Eksempel Finans AS;" 'BankName
                                                    sLine = sLine & ";" 'CustomerNo
                                                    sLine = sLine & "no_NO;" 'Country
                                                    sLine = sLine & "Eksempelveien 1;" 'Adr1
                                                    sLine = sLine & "Postboks 1;" 'Adr2
                                                    sLine = sLine & ";" 'Adr3
                                                    sLine = sLine & "Eksempelby;"
                                                    sLine = sLine & ";"
                                                    sLine = sLine & "0001;"
                                                    sLine = sLine & "Norge;" 'CountryName
                                                    sLine = sLine & ";" 'AdressLine
                                                    sLine = sLine & ";" 'DefaultImportAccount
                                                    ' The receiving account of the payment fills the
                                                    ' column after the empty DefaultImportAccount
                                                    ' column.
                                                    sLine = sLine & oPayment.I_Account & ";" 'DefaultImportAccount
                                                    sLine = sLine & ";" 'ReceivableImportMark
                                                    sLine = sLine & ";" 'ReceivablePrivDisp
                                                    sLine = sLine & ";" 'CashDiscPrivDisp
                                                    ' No Exported flag is set, so the payments keep
                                                    ' whatever Exported value they already had.
                                                    oFile.WriteLine(sLine)
                                                End If
                                            End If
                                        Next oInvoice
                                    End If
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception
            ' The same wrapping as in the other writers, naming this function.
            Throw New Payment.PaymentException("Function: WriteSG_DirekteBetalingsbrev" & vbNewLine & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Closes the file on both success and failure so that written lines are kept.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        Return True

    End Function

End Module
