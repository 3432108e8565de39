' Rewrites payment collections in place to get them ready for export. Two functions pool the
' amounts of payments and invoices tagged TILPREDATOR into one transfer and then cut that transfer
' down to a single telepay record. A third function gathers final, matched back-payment invoices
' into a new collection and writes it through WriteTelepay2.WriteTelepay2File, and two subs set
' Exported flags from an ERP name. GardavexAddTotalsToFenvirexFile must run before
' GardavexPrepareTelepayToPredatorFile, which acts only on payments the first one retagged
' TILPREDATORTELEPAY. Exported flags are the shared state, and Option Compare Text makes every
' string = comparison here ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.IO
Imports System.ServiceModel.Syndication
Imports System.Data.OleDb
Imports vbLog.EnumHandler

Partial Public Class BabelExport

    ''' <summary>
    ''' Works in three passes. For OCR files, each batch's TILPREDATOR payments are summed and
    ''' closed, and the first one is reopened carrying the batch total. For CREMUL files, one grand
    ''' total of TILPREDATOR invoices is taken over all files and written onto every such invoice,
    ''' and only one of them is kept as the transfer invoice. Always returns True.
    ''' </summary>
    Private Function GardavexAddTotalsToFenvirexFile(ByVal oBabelFiles As BabelFiles) As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice

        Dim nTotalAmount As Decimal
        Dim bContinue As Boolean
        Dim i As Integer

        For Each oBabelFile In oBabelFiles
            If oBabelFile.ImportFormat = BabelFiles.FileType.OCR Then
                For Each oBatch In oBabelFile.Batches
                    ' Reset per batch, so OCR totals never cross batch boundaries. Example: tagged
                    ' payments of 100, 200 and 300 in one batch sum to 600.
                    nTotalAmount = 0
                    For Each oPayment In oBatch.Payments
                        If oPayment.ExtraD1 = "TILPREDATOR" Then
                            nTotalAmount = nTotalAmount + oPayment.MON_InvoiceAmount
                            oPayment.Exported = True
                        End If
                    Next oPayment
                    ' The second walk over the same batch makes the first tagged payment the only
                    ' carrier of the total. Exit For leaves the other tagged payments closed by
                    ' the first walk, so with the 100/200/300 example the first shows 600 and the
                    ' other two stay out of the export.
                    For Each oPayment In oBatch.Payments
                        If oPayment.ExtraD1 = "TILPREDATOR" Then
                            oPayment.MON_InvoiceAmount = nTotalAmount
                            oPayment.MON_TransferredAmount = nTotalAmount
                            ' Every invoice of the carrier payment gets the full batch total
                            ' rather than a share, so a payment with two invoices ends up with 600
                            ' on each.
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.MON_InvoiceAmount = nTotalAmount
                                oInvoice.MON_TransferredAmount = nTotalAmount
                            Next
                            oPayment.PayType = "D"
                            oPayment.E_Adr1 = ""
                            oPayment.E_Adr2 = ""
                            For Each oInvoice In oPayment.Invoices
                                ' Only invoices that are final, matched on invoice and already
                                ' hold a MATCH_ID are given the sixteen-six ID and reopened; other
                                ' invoices keep their previous Exported state.
                                If ((Not EmptyString(oInvoice.MATCH_ID)) And (oInvoice.MATCH_Final) And (oInvoice.MATCH_Matched) And (oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice)) Then
                                    oInvoice.MATCH_ID = StrDup(16, "6")
                                    oInvoice.Exported = False
                                End If
                            Next oInvoice
                            oPayment.Exported = False
                            ' GardavexPrepareTelepayToPredatorFile looks for this new ExtraD1
                            ' value.
                            oPayment.ExtraD1 = "TILPREDATORTELEPAY"
                            Exit For
                        End If
                    Next oPayment
                Next oBatch
            End If
        Next oBabelFile

        ' The CREMUL total starts here once and is never reset per batch or file, so it adds up
        ' over every CREMUL file, batch and tagged payment. Example: tagged invoices of 50 and 70
        ' in one payment and 30 in another give 150.
        nTotalAmount = 0
        bContinue = False

        For Each oBabelFile In oBabelFiles
            If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL Then
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.ExtraD1 = "TILPREDATOR" Then
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.Extra1 = "TILPREDATOR" Then
                                    nTotalAmount = nTotalAmount + oInvoice.MON_InvoiceAmount
                                End If
                            Next
                            ' Every tagged payment is closed here; the next pass reopens those
                            ' that keep untagged invoices or the one surviving tagged invoice.
                            oPayment.Exported = True
                        End If
                    Next oPayment
                Next oBatch
            End If
        Next oBabelFile

        ' bContinue records that the surviving tagged invoice has been chosen; it is reset only
        ' here, so the choice spans all payments handled afterwards.
        bContinue = False
        For Each oBabelFile In oBabelFiles
            If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL Then
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.ExtraD1 = "TILPREDATOR" Then
                            ' Tagged invoices take the grand total (150 in the example) and are
                            ' closed, while any untagged invoice reopens both itself and its
                            ' payment so that it is still exported.
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.Extra1 = "TILPREDATOR" Then
                                    oInvoice.MON_InvoiceAmount = nTotalAmount
                                    oInvoice.MON_TransferredAmount = nTotalAmount
                                    oInvoice.Exported = True
                                Else
                                    oInvoice.Exported = False
                                    oPayment.Exported = False
                                End If
                            Next
                            oPayment.PayType = "D"
                            oPayment.E_Adr1 = ""
                            oPayment.E_Adr2 = ""
                            ' Walks backwards so Remove(i) only shifts invoices already visited.
                            ' The first tagged invoice reached while bContinue is False is kept,
                            ' reopened with the sixteen-six MATCH_ID, and its payment is retagged;
                            ' every later tagged invoice is removed. Example: tagged invoices at
                            ' positions 1 and 3 keep position 3 and drop position 1.
                            For i = oPayment.Invoices.Count To 1 Step -1
                                If oPayment.Invoices.Item(i).Extra1 = "TILPREDATOR" Then
                                    If Not bContinue Then
                                        oPayment.Invoices.Item(i).MATCH_ID = StrDup(16, "6")
                                        oPayment.Exported = False
                                        oPayment.Invoices.Item(i).Exported = False
                                        bContinue = True
                                        oPayment.ExtraD1 = "TILPREDATORTELEPAY"
                                    Else
                                        If oPayment.Invoices.Item(i).Extra1 = "TILPREDATOR" Then
                                            oPayment.Invoices.Remove(i)
                                        End If
                                    End If
                                Else
                                    oPayment.Invoices(i).Exported = False
                                End If
                            Next i
                            ' A payment whose invoices were all tagged and all removed stays
                            ' closed from the earlier pass; any remaining invoice reopens it.
                            If oPayment.Invoices.Count > 0 Then oPayment.Exported = False
                            ' Set after every tagged payment, even one without a tagged invoice,
                            ' so no tagged invoice in a later payment survives.
                            bContinue = True
                        End If
                    Next oPayment
                Next oBatch
            End If
            ' Tested only after a whole file, CREMUL or not. The remaining payments of that file
            ' are still processed and lose their tagged invoices, but no later file is visited.
            If bContinue Then
                'Exit for each-loop
                Exit For
            End If
        Next oBabelFile

        Return True

    End Function
    ''' <summary>
    ''' Sets status codes on every file and batch and closes every payment. It then reopens only the
    ''' first TILPREDATORTELEPAY payment of each batch as a fixed transfer, with a fixed pay code,
    ''' receiver account and name, client 1, today's date, one freetext line and only its final
    ''' TILPREDATOR invoices. Always returns True, whether or not such a payment was found.
    ''' </summary>
    Private Function GardavexPrepareTelepayToPredatorFile(ByVal oBabelFiles As BabelFiles) As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oFreetext As Freetext
        Dim bContinue As Boolean
        Dim i As Integer

        bContinue = False
        For Each oBabelFile In oBabelFiles
            oBabelFile.StatusCode = "00"
            For Each oBatch In oBabelFile.Batches
                ' Set on every batch, including batches that hold no transfer payment.
                oBatch.I_Branch = "FENVIREX"
                oBatch.StatusCode = "00"
                ' Every payment of the batch is kept out of the export, except the first transfer
                ' payment, prepared below.
                For Each oPayment In oBatch.Payments
                    oPayment.Exported = True
                Next oPayment
                For Each oPayment In oBatch.Payments
                    oPayment.StatusCode = "00"
                    If oPayment.ExtraD1 = "TILPREDATORTELEPAY" Then

                        'Change this for Tilpredator
                        oPayment.PayCode = "150"
                        oPayment.E_Account = "90011333434"
                        oPayment.E_Name = "Gardavex"

                        oPayment.VB_ClientNo = "1"

                        ' DateSerial built from the parts of Now drops the time of day, so the
                        ' payment date and the batch production date are both today at midnight
                        ' before DateToString formats them.
                        oPayment.DATE_Payment = DateToString(DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now)))
                        oBatch.DATE_Production = DateToString(DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now)))
                        ' Needs at least one invoice. This also clears the sixteen-six
                        ' MATCH_ID set by GardavexAddTotalsToFenvirexFile.
                        oPayment.Invoices(1).Unique_Id = ""
                        oPayment.Invoices(1).MATCH_ID = ""
                        oPayment.Invoices(1).StatusCode = "00"
                        ' Leaves exactly one freetext on the first invoice: a new one if there
                        ' were none, otherwise the first, after the others are deleted from the
                        ' end so that the indexes still to be removed do not shift.
                        If oPayment.Invoices(1).Freetexts.Count = 0 Then
                            oFreetext = oPayment.Invoices(1).Freetexts.Add
                        Else
                            'Remove old texts
                            For i = oPayment.Invoices(1).Freetexts.Count To 2 Step -1
                                oPayment.Invoices(1).Freetexts.Remove(i)
                            Next i
                            oFreetext = oPayment.Invoices(1).Freetexts.Item(1)
                        End If
                        oFreetext.Text = "Overføring fra Fenvirex " & oPayment.DATE_Payment

                        'Remove all but TILPREDATOR as Extra1 on Invoice
                        For i = oPayment.Invoices.Count To 1 Step -1
                            If oPayment.Invoices(i).Extra1 = "TILPREDATOR" And oPayment.Invoices(i).MATCH_Final Then
                                'OK
                                oPayment.Invoices(i).Exported = False
                                oPayment.Invoices(i).StatusCode = "00"
                            Else
                                oPayment.Invoices.Remove(i)
                            End If
                        Next i
                        oPayment.Exported = False
                        'Set flag in payment so we know that there are records to export
                        bContinue = True
                        ' Only the first matching payment per batch is prepared. This loop
                        ' never reaches later payments in the batch, so they keep their
                        ' previous StatusCode and stay marked exported from the pass above.
                        Exit For
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

    End Function

    ''' <summary>
    ''' Builds a new BabelFiles with one file and one batch, holding one payment for each final,
    ''' matched back-payment invoice found in a matched payment. It writes this through
    ''' WriteTelepay2.WriteTelepay2File when there is at least one such payment, then throws if any
    ''' built payment is still not marked exported. An empty input returns True without building
    ''' anything, and every exception, including its own, is rethrown with a function-name prefix.
    ''' </summary>
    Private Function PrepareAndWriteBackpaymentFile(ByVal oLocalBabelFiles As BabelFiles) As Boolean
        'Create mottakernes bets FILE
        Dim oBabelFilex As BabelFile
        Dim bx As Boolean
        Dim oBatchx As Batch
        Dim oPaymentx As Payment
        Dim oInvoicex As Invoice
        Dim oFreetextx As Freetext
        ' Despite the name, this becomes True once the first back payment is added, and only then
        ' is the file written.
        Dim NoBackPayments As Boolean = False

        Dim nICS_FilenameOut_ID As Integer
        Dim nFilenameOut_ID As Integer
        Dim iFilenameOut_ID As Integer
        Dim nCount As Integer
        Dim sFilename As String
        Dim sTempString As String
        Dim bFixedRecord As Boolean = False
        Dim oOutPutFileDX As BabelFiles
        Dim oOutPutFileDX_File As BabelFile
        Dim oOutPutFileDX_Batch As Batch
        Dim oOutPutFileDX_Payment As Payment
        Dim oOutPutFileDX_Invoice As Invoice
        Dim oOutPutFileDX_Freetext As Freetext = Nothing

        Dim bBatchOK As Boolean

        Dim sErrorString As String
        Dim bFileExported As Boolean
        Dim oFileSetupOUT As FileSetup
        Dim oClientOUT As Client
        Dim oAccountOUT As Account
        Dim sCompanyNo As String
        Dim sFilenameOut As String
        Dim sExtension As String
        Dim iFileSetupOut As Integer
        Dim bFoundOutFilesetup As Boolean = False
        Dim bFoundOutFile As Boolean = False

        Try

            If oLocalBabelFiles.Count > 0 Then
                If oLocalBabelFiles.Item(1).VB_ProfileInUse Then
                    ' Two lookups on the first file's profile. The first setup whose Format_ID is
                    ' 988 gives the FileSetupOut link and the company number, and the setup whose
                    ' FileSetup_ID equals that link gives the output filename and ID. If the
                    ' profile is not in use, these values keep their defaults.
                    For Each oFileSetupOUT In oLocalBabelFiles.Item(1).VB_Profile.FileSetups
                        If oFileSetupOUT.Format_ID = 988 Then
                            iFileSetupOut = oFileSetupOUT.FileSetupOut
                            nICS_FilenameOut_ID = CInt(oFileSetupOUT.Index)
                            sCompanyNo = oFileSetupOUT.CompanyNo
                            bFoundOutFilesetup = True
                            Exit For
                        End If
                    Next
                    For Each oFileSetupOUT In oLocalBabelFiles.Item(1).VB_Profile.FileSetups

                        If oFileSetupOUT.FileSetup_ID = iFileSetupOut Then
                            sFilename = oFileSetupOUT.FileNameOut1
                            nFilenameOut_ID = iFileSetupOut
                            bFoundOutFile = True
                            Exit For
                        End If
                    Next
                End If

                ' The output always has exactly one file and one batch, and back payments from
                ' every input file and batch go into that batch.
                oOutPutFileDX = New BabelFiles
                oOutPutFileDX_File = oOutPutFileDX.Add
                oOutPutFileDX_File.DATE_Production = DateToString(Now)
                oOutPutFileDX_File.CreateBatches()
                oOutPutFileDX_Batch = oOutPutFileDX_File.Batches.Add

                'Start: Begin to creata return payment file
                For Each oBabelFilex In oLocalBabelFiles
                    ' bx makes the file-level fields, iFilenameOut_ID included, come only from the
                    ' first input file.
                    If Not bx Then
                        bx = True 'Only do this one time
                        'Start:Assigning values to BabelFile object
                        oOutPutFileDX_File.FilenameIn = oBabelFilex.FilenameIn
                        oOutPutFileDX_File.Special = oBabelFilex.Special
                        oOutPutFileDX_File.StatusCode = "00"
                        oOutPutFileDX_File.VB_FilenameInNo = oBabelFilex.VB_FilenameInNo
                        oOutPutFileDX_File.VB_FileSetupID = oBabelFilex.VB_FileSetupID
                        oOutPutFileDX_File.VB_Profile = oBabelFilex.VB_Profile
                        oOutPutFileDX_File.VB_ProfileInUse = oBabelFilex.VB_ProfileInUse
                        oOutPutFileDX_File.VB_FilenameInNo = oBabelFilex.VB_FilenameInNo
                        iFilenameOut_ID = oBabelFilex.VB_FilenameInNo
                    End If
                    For Each oBatchx In oBabelFilex.Batches
                        ' Likewise, bBatchOK takes the import format and profile only from the
                        ' first batch met across all files.
                        If Not bBatchOK Then
                            bBatchOK = True 'Only run this once
                            'Start:Assigning values to Batch object
                            oOutPutFileDX_Batch.ImportFormat = oBatchx.ImportFormat
                            oOutPutFileDX_Batch.VB_Profile = oBatchx.VB_Profile
                            oOutPutFileDX_Batch.VB_ProfileInUse = oBatchx.VB_ProfileInUse
                            oOutPutFileDX_Batch.StatusCode = "00" 'for å vise at batch er lest inn OK

                        End If

                        For Each oPaymentx In oBatchx.Payments
                            ' An invoice qualifies only when its payment is matched and the
                            ' invoice itself is final, matched and flagged BackPayment. Each
                            ' qualifying invoice yields its own output payment with a single
                            ' invoice.
                            If oPaymentx.MATCH_Matched Then
                                For Each oInvoicex In oPaymentx.Invoices
                                    If oInvoicex.MATCH_Final Then
                                        If oInvoicex.MATCH_Matched Then
                                            If oInvoicex.BackPayment Then
                                                NoBackPayments = True
                                                oOutPutFileDX_Payment = oOutPutFileDX_Batch.Payments.Add
                                                oOutPutFileDX_Payment.VB_Profile = oPaymentx.VB_Profile
                                                oOutPutFileDX_Payment.VB_ProfileInUse = oPaymentx.VB_ProfileInUse
                                                oOutPutFileDX_Payment.VB_ClientNo = oPaymentx.VB_ClientNo
                                                oOutPutFileDX_Payment.ImportFormat = oPaymentx.ImportFormat
                                                oOutPutFileDX_Payment.StatusCode = "00"
                                                oOutPutFileDX_Payment.Exported = False
                                                oOutPutFileDX_Payment.E_Name = oPaymentx.E_Name
                                                oOutPutFileDX_Payment.E_Adr1 = oPaymentx.E_Adr1
                                                oOutPutFileDX_Payment.E_Adr2 = oPaymentx.E_Adr2
                                                oOutPutFileDX_Payment.E_Adr3 = oPaymentx.E_Adr3
                                                oOutPutFileDX_Payment.E_City = oPaymentx.E_City
                                                oOutPutFileDX_Payment.E_Zip = oPaymentx.E_Zip
                                                oOutPutFileDX_Payment.DATE_Payment = DateToString(Date.Now)
                                                ' The invoice's back-payment account, trimmed, takes
                                                ' priority; the payer's E_Account is used only when
                                                ' that account is empty.
                                                If Not (EmptyString(oInvoicex.BackPaymentAccount)) Then
                                                    oOutPutFileDX_Payment.E_Account = Trim(oInvoicex.BackPaymentAccount)
                                                Else
                                                    oOutPutFileDX_Payment.E_Account = Trim(oPaymentx.E_Account)
                                                End If
                                                oOutPutFileDX_Payment.I_Account = oPaymentx.I_Account
                                                oOutPutFileDX_Payment.MON_InvoiceCurrency = oPaymentx.MON_InvoiceCurrency

                                                oOutPutFileDX_Invoice = oOutPutFileDX_Payment.Invoices.Add
                                                oOutPutFileDX_Invoice.MON_InvoiceAmount = oInvoicex.MON_InvoiceAmount
                                                oOutPutFileDX_Invoice.ImportFormat = oInvoicex.ImportFormat
                                                ' The transferred amount is zero, while
                                                ' MON_InvoiceAmount carries the value that is later
                                                ' copied onto the payment.
                                                oOutPutFileDX_Invoice.MON_TransferredAmount = 0
                                                oOutPutFileDX_Invoice.StatusCode = "00"
                                                sTempString = String.Empty
                                                ' Joins the trimmed text of every qualifier-4
                                                ' freetext, in order, for the fixed-record test
                                                ' below.
                                                For Each oFreetextx In oInvoicex.Freetexts
                                                    If oFreetextx.Qualifier = 4 Then
                                                        sTempString = sTempString & Trim(oFreetextx.Text)
                                                    End If
                                                Next oFreetextx
                                                bFixedRecord = False
                                                ' A fixed record is a star followed by digits, under
                                                ' 26 characters in all, with the part after the star
                                                ' checked by vbIsNumeric against the digits 0-9.
                                                ' Example: "*12345" gives Unique_Id "12345" and pay
                                                ' code 601, while a text without a leading star goes
                                                ' to the freetext branch with pay code 602.
                                                If Left$(sTempString, 1) = "*" Then
                                                    If Len(sTempString) < 26 Then
                                                        If vbIsNumeric(Mid(sTempString, 2), "0123456789") Then
                                                            bFixedRecord = True
                                                        End If
                                                    End If
                                                End If
                                                If bFixedRecord Then
                                                    'All digits
                                                    oOutPutFileDX_Invoice.Unique_Id = Mid(sTempString, 2)
                                                    oOutPutFileDX_Payment.PayCode = "601" 'Backpayment on OCR/Visa, without KID
                                                Else
                                                    'Match on customerno and Reskontrofakturanr.
                                                    For Each oFreetextx In oInvoicex.Freetexts
                                                        If oFreetextx.Qualifier = 4 Then
                                                            oOutPutFileDX_Freetext = oOutPutFileDX_Invoice.Freetexts.Add
                                                            oOutPutFileDX_Freetext.Text = oFreetextx.Text
                                                        End If
                                                    Next oFreetextx
                                                    oOutPutFileDX_Payment.PayCode = "602" 'Backpayment on OCR/Visa
                                                End If
                                                oOutPutFileDX_Payment.MON_InvoiceAmount = oOutPutFileDX_Invoice.MON_InvoiceAmount
                                                ' Every output payment points at the setup found by
                                                ' the FileSetup_ID lookup, or 0 if none was found.
                                                oOutPutFileDX_Payment.VB_FilenameOut_ID = nFilenameOut_ID
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next oPaymentx
                    Next oBatchx
                Next oBabelFilex

                ' Called once, after every back payment has been added to the single batch.
                oOutPutFileDX_Batch.AddInvoiceAmountOnBatch()
                sFilenameOut = sFilename
                If InStr(sFilename, ".", CompareMethod.Text) > 0 Then
                    sExtension = Mid(sFilename, InStr(sFilename, ".", CompareMethod.Text))
                    sFilenameOut = Replace(sFilenameOut, sExtension, "", 1, -1, CompareMethod.Text)
                Else
                    sExtension = ".Dat"
                End If
                If Not oFileSetupOUT Is Nothing Then
                    For Each oClientOUT In oFileSetupOUT.Clients
                        For Each oAccountOUT In oClientOUT.Accounts
                        Next
                    Next
                End If
                'End: Begin to creata return payment file

                If NoBackPayments = True Then
                    ' Runs only when at least one back payment was added. The write gets the
                    ' configured filename and setup ID, the first file's FilenameInNo and the
                    ' company number.
                    WriteTelepay2.WriteTelepay2File(oOutPutFileDX, False, sFilename, nFilenameOut_ID, "", String.Empty, iFilenameOut_ID, sCompanyNo, String.Empty, "", False, False, 0, nCount, "", "RETURNPAYMENTS", BabelFiles.Bank.Miderel_NO, Nothing, Nothing)
                End If

                ' Starts True so that an output with no payments passes. Each payment still not
                ' exported after the write clears it, and sErrorString is rebuilt from scratch for
                ' each one, so the exception carries only the last such payment's details.
                bFileExported = True 'p.g.a. på at det sjekkes lenger ned og case 0 også bli et unntak (= OK)
                For Each oOutPutFileDX_File In oOutPutFileDX
                    For Each oOutPutFileDX_Batch In oOutPutFileDX_File.Batches
                        For Each oOutPutFileDX_Payment In oOutPutFileDX_Batch.Payments
                            If Not oOutPutFileDX_Payment.Exported Then 'Not backpayments
                                bFileExported = False

                                sErrorString = "Function: WriteGalbemexCollectors_PrepareAndWriteTelepayFile" & vbCrLf
                                sErrorString = sErrorString & "Betalers navn: " & oOutPutFileDX_Payment.E_Name & vbCrLf
                                sErrorString = sErrorString & "Mottakers konto: " & oOutPutFileDX_Payment.E_Account & vbCrLf
                                ' Amounts are held in hundredths. Example: 12345 becomes " 123.45"
                                ' from Str, LTrim drops the leading space, and the point becomes a
                                ' comma, giving "123,45".
                                sErrorString = sErrorString & "Beløp: " & oOutPutFileDX_Payment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oOutPutFileDX_Payment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                                sErrorString = sErrorString & "Belastningskonto: " & oOutPutFileDX_Payment.I_Account
                            End If
                        Next
                    Next
                Next

                If Not bFileExported Then
                    ' Raised inside the Try, so the Catch below wraps it again behind the
                    ' function-name prefix.
                    Throw New Exception(LRS(12007, Nothing, Nothing, Nothing) & vbCrLf & vbCrLf & sErrorString)
                End If

            End If

            PrepareAndWriteBackpaymentFile = True

        Catch ex As Exception
            If oOutPutFileDX_Batch Is Nothing Then oOutPutFileDX_Batch = Nothing
            If oOutPutFileDX_File Is Nothing Then oOutPutFileDX_File = Nothing
            If oOutPutFileDX Is Nothing Then oOutPutFileDX = Nothing

            ' The new exception carries only the caught message text after the prefix; the caught
            ' exception is not attached as its inner exception.
            Throw New Exception("Function: WriteGalbemexCollectors_PrepareAndWriteTeleoayFile" & vbCrLf & ex.Message)
        End Try

        If Not oOutPutFileDX_Freetext Is Nothing Then oOutPutFileDX_Freetext = Nothing
        If Not oOutPutFileDX_Invoice Is Nothing Then oOutPutFileDX_Invoice = Nothing
        If Not oOutPutFileDX_Payment Is Nothing Then oOutPutFileDX_Payment = Nothing
        If Not oOutPutFileDX_Batch Is Nothing Then oOutPutFileDX_Batch = Nothing
        If Not oOutPutFileDX_File Is Nothing Then oOutPutFileDX_File = Nothing
        If Not oOutPutFileDX Is Nothing Then oOutPutFileDX = Nothing

    End Function
    ''' <summary>
    ''' Sets Exported on every invoice and payment from bSetExported and each final invoice's Dim1,
    ''' with opposite Dim1 rules for the first ERP literal and for any other sERP value. Non-final
    ''' invoices are always marked exported. A payment takes bSetExported only when none of its
    ''' final invoices fell outside the chosen Dim1 rule, and with bSetExported False every payment
    ''' is reopened regardless.
    ''' </summary>
    Friend Sub DranonexIncomingSetAsExported(ByRef oBabelFiles As BabelFiles, ByVal sERP As String, ByVal bSetExported As Boolean)
        Dim oBabelFile As BabelFile = Nothing
        Dim oBatch As Batch = Nothing
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice = Nothing
        Dim bx As Boolean = False

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    ' bx is reset for each payment and cleared by any final invoice that the Dim1
                    ' rule excludes.
                    bx = True
                    If sERP = "UNIT4" Then
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                ' In this branch, final invoices with Dim1 "B" keep their Exported
                                ' value and only clear bx.
                                If oInvoice.Dim1 <> "B" Then 'Only exports temp
                                    oInvoice.Exported = bSetExported
                                Else
                                    bx = False
                                End If
                            Else
                                oInvoice.Exported = True
                            End If
                        Next oInvoice
                    Else

                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                ' Here the rule is reversed: final "B" invoices take bSetExported,
                                ' and every other final invoice takes the opposite value and
                                ' clears bx. Example with bSetExported True: a final "B" invoice
                                ' becomes exported, a final "X" invoice becomes unexported, and
                                ' the payment keeps its previous Exported value.
                                If oInvoice.Dim1 = "B" Then 'Only exports temp
                                    oInvoice.Exported = bSetExported
                                Else
                                    bx = False
                                    oInvoice.Exported = Not bSetExported
                                End If
                            Else
                                oInvoice.Exported = True
                            End If
                        Next oInvoice
                    End If
                    ' When bx was cleared and bSetExported is True, the payment's Exported is left
                    ' as it was.
                    If bx Then oPayment.Exported = bSetExported
                    If Not bSetExported Then
                        oPayment.Exported = False
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Sets Exported to bSetExported only on payments whose MATCH_MyField names the ERP: sERP
    ''' itself when sERP is the first literal, and the second literal for any other sERP. All other
    ''' payments and every invoice are left unchanged, and with Option Compare Text these tests
    ''' ignore case.
    ''' </summary>
    Friend Sub DranonexReturnSetAsExported(ByRef oBabelFiles As BabelFiles, ByVal sERP As String, ByVal bSetExported As Boolean)
        Dim oBabelFile As BabelFile = Nothing
        Dim oBatch As Batch = Nothing
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice = Nothing

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If sERP = "UNIT4" Then
                        If oPayment.MATCH_MyField = "UNIT4" Then
                            oPayment.Exported = bSetExported
                        End If
                    Else
                        If oPayment.MATCH_MyField = "BRILJANT" Then
                            oPayment.Exported = bSetExported
                        End If
                    End If
                Next
            Next
        Next
    End Sub

End Class
