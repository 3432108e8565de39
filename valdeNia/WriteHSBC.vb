' Builds a comma-separated ACH credit file from the loaded payment files. WriteHSBC_SG_ACH runs
' the same selection twice. The first pass writes nothing and only counts records into
' iNoOfRecords. The second pass appends the lines to the output file, so the file header written
' then can carry that count. In each selected batch, GroupPayments marks one group at a time, and
' each group becomes one batch header from WriteHSBC_SG_ACH_BatchStart followed by one line per
' invoice from WriteHSBC_SG_ACH_Payment. Option Compare Text makes the account and reference
' comparisons below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Module WriteHSBC
    Dim sLine As String
    Dim oBatch As Batch
    Dim nBatchDebitAmount, nBatchCreditAmount As Double
    Dim nFileDebitAmount, nFileCreditAmount, nFileAmount As Double
    ''' <summary>
    ''' Filled in by the counting pass and printed in the file header during the writing pass. It
    ''' counts the header itself, each batch header and each invoice line.
    ''' </summary>
    Dim iNoOfRecords As Double = 0
    ''' <summary>
    ''' Incremented by every batch header in both passes and never reset in the shown code. The
    ''' writing pass therefore continues numbering where the counting pass stopped, and the value
    ''' carries over between calls.
    ''' </summary>
    Dim iBatchSequence As Integer = 0

    Dim sSpecial As String

    ''' <summary>
    ''' Returns True once both passes finish. Any error is rethrown as a PaymentException carrying
    ''' the payment in progress and the output filename. With bMultiFiles False, every non-cancelled
    ''' payment whose VB_FilenameOut_ID equals iFormat_ID is exported. With True, it must also have
    ''' I_Account equal to sI_Account and a REF_Own suffix equal to sOwnRef.
    ''' </summary>
    Public Function WriteHSBC_SG_ACH(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef sCompanyNo As String, ByVal sBranch As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oTS As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim bExportoBabel, bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bFileStartWritten As Boolean

        Dim iBabelCount As Integer

        Dim oGroupPayments As GroupPayments

        Dim lIndex As Long
        Dim sOldREF_Own As String

        Try

            iNoOfRecords = 0

            ' Pass 1 only counts and pass 2 writes. Both passes run identical selection logic, so
            ' the header count matches the lines actually written.
            For iBabelCount = 1 To 2
                ' The counting pass set Exported on the payments it handled. Clearing it here lets
                ' the writing pass start from the same unexported state.
                If iBabelCount = 2 Then
                    For Each oBabel In oBabelFiles
                        For Each oBatch In oBabel.Batches
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    oPayment.Exported = False
                                End If
                            Next oPayment
                        Next oBatch
                    Next oBabel
                    ' The flag was set during counting, so it is reset here to make pass 2 write
                    ' the header again.
                    bFileStartWritten = False
                End If

                ' A fresh grouping object is created for each pass and released at the end of the
                ' pass.
                oGroupPayments = New GroupPayments
                oGroupPayments.GroupCrossBorderPayments = True
                oGroupPayments.SetGroupingParameters(True, True, False, True, True, True, False, False, False)

                If iBabelCount = 2 Then
                    oFs = New Scripting.FileSystemObject
                    ' Opened for appending and created if missing, so an existing file is
                    ' extended, not replaced.
                    oTS = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
                End If

                For Each oBabel In oBabelFiles

                    bExportoBabel = False

                    ' Var brukt til spesialbehandling nedenfor pr rec_type
                    sSpecial = oBabel.Special

                    ' Check at det finnes minst en betaling som skal med
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel Then
                                    If bMultiFiles = False Then
                                        bExportoBabel = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                ' Takes everything after the first "&?". For
                                                ' "ABC&?XYZ", InStr gives 4 and Len gives 8, so
                                                ' Right keeps 8 - 4 - 1 = 3 characters: "XYZ". A
                                                ' REF_Own without "&?" only matches an empty
                                                ' sOwnRef.
                                                sOldREF_Own = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOldREF_Own = ""
                                            End If

                                            If sOldREF_Own = sOwnRef Then
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' One qualifying payment is enough to include this babel file, so the
                            ' scan stops at the first one.
                            If bExportoBabel Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oBatch

                    If bExportoBabel Then

                        ' The header goes out once per pass, just before the first babel file that
                        ' has something to export. If nothing qualifies, no header is written at
                        ' all.
                        If bFileStartWritten = False Then
                            sLine = WriteHSBC_SG_ACH_FileStart(sCompanyNo, sBranch)
                            If iBabelCount = 2 Then
                                oTS.WriteLine(sLine)
                            Else
                                iNoOfRecords = iNoOfRecords + 1
                            End If
                            bFileStartWritten = True
                        End If

                        'Loop thorugh all the batch elements of the1BabelFiles collection
                        For Each oBatch In oBabel.Batches
                            'Loop thorugh all the payment elements of the Batches collection
                            bExportoBatch = False
                            ' Same qualification test as above, applied per batch, so batches with
                            ' no qualifying payment get no batch header.
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not oPayment.Cancel Then

                                        If bMultiFiles = False Then
                                            bExportoBatch = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sOldREF_Own = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOldREF_Own = ""
                                                End If

                                                If sOldREF_Own = sOwnRef Then
                                                    bExportoBatch = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoBatch Then
                                    Exit For
                                End If
                            Next oPayment

                            If bExportoBatch Then
                                ' Repeat until all payments in the batch are exported
                                For lIndex = 1 To oBatch.Payments.Count

                                    'Group payments
                                    oGroupPayments.Batch = oBatch
                                    oGroupPayments.MarkIdenticalPayments(True)

                                    'Write BatchStart record
                                    sLine = WriteHSBC_SG_ACH_BatchStart(oBabel, oBatch)
                                    If iBabelCount = 2 Then
                                        oTS.WriteLine(sLine)
                                    Else
                                        iNoOfRecords = iNoOfRecords + 1
                                    End If

                                    'Loop through all the payment elements of the Batches collection
                                    For Each oPayment In oBatch.Payments
                                        bExportoPayment = False
                                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                            If Not oPayment.Cancel Then

                                                If bMultiFiles = False Then
                                                    bExportoPayment = True
                                                Else
                                                    If oPayment.I_Account = sI_Account Then
                                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                            sOldREF_Own = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                        Else
                                                            sOldREF_Own = ""
                                                        End If

                                                        If sOldREF_Own = sOwnRef Then
                                                            bExportoPayment = True
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Cancelled payments of this format are flagged
                                                ' exported without any line being written.
                                                oPayment.Exported = True
                                            End If
                                        End If
                                        If bExportoPayment = True Then
                                            ' Only payments marked in the current group are
                                            ' written. Qualifying payments outside the group are
                                            ' left for a later round.
                                            If oPayment.SpecialMark = True Then
                                                ' continue
                                            Else
                                                bExportoPayment = False
                                            End If
                                        End If

                                        If bExportoPayment = True Then

                                            ' Writes one SEQPTY line per invoice, so a payment
                                            ' with three invoices adds three records.
                                            For Each oInvoice In oPayment.Invoices
                                                sLine = WriteHSBC_SG_ACH_Payment(oPayment, oInvoice)
                                                If iBabelCount = 2 Then
                                                    oTS.WriteLine(sLine)
                                                Else
                                                    iNoOfRecords = iNoOfRecords + 1
                                                End If
                                            Next oInvoice

                                            ' set mark when exported
                                            oPayment.Exported = True
                                        End If

                                    Next oPayment

                                    ' The marks must be cleared here. Otherwise the next round's
                                    ' batch header would also count this group's payments, and the
                                    ' payment loop would write them again.
                                    oGroupPayments.RemoveSpecialMark()

                                    ' New 02.03.2017 - added test to avoid endless loops
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If

                                Next lIndex

                            End If 'if bExportoBatch=True Then
                        Next oBatch

                    End If 'If bExportoBabel Then

                Next oBabel

                If Not oGroupPayments Is Nothing Then     'Clear the groupPayments object
                    oGroupPayments = Nothing
                End If

            Next iBabelCount

        Catch exceptionError As Exception

            If Not oGroupPayments Is Nothing Then     'Clear the groupPayments object
                oGroupPayments = Nothing
            End If

            ' The payment passed along is whichever one the loops last reached, which identifies
            ' roughly where the failure happened.
            Throw New Payment.PaymentException("Function: WriteHSBC_SG_ACH" & vbCrLf & exceptionError.Message, exceptionError, oPayment, "", sFilenameOut)

        Finally
            ' Runs on success and on error. During pass 1 the stream was never opened and stays
            ' Nothing.
            If Not oTS Is Nothing Then
                oTS.Close()
                oTS = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        WriteHSBC_SG_ACH = True

    End Function

    ''' <summary>
    ''' Produces the single IFH header line from the company ID and branch code, passed through
    ''' without validation or padding.
    ''' </summary>
    Private Function WriteHSBC_SG_ACH_FileStart(ByRef sCompanyNo As String, ByRef sBranch As String) As String

        'Bytes    Content                           Values
        '  3       Constant                          IFH
        '  5       Constant                          IFILE
        '  3       Constant                          CSV
        '  9       Company ID                        9 digit
        '  3       O/S Branch Code                   3 digit
        ' 14       Current Date and Time             YYYYMMDDhhmmss
        '  1       Constant                          P
        '  3       Version and Release               1.0


        Dim sLine As String

        sLine = "IFH,"
        sLine = sLine & "IFILE,"
        sLine = sLine & "CSV,"
        sLine = sLine & sCompanyNo & ","
        sLine = sLine & sBranch & ","
        ' Writes date and time run together as yyyyMMddHHmmss, then again as separate yyyy/MM/dd
        ' and HH:mm:ss fields. Month and day are zero-padded, so month 3 becomes "03".
        sLine = sLine & Format(Today, "yyyyMMdd") & Format(TimeOfDay, "HHmmss") & ","
        sLine = sLine & CStr(Year(Now)) _
                      & "/" _
                      & vb_Utils.PadLeft(CStr(Month(Now)), 2, "0") _
                      & "/" _
                      & vb_Utils.PadLeft(CStr(Microsoft.VisualBasic.DateAndTime.Day(Now)), 2, "0") _
                      & ","
        sLine = sLine & Format(TimeOfDay, "HH:mm:ss") & ","
        sLine = sLine & "P,"
        sLine = sLine & "1.0,"
        ' The count comes from the counting pass. With one batch header and three invoice lines it
        ' is 1 + 1 + 3 = 5, including this header line.
        sLine = sLine & iNoOfRecords.ToString & ","

        WriteHSBC_SG_ACH_FileStart = sLine

    End Function
    ''' <summary>
    ''' Builds the BATHDR line for the group currently carrying SpecialMark in oBatch. It must be
    ''' called after MarkIdenticalPayments and before RemoveSpecialMark.
    ''' </summary>
    Function WriteHSBC_SG_ACH_BatchStart(ByRef oBabel As BabelFile, ByRef oBatch As valdeNia.Batch) As String

        Dim sLine As String = ""
        Dim sGroupRef As String = ""
        Dim oPayment As valdeNia.Payment
        Dim iNumberOfPaymentrecs As Long = 0

        iBatchSequence = iBatchSequence + 1

        sLine = "BATHDR,"

        sLine = sLine & "ACH-CR,"

        ' payments
        For Each oPayment In oBatch.Payments
            ' The number of payments in the group, not the number of invoice lines, so one payment
            ' with two invoices counts as 1.
            If oPayment.SpecialMark Then
                iNumberOfPaymentrecs = iNumberOfPaymentrecs + 1
            End If
        Next oPayment

        sLine = sLine & iNumberOfPaymentrecs.ToString & ","
        sLine = sLine & ",,,,,,"
        sLine = sLine & "@1ST@,"

        ' The first marked payment supplies the payment date, debit account and currency for the
        ' whole batch header.
        For Each oPayment In oBatch.Payments
            If oPayment.SpecialMark Then
                Exit For
            End If
        Next oPayment
        sLine = sLine & oPayment.DATE_Payment & ","
        sLine = sLine & oPayment.I_Account & ","
        sLine = sLine & oPayment.MON_InvoiceCurrency & ","

        sLine = sLine & ",,,,,"

        sLine = sLine & ","

        sLine = sLine & ","
        ' The group name comes either from the babel file's initiating-party name or from the
        ' profile's company name, depending on the integrator check in bb_utils.
        If bb_utils.IsThisVismaIntegrator() Then
            sGroupRef = oBabel.Visma_ISO20022InitgNm
        Else
            sGroupRef = oBatch.VB_Profile.CompanyName
        End If
        sLine = sLine & sGroupRef & ","
        sLine = sLine & ",,,,"

        ' The last digit of today's day of month followed by the batch sequence padded to two
        ' digits. On day 17 with sequence 3 this gives "703".
        sLine = sLine & Right(Microsoft.VisualBasic.DateAndTime.Day(Now).ToString, 1) & vb_Utils.PadLeft(iBatchSequence.ToString, 2, "0") & ","
        'BETGROUP
        If Not vb_Utils.EmptyString(oBatch.REF_Own) Then
            ' The batch's own reference is cut to 24 characters. Without one, a yyyyMMddHHmmss
            ' timestamp is used instead.
            sLine = sLine & Left(oBatch.REF_Own, 24) & ","
        Else
            sLine = sLine & Format(Today, "yyyyMMdd") & Format(TimeOfDay, "HHmmss") & ","
        End If
        sLine = sLine & ","

        WriteHSBC_SG_ACH_BatchStart = sLine
    End Function

    ''' <summary>
    ''' Builds one SEQPTY line for a single invoice. Beneficiary data comes from the payment, and
    ''' amount and references come from the invoice.
    ''' </summary>
    Private Function WriteHSBC_SG_ACH_Payment(ByRef oPayment As valdeNia.Payment, ByVal oInvoice As valdeNia.Invoice) As String
        Dim sLine As String

        sLine = "SEQPTY,"
        sLine = sLine & oPayment.E_Account.Trim() & ","
        sLine = sLine & oPayment.E_Name.Trim() & ","
        ' Uses up to 12 characters of the invoice's customer number, falling back to the trimmed
        ' beneficiary account when it is empty.
        If Not vb_Utils.EmptyString(oInvoice.CustomerNo) Then
            sLine = sLine & Left(oInvoice.CustomerNo, 12) & ","
        Else
            sLine = sLine & oPayment.E_Account.Trim() & ","
        End If
        ' Bank Branch Code
        sLine = sLine & Left(oPayment.BANK_BranchNo, 4) & ","
        ' Free text for instruction
        sLine = sLine & ","
        ' CLass Duty or Tax Amount Currency Coe
        sLine = sLine & ","
        ' Class Duty or Tax Amount
        sLine = sLine & vb_Utils.ConvertToAmount(oInvoice.MON_InvoiceAmount, "", ".", True, False) & ","
        ' empty
        sLine = sLine & ","
        ' Invoice/Creditor Ref No
        If Not vb_Utils.EmptyString(oInvoice.InvoiceNo) Then
            ' The reference falls back in order: invoice number, then the first free-text line,
            ' then the payment's end-to-end reference, each cut to 12 characters.
            sLine = sLine & Left(oInvoice.InvoiceNo, 12) & ","
        Else
            If oInvoice.Freetexts.Count > 0 Then
                sLine = sLine & Left(oInvoice.Freetexts.Item(1).Text, 12) & ","
            Else
                sLine = sLine & Left(oPayment.REF_EndToEnd, 12) & ","
            End If
        End If
        ' empty
        sLine = sLine & ",,,,"
        ' The two closing flags are always "N". Unlike the header lines, this record ends without
        ' a trailing comma.
        sLine = sLine & "N,"
        sLine = sLine & "N"
        WriteHSBC_SG_ACH_Payment = sLine
    End Function

End Module
