' Writes matched payment data as semicolon-separated accounting lines appended to an output file,
' with one layout for the HANDS and ADVANIA suppliers and another for all other suppliers. The
' main function walks files, batches, payments and invoices, filters payments by receiving account
' and client, and looks up the GL account and voucher type in the profile. It then builds freetext
' and hands each final invoice to a record builder chosen by its match type. For HANDS and ADVANIA
' the batch bank line and the matched-on-GL lines are held in shared local strings and written
' later; for other suppliers each line is written as soon as it is built. With Option Compare
' Text, string comparisons here ignore case, including the supplier and account checks.
Option Compare Text
Option Strict Off
Option Explicit On


Imports vbLog
Imports vbLog.LogService
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Microsoft.VisualBasic.Compatibility

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True when the run finishes; any failure is rethrown as a PaymentException, so
    ''' callers never get False from here. The file is opened for appending and created if missing,
    ''' so repeated calls with the same name add to one file. When bMultiFiles is False every
    ''' payment is exported. Otherwise a payment needs an I_Account equal to sI_Account, or an empty
    ''' sI_Account, and also either no VB_ClientNo or one equal to sClientNo. The same three-level
    ''' test is repeated for the file, the batch and the payment.
    ''' </summary>
    Public Function WriteAxapta_ColumbusITandHands(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef sSupplier As String) As Boolean
        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oFile As Scripting.TextStream = Nothing
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim iFreetextCounter As Short
        Dim sFreetextFixed As String, sFreetextVariable As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client = Nothing
        Dim oaccount As Account = Nothing
        Dim bExportoBatch As Boolean, bExportoBabel As Boolean, bExportoPayment As Boolean
        Dim sLine As String = Nothing
        Dim sGLLine As String = Nothing
        Dim sGLBankLine As String = Nothing
        Dim bGLRecordWritten As Boolean
        ' Holds the last non-empty VoucherNo read from a processed final invoice and carries it
        ' across payments and batches; starting at 0, a run without voucher numbers writes 0
        ' everywhere.
        Dim nVoucherNo As Double = 0
        Dim nPreviousVoucherNo As Double
        Dim sGLAccount As String = Nothing
        ' Caches the last receiving account looked up, so the profile search runs only when
        ' I_Account changes; sGLAccount, oClient, oaccount and bAccountFound then keep the results
        ' of that earlier search.
        Dim sOldAccountNo As String
        Dim bAccountFound As Boolean = False
        Dim sVoucherSerial As String, sVoucherType As String
        Dim sOldClientNo As String = Nothing
        Dim sQ4Text As String

        Try
            ' sSupplier is ByRef, so the caller's variable is upper-cased as well.
            sSupplier = UCase(sSupplier)
            bGLRecordWritten = False
            sOldAccountNo = ""
            sVoucherSerial = "0"
            sVoucherType = "0"
            nPreviousVoucherNo = 0

            oFs = New Scripting.FileSystemObject
            ' ForAppending with create set to True keeps any existing content and creates a
            ' missing file; TristateFalse opens it as ASCII text.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabel In oBabelFiles

                ' Check if any payment in this file is to be exported
                bExportoBabel = False
                ' The whole BabelFile is skipped unless at least one payment passes the export
                ' filter; both Exit For statements stop at the first hit.
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bExportoBabel = True
                        Else
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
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
                            Exit For
                        End If
                    Next
                    If bExportoBabel Then
                        Exit For
                    End If
                Next

                If bExportoBabel Then

                    ' Each batch is scanned in full with the same filter. A batch with no
                    ' exportable payment writes nothing and does not flush a held bank line, which
                    ' then waits for the next exported batch or for the end of the file.
                    For Each oBatch In oBabel.Batches
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                        Next

                        If bExportoBatch Then
                            ' Write the bank record of the previous batch
                            If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
                                ' For HANDS and ADVANIA, the bank line of the previous exported
                                ' batch is written here, before any line of this batch, so each F
                                ' line follows the detail lines of its own batch.
                                If Len(sGLBankLine) > 0 Then
                                    oFile.WriteLine(sGLBankLine)
                                    sGLBankLine = ""
                                End If
                            End If

                            ' Reset per batch so the bank line is built once, from the first final
                            ' non-zero invoice of the batch's exported payments.
                            bGLRecordWritten = False

                            For Each oPayment In oBatch.Payments
                                ' New voucher, write the GL record of the previous one
                                If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
                                    ' Runs for every payment in the batch, including those the
                                    ' filter below leaves out, so nPreviousVoucherNo follows batch
                                    ' order. An empty VoucherNo keeps the previous number, as in
                                    ' the guarded read further down.
                                    If Not EmptyString(oPayment.VoucherNo) AndAlso CDbl(oPayment.VoucherNo) <> nPreviousVoucherNo And Not EmptyString(sGLLine) Then
                                        ' Flushing on a number change ties the held GL line to the
                                        ' voucher just finished. sGLLine holds one line only, so a
                                        ' later MatchedOnGL invoice under the same voucher
                                        ' replaces an unwritten one.
                                        oFile.WriteLine(sGLLine)
                                        sGLLine = ""
                                    End If
                                End If
                                If Not EmptyString(oPayment.VoucherNo) Then
                                    nPreviousVoucherNo = CDbl(oPayment.VoucherNo)
                                End If

                                ' Per-payment form of the export filter; payments failing it are
                                ' neither written nor flagged Exported.
                                bExportoPayment = False
                                If Not bMultiFiles Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If

                                If bExportoPayment Then
                                    ' Find the client and the GL account of the receiving account
                                    If oPayment.I_Account <> sOldAccountNo Then
                                        If oPayment.VB_ProfileInUse Then
                                            bAccountFound = False
                                            For Each oFilesetup In oBabel.VB_Profile.FileSetups
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If oPayment.I_Account = oaccount.Account Then
                                                            sGLAccount = Trim(oaccount.GLAccount)
                                                            sOldAccountNo = oPayment.I_Account
                                                            bAccountFound = True
                                                            ' The voucher type is re-read only on a client
                                                            ' change and only when the batch uses a profile; a
                                                            ' client with an empty VoucherType keeps the
                                                            ' previous type.
                                                            If sOldClientNo <> oClient.ClientNo Then
                                                                If oBatch.VB_ProfileInUse Then
                                                                    If Not EmptyString(oClient.VoucherType) Then
                                                                        sVoucherType = Trim(oClient.VoucherType)
                                                                    End If
                                                                End If
                                                                sOldClientNo = oClient.ClientNo
                                                            End If
                                                            Exit For
                                                        End If
                                                    Next
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next
                                                If bAccountFound Then
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If

                                    ' Raised when the latest search failed or no search has run
                                    ' yet, for example when the profile is not in use or an empty
                                    ' I_Account equals the initial empty sOldAccountNo. The Catch
                                    ' below wraps the error.
                                    If Not bAccountFound Then
                                        Err.Raise(12003, "WritePelnoVik_Axapta_ColumbusITandHands", LRS(12003, Nothing, Nothing, Nothing))
                                    End If

                                    ' Freetext from the original invoices (max 2 lines)
                                    iFreetextCounter = 0
                                    ' The counter runs across all original invoices of the
                                    ' payment, so at most two texts are taken in total, not two
                                    ' per invoice. Once the count passes two, each further
                                    ' original invoice bumps the counter once before Exit For
                                    ' leaves its text loop.
                                    sFreetextFixed = ""
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreeText In oInvoice.Freetexts
                                                iFreetextCounter = iFreetextCounter + 1
                                                If iFreetextCounter = 1 Then
                                                    sFreetextFixed = Trim(oFreeText.Text)
                                                ElseIf iFreetextCounter = 2 Then
                                                    sFreetextFixed = sFreetextFixed & " " & Trim(oFreeText.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    Next
                                    ' Example: E_Name "Shop" and original texts "A", "B" and "C"
                                    ' give "Shop A B".
                                    sFreetextFixed = Trim(oPayment.E_Name) & " " & sFreetextFixed

                                    For Each oInvoice In oPayment.Invoices
                                        ' Only final invoices with a non-zero amount produce
                                        ' lines, and each of them starts from the same fixed text.
                                        If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount <> 0 Then
                                            sFreetextVariable = sFreetextFixed
                                            sQ4Text = ""
                                            For Each oFreeText In oInvoice.Freetexts
                                                ' Texts with a qualifier above 2 are put in front,
                                                ' so later ones end up first. Qualifier 4 texts are
                                                ' also joined with no separator into sQ4Text.
                                                ' Example: qualifier 3 "X" followed by qualifier 4
                                                ' "Y" give "Y X Shop A B" and sQ4Text "Y".
                                                If oFreeText.Qualifier > 2 Then
                                                    If oFreeText.Qualifier = 4 Then
                                                        sQ4Text = sQ4Text & Trim(oFreeText.Text)
                                                    End If
                                                    sFreetextVariable = Trim(oFreeText.Text) & " " & sFreetextVariable
                                                End If
                                            Next
                                            ' The match description has its line breaks turned
                                            ' into " - " and is appended after the qualifier 4
                                            ' text. Example: "Y" and "R1" CRLF "R2" give "Y - R1 -
                                            ' R2".
                                            If Not EmptyString(sQ4Text) Then
                                                sQ4Text = sQ4Text & " - " & Replace(oPayment.MATCH_HowMatched, vbCrLf, " - ")
                                            Else
                                                sQ4Text = Replace(oPayment.MATCH_HowMatched, vbCrLf, " - ")
                                            End If
                                            ' Drops each three-space run outright instead of
                                            ' collapsing it, so four spaces leave one and three
                                            ' leave none.
                                            sFreetextVariable = Replace(sFreetextVariable, "   ", "")

                                            ' An empty VoucherNo keeps the number of an earlier
                                            ' invoice; CDbl throws on non-numeric text, which ends
                                            ' the run through the Catch.
                                            If Not EmptyString(oPayment.VoucherNo) Then
                                                nVoucherNo = CDbl(oPayment.VoucherNo)
                                            End If

                                            ' One bank record per batch
                                            If Not bGLRecordWritten Then
                                                ' With a zero batch total no bank line is built, yet
                                                ' bGLRecordWritten is still set, so that batch gets
                                                ' no bank line at all. The line takes this payment's
                                                ' value date and voucher number but the whole batch
                                                ' total as its amount.
                                                If oBatch.MON_InvoiceAmount <> 0 Then
                                                    sGLBankLine = WriteAxapta_ColumbusIT_GLBankRecord(oBatch, oPayment, oClient, nVoucherNo, sVoucherSerial, sVoucherType, sGLAccount, sSupplier)
                                                    ' Other suppliers get the bank line at once, ahead
                                                    ' of this invoice's own line.
                                                    If sSupplier <> "HANDS" And sSupplier <> "ADVANIA" Then
                                                        oFile.WriteLine(sGLBankLine)
                                                        sGLBankLine = ""
                                                    End If
                                                End If
                                                bGLRecordWritten = True
                                            End If

                                            ' Invoice matches build an invoice line, while
                                            ' open-invoice and any other matched type build a
                                            ' customer line. GL matches build a GL line, which for
                                            ' HANDS and ADVANIA goes into sGLLine to be held.
                                            ' Unmatched invoices build a line that also gets the
                                            ' account found above.
                                            If oInvoice.MATCH_Matched Then
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    sLine = WriteAxapta_ColumbusIT_InvoiceRecord(oPayment, oInvoice, oClient, sQ4Text, sFreetextVariable, nVoucherNo, sVoucherSerial, sVoucherType, sSupplier)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    sLine = WriteAxapta_ColumbusIT_CustomerRecord(oPayment, oInvoice, oClient, sQ4Text, sFreetextVariable, nVoucherNo, sVoucherSerial, sVoucherType, sSupplier)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
                                                        sGLLine = WriteAxapta_ColumbusIT_GLRecord(oPayment, oInvoice, oClient, sQ4Text, sFreetextVariable, nVoucherNo, sVoucherSerial, sVoucherType, sSupplier)
                                                    Else
                                                        sLine = WriteAxapta_ColumbusIT_GLRecord(oPayment, oInvoice, oClient, sQ4Text, sFreetextVariable, nVoucherNo, sVoucherSerial, sVoucherType, sSupplier)
                                                    End If
                                                Else
                                                    sLine = WriteAxapta_ColumbusIT_CustomerRecord(oPayment, oInvoice, oClient, sQ4Text, sFreetextVariable, nVoucherNo, sVoucherSerial, sVoucherType, sSupplier)
                                                End If
                                            Else
                                                sLine = WriteAxapta_ColumbusIT_NotMatchedRecord(oPayment, oInvoice, oClient, sQ4Text, sFreetextVariable, nVoucherNo, sVoucherSerial, sVoucherType, oaccount, sSupplier)
                                            End If

                                            ' Clearing sLine matters: a held GL match leaves sLine
                                            ' unassigned, and without the reset the previous line
                                            ' would be written a second time.
                                            If Not EmptyString(sLine) Then
                                                oFile.WriteLine(sLine)
                                                sLine = ""
                                            End If
                                        End If
                                    Next

                                    ' Set for every payment that passed the filter, even one with
                                    ' no final non-zero invoice and thus no lines.
                                    oPayment.Exported = True
                                End If
                            Next

                            ' Write the GL record of the last voucher
                            If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
                                ' The last voucher's held GL line is written at the end of the
                                ' batch, before the batch's bank line, which waits for the next
                                ' exported batch or for the end of the file.
                                If Not EmptyString(sGLLine) Then
                                    oFile.WriteLine(sGLLine)
                                    sGLLine = ""
                                End If
                            End If

                            ' Store the last used voucher number
                            If oBatch.VB_ProfileInUse Then
                                ' oClient is the client of the last account search, which may come
                                ' from an earlier batch. Str puts a leading space before positive
                                ' numbers, so Trim is needed: 1045 becomes " 1045" and then
                                ' "1045". The flags mark the client, the profile and the file
                                ' setup at iFormat_ID as changed.
                                oClient.VoucherNo = Trim(Str(nVoucherNo))
                                oClient.Status = Profile.CollectionStatus.Changed
                                oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                            End If
                        End If
                    Next

                    ' Write the bank record of the last batch
                    If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
                        ' Flushes the bank line of the last exported batch of this file, so no
                        ' bank line carries over into the next BabelFile.
                        If Len(sGLBankLine) > 0 Then
                            oFile.WriteLine(sGLBankLine)
                            sGLBankLine = ""
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            ' oPayment is the payment being handled when the failure occurred, or the last one
            ' iterated, and is passed on for error reporting.
            Throw New Payment.PaymentException("Function: WriteAxapta_ColumbusITandHands" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Runs on success and on failure, so the file is closed even when an exception is
            ' rethrown; lines written before the failure stay in the file.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception escaped, since the Catch always rethrows.
        WriteAxapta_ColumbusITandHands = True

    End Function
    ''' <summary>
    ''' Builds the line for an invoice matched as MatchedOnInvoice, with its amount sign flipped.
    ''' HANDS and ADVANIA get a "K" record holding the voucher number, customer number, payment date
    ''' as DDMMYYYY, currency (NOK when empty) and a rate. HANDS also gets five fields from parts 1
    ''' to 5 of MyField split on ';'. Other suppliers get the voucher number, Q4 text, customer
    ''' number, nine empty fields, amount, freetext, invoice number and a closing K.
    ''' </summary>
    Private Function WriteAxapta_ColumbusIT_InvoiceRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As valdeNia.Client, ByRef sQ4Text As String, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByRef sSupplier As String) As String
        Dim sLine As String = ""

        If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
            ' Record type
            sLine = "K;"

            'Customer number
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            'Creditor number
            sLine = sLine & Trim(oInvoice.CustomerNo) & ";"

            '- Cost center  (Our customerno)
            If sSupplier <> "ADVANIA" Then
                ' ADVANIA lines skip these five fields, so their later fields sit five places
                ' earlier than in HANDS lines.
                sLine = sLine & xDelim(oInvoice.MyField, ";", 1, "", "", "") & ";"
                '- Cost type
                sLine = sLine & xDelim(oInvoice.MyField, ";", 2, "", "", "") & ";"
                '- Secondnumber
                sLine = sLine & xDelim(oInvoice.MyField, ";", 3, "", "", "") & ";"
                '- Department
                sLine = sLine & xDelim(oInvoice.MyField, ";", 4, "", "", "") & ";"
                '- Businessunit
                sLine = sLine & xDelim(oInvoice.MyField, ";", 5, "", "", "") & ";"

            End If

            '- Date
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "DDMMYYYY") & ";"
            '- Duedate
            sLine = sLine & ";"

            ' Changed 19.01.2018 to negate amounts
            '- Invoice amount
            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ".") & ";"

            ' Invoice currency
            If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
            Else
                sLine = sLine & "NOK" & ";"
            End If

            ' Currency Rate (1 = 100)
            If oPayment.MON_InvoiceCurrency = "NOK" Or EmptyString(oPayment.MON_InvoiceCurrency) Then
                ' The rate is per 100 units, so NOK, or an empty currency written as NOK, is 100.
                sLine = sLine & "100" & ";"
            Else
                ' For a foreign currency, 0 is written when the paid and account currencies agree;
                ' otherwise AccountAmount is divided by OriginallyPaidAmount. Example: 1050
                ' account units for 100 paid give 10.5 before ConvertFromAmountToString formats it
                ' with '.'.
                If oPayment.MON_OriginallyPaidCurrency = oPayment.MON_AccountCurrency Then
                    ' No exchange rate
                    sLine = sLine & "0" & ";"
                Else
                    sLine = sLine & ConvertFromAmountToString(oPayment.MON_AccountAmount / oPayment.MON_OriginallyPaidAmount, "", ".") & ";"
                End If
            End If
            'CustomerInvoicenumber
            sLine = sLine & Trim(oInvoice.InvoiceNo) & ";"

            '- Freetext in line
            sLine = sLine & Left(sFreetext, 70) & ";"

            ' Text for OCR.K44Payer (AccountingCodeOCR) (used for freetext)
            sLine = sLine & Left(sQ4Text, 70) & ";"

        Else

            ' Customer number
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            ' Accountingcode (organisasjonsnummer)
            sLine = sLine & Left(sQ4Text, 70) & ";"

            '- Creditor number
            sLine = sLine & oInvoice.CustomerNo & ";"

            ' Empty
            sLine = sLine & ";"

            ' customer's invoice number
            sLine = sLine & ";"

            ' Accountingyear
            sLine = sLine & ";"
            ' Accountingperiod
            sLine = sLine & ";"

            'Bilagstype
            sLine = sLine & ";"

            ' Empty
            sLine = sLine & ";"

            '- Direct booking
            sLine = sLine & ";"

            ' Accountingdate
            sLine = sLine & ";"
            ' Invoice date
            sLine = sLine & ";"

            ' Invoice amount
            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ".") & ";"

            '- Freetext in line
            sLine = sLine & Left(sFreetext, 70) & ";"

            '- CustomerInvoicenumber
            sLine = sLine & oInvoice.InvoiceNo & ";"

            'Bilagstype
            sLine = sLine & "K"
        End If

        ' The HANDS and ADVANIA line ends with ';' after the Q4 text, while the other layout ends
        ' with the K field and no separator.
        WriteAxapta_ColumbusIT_InvoiceRecord = sLine

    End Function
    ''' <summary>
    ''' Builds the batch bank line from the batch total, written as is while invoice lines negate
    ''' their amounts. HANDS and ADVANIA get an "F" record: the debit account from part 1 of
    ''' sGLAccount split on ';', the value date as DDMMYYYY, a fixed rate of 100 and the text
    ''' Payment. Other suppliers get the whole sGLAccount in one field, an empty rate and a closing
    ''' B.
    ''' </summary>
    Private Function WriteAxapta_ColumbusIT_GLBankRecord(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oClient As valdeNia.Client, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByRef sGLAccount As String, ByRef sSupplier As String) As String
        Dim sLine As String = ""

        If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
            ' Recordtype
            sLine = "F;"

            '- Customer number
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            '- Debitaccount
            sLine = sLine & xDelim(sGLAccount, ";", 1, "", "", "") & ";"
            ' Example for HANDS: "1920;2400;;P1;10;A" yields the fields 1920, 2400, empty, P1, 10
            ' and A, while ADVANIA writes only 1920.
            If sSupplier <> "ADVANIA" Then
                '- Creditaccount
                sLine = sLine & xDelim(sGLAccount, ";", 2, "", "", "") & ";"
                '- Blankfield
                sLine = sLine & xDelim(sGLAccount, ";", 3, "", "", "") & ";"
                '- Projectnumber (Projectnumber)
                sLine = sLine & xDelim(sGLAccount, ";", 4, "", "", "") & ";"
                '- Department
                sLine = sLine & xDelim(sGLAccount, ";", 5, "", "", "") & ";"
                '- Projectstage (project activity number)
                sLine = sLine & xDelim(sGLAccount, ";", 6, "", "", "") & ";"
            End If
            '- Voucherdate
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYYYY") & ";"
            '- Done date
            sLine = sLine & ";"
            '- Amount
            sLine = sLine & ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ".") & ";"
            '- Currencycode
            If EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & "NOK;"
            Else
                sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
            End If
            '- Currencyrate
            sLine = sLine & "100" & ";"
            ' Cost center  (Our customerno)
            sLine = sLine & ";"
            ' Cost type
            sLine = sLine & "Payment"
        Else

            ' Customer's voucherno
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            ' Account
            sLine = sLine & sGLAccount & ";"

            '- Cost information
            sLine = sLine & ";"
            ' Accountingcode
            sLine = sLine & ";"
            ' Claimcode
            sLine = sLine & ";"
            ' Customer 2
            sLine = sLine & ";"

            '- Voucherdate
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYYYY") & ";"

            ' Currency rate
            sLine = sLine & ";"

            '- Amount
            sLine = sLine & ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ".") & ";"

            '- Currencycode
            If EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & "NOK;"
            Else
                sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
            End If

            '- Quantity
            sLine = sLine & ";"
            ' Supplier
            sLine = sLine & ";"

            'Text
            sLine = sLine & "B"
        End If

        ' Both layouts end on their last text field, Payment or B, with no trailing ';'.
        WriteAxapta_ColumbusIT_GLBankRecord = sLine

    End Function
End Module
