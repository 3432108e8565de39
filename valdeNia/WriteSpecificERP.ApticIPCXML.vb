' Builds an XML payments document from the unexported payments in oBabelFiles that carry the
' requested output format ID (and, when bMultiFiles is True, the requested client number), then
' saves it to sFILE_Name in ISO-8859-1. A single function walks files, then batches, then
' payments, then invoices. For each qualifying batch with a positive total it opens one journal
' element and writes one payment element per final invoice, or a single element for a payment that
' is not fully matched. Invoices and payments are flagged Exported as they are handled, so a later
' run over the same objects skips them. The sSpecial value "NORDEAFINANCE_APTIC" switches on extra
' validation and changes amounts, reference attributes and message text. The root's schema
' attributes are added only after the XmlWriter is closed, and the file is written only when at
' least one payment was processed.
Option Compare Text

Imports System.IO
Imports System.Xml

Partial Module WriteSpecificERP
    ''' <summary>
    ''' Returns True whenever it finishes. Every failure, whether a validation error, a missing
    ''' account setup or an XML error, leaves through the Catch block as a Payment.PaymentException,
    ''' and no file is written in that case. sSpecial selects the special mode. sClientNo is
    ''' compared only when bMultiFiles is True. Payments, invoices and their Exported flags are
    ''' changed in place.
    ''' </summary>
    Public Function WriteApticIPCXML(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef bPostAgainstObservationAccount As String, ByRef sSpecial As String, ByRef sClientNo As String) As Boolean
        ' This is an copy of WriteSGFinansXML, but will be used as a template for new exports;

        '<payments xsi:noNamespaceSchemaLocation="Aptic_payments_example.xsd" xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance">
        '	 <journal date="2017-06-13" type="2" approved="true" totalamount="453.13">
        '        <payment no="12" approved="true" refno="1234567" amount="453.13" currency="NOK", paymentdate="2017-06-13">
        '           <message>Test melding</message>
        '        </payment>
        '	 </journal>
        '</payments>

        Dim oXMLDocument As System.Xml.XmlDocument
        Dim oXMLProcessingInstruction As System.Xml.XmlDeclaration
        Dim oXMLElement, oXMLRootNode As System.Xml.XmlElement
        Dim sNameSpace As String
        ' Set once any payment has been processed inside a batch with a positive total. It alone
        ' decides whether the document is saved at the end.
        Dim bPaymentWritten As Boolean = False
        Dim sTxt As String
        Dim iSplitCount As Integer
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        ' Second invoice variable, used only by the inner loop that collects qualifier-4 freetext
        ' from every invoice of a not fully matched payment while the outer loop variable oInvoice
        ' stays in place.
        Dim oInvoice, oInvoiceNOTFullyMatched As Invoice
        Dim oFreetext As Freetext
        Dim iTransferCounter As Short
        Dim sFreetextFixed, sFreeTextVariable As String
        Dim bx As Boolean

        Dim oFilesetup As FileSetup
        Dim oclient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        ' Compared with each payment's I_Account to decide whether the account lookup below runs.
        Dim sPreviousI_Account As String
        Dim sOwnBgNo As String = ""
        Dim sI_Account As String
        Dim sGLRef As String
        Dim iCounter As Integer
        ' Sum of the final invoice amounts of the qualifying payments in the current batch. It is
        ' written as the journal totalamount and must be above zero for the batch to be exported.
        Dim dTotalAmount As Double
        Dim bPaymentsExported As Boolean
        Dim bAccountExportedInThisBatch As Boolean
        Dim bFoundOwnBgNo As Boolean
        ' True while a journal element is open on the writer. It is set when the first payment
        ' element of a batch is about to be written and cleared when that batch's journal is
        ' closed, so each exported batch gets exactly one journal.
        Dim bWriteJournal As Boolean = False
        Dim sOwnBgGLNo As String
        Dim iContent As Object
        Dim sIDText, sQ4Text, sCustomerText, sPayNameAndBatchAmountText As String
        Dim sInvoiceText As String = ""
        ' Two-dimensional table filled by RestoreOmitAccounts. Each second-index position is one
        ' entry. Row 0 holds an account number and row 2 holds the text "True" when that account
        ' must not be written as bankaccountno.
        Dim aOmitAccount(,) As String
        ' Passed to RestoreOmitAccounts. The omit table is consulted for a payment only when this
        ' is False.
        Dim bOmitThisAccount As Boolean = True
        Dim sOmitThisAccount As String
        Dim lCounter As Long
        Dim bAddedToFreetext As Boolean
        ' In special mode, the summed amount of the payment's final but unmatched invoices. It is
        ' written as the amount of the one open-invoice line that is allowed per payment.
        Dim dTempInvoiceAmount As Double
        Dim sTempFreetext As String
        ' Reset for each payment. It becomes True at that payment's first open invoice in special
        ' mode, so any further open invoices of the same payment are suppressed.
        Dim bPaymentSpecial As Boolean
        Dim bWriteStuff As Boolean
        ' True only for the invoice that claimed the open-invoice line. For that line the amount
        ' comes from dTempInvoiceAmount and the collected unmatched freetext is appended to the
        ' message.
        Dim bInvoiceSpecial As Boolean
        Dim sErrorString As String

        Try
            ' Loads the omit-account table once for the whole run, so every payment is checked
            ' against the same list.
            aOmitAccount = bb_utils.RestoreOmitAccounts("1", bOmitThisAccount)

            'Keep a collection of all customerno's used for each invoice
            Dim iCustomerNoCollection As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

            oXMLDocument = New System.Xml.XmlDocument

            ' 14.03.2013: Added the next row to avoid separate rows for each child
            oXMLDocument.PreserveWhitespace = True

            ' The declared encoding must agree with the StreamWriter encoding used when saving,
            ' otherwise readers would decode non-ASCII names and addresses wrongly.
            oXMLProcessingInstruction = oXMLDocument.CreateXmlDeclaration("1.0", "ISO-8859-1", "yes")

            oXMLElement = oXMLDocument.CreateElement("payments")
            ' DocumentElement is still Nothing here, so the declaration is inserted as the
            ' document's first child and the root "payments" element is appended after it.
            oXMLDocument.InsertBefore(oXMLProcessingInstruction, oXMLDocument.DocumentElement)
            oXMLDocument.AppendChild(oXMLElement)

            'XNET 17.10.2017 - Must set exported = True for all payments other than "Match"
            If bPostAgainstObservationAccount = False And sSpecial = "NORDEAFINANCE_APTIC" Then
                ' In special mode, when bPostAgainstObservationAccount is False, a first pass
                ' marks every payment that is not fully Matched as Exported. The Exported = False
                ' filters below then drop those payments entirely.
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If Not oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                oPayment.Exported = True
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            End If

            'Have to use this to avoid namespace-declarations to be written
            Using writer As XmlWriter = oXMLElement.CreateNavigator().AppendChild

                'Loop through the BabelFiles-object
                For Each oBabelFile In oBabelFiles
                    ' Reset per BabelFile. The probe below sets it only when this file holds at
                    ' least one payment for this format and client that has not been exported yet.
                    bPaymentsExported = False

                    'XNET - 10.08.2017
                    'Check if we have any payments at all to be exported
                    For Each oBatch In oBabelFile.Batches
                        ' Probe loop. It stops at the first qualifying payment, because the answer
                        ' only decides whether the file's batches are walked at all.
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                If bMultiFiles = False Then
                                    bPaymentsExported = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bPaymentsExported = True
                                    End If
                                End If
                            End If
                            If bPaymentsExported Then
                                Exit For
                            End If
                        Next oPayment
                        If bPaymentsExported Then
                            Exit For
                        End If
                    Next

                    'ZenmeTro NOR TBIW has started putting all payments in one Batch, even if they are not related
                    'Therefore the check for One booking must be on payment-level
                    If bPaymentsExported Then
                        'Loop through each batch
                        iCounter = 0
                        ' Each batch is examined separately. A batch yields its own journal
                        ' element only when one of its payments qualifies and its final invoice
                        ' total is positive.
                        For Each oBatch In oBabelFile.Batches
                            bAccountExportedInThisBatch = False
                            ' Same qualification test as the probe, applied to this batch only. It
                            ' stops at the first hit.
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                    If bMultiFiles = False Then
                                        bAccountExportedInThisBatch = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bAccountExportedInThisBatch = True
                                        End If
                                    End If
                                End If
                                If bAccountExportedInThisBatch Then
                                    Exit For
                                End If
                            Next

                            'HUSK DENNE FEILRETTINGEN, GJELDER 6DE i hver FORSENDELSE
                            If oBatch.Index = 6 Then
                                If bAccountExportedInThisBatch Then
                                    ' Diagnostic message boxes like this one fire only on one
                                    ' fixed calendar day. On any other day the branch does nothing
                                    ' and the export behaves the same.
                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20190227" Then
                                        MsgBox("Kommet til posten og den skal eksporteres.")
                                    End If
                                Else
                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20190227" Then
                                        MsgBox("Kommet til posten og den skal IKKKKKE eksporteres.")
                                    End If
                                End If
                            End If
                            'SLUTT PÅ FEILRETTING

                            If bAccountExportedInThisBatch Then

                                'First count amount for this batch
                                dTotalAmount = 0
                                ' First pass over the batch. It only adds up the final invoices of
                                ' qualifying payments. For example, two qualifying payments with
                                ' final invoices of 100 and 50.25 give a totalamount of 150.25,
                                ' while non-final invoices and payments for other formats or
                                ' clients add nothing.
                                For Each oPayment In oBatch.Payments
                                    bx = False
                                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                        If bMultiFiles = False Then
                                            bx = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bx = True
                                            End If
                                        End If
                                    End If
                                    If bx = True Then
                                        ' Diagnostic for non-OCR payments. It shows the payer name
                                        ' on one fixed day only.
                                        If Not vb_Utils.IsOCR(oPayment.PayCode) Then
                                            If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20190611" Then
                                                MsgBox("Skal skrive den som feilerNavn: " & oPayment.E_Name)
                                            End If
                                        End If

                                        For Each oInvoice In oPayment.Invoices
                                            'XNET 05.04.2017 - Must not include invoices that shouldn't be exported
                                            If oInvoice.MATCH_Final Then
                                                ' Only MATCH_Final invoices count, which keeps the
                                                ' journal total consistent with the lines written
                                                ' below, since those also skip non-final invoices.
                                                dTotalAmount = dTotalAmount + oInvoice.MON_InvoiceAmount
                                            End If
                                        Next oInvoice
                                    End If
                                Next

                                bx = False
                                ' A batch whose qualifying total is zero or negative gets no
                                ' journal. Its payments are not flagged Exported either, because
                                ' the flagging happens inside this block.
                                If dTotalAmount > 0 Then
                                    ' Second pass over the batch. It writes the lines, re-applying
                                    ' the same format and client test per payment.
                                    For Each oPayment In oBatch.Payments
                                        bx = False
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                            If bMultiFiles = False Then
                                                bx = True
                                            Else
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bx = True
                                                End If
                                            End If
                                        End If

                                        If bx = True Then

                                            ' Built before any validation. It is appended to the
                                            ' exceptions thrown here and in the Catch block, so an
                                            ' error message identifies the payment being
                                            ' processed.
                                            sInvoiceText = bb_utils.CreateStandardErrorText(oPayment)

                                            'XNET 23.08.2018 - New test on invoiceamounts for the special "NORDEAFINANCE_APTIC"
                                            If sSpecial = "NORDEAFINANCE_APTIC" Then

                                                Dim bReduceImportAmount As Boolean = False
                                                Dim bIncludeCreditAsIs As Boolean = False
                                                Dim bIncludeEverything As Boolean = True

                                                ' In special mode a payment whose postings fail this
                                                ' validation stops the whole export. The Catch block
                                                ' rewraps the exception and nothing is saved.
                                                If Not vb_Utils.ValidateMiderelFinance_APTIC_Postings(oPayment, sErrorString, bReduceImportAmount, bIncludeCreditAsIs, bIncludeEverything) Then
                                                    Throw New Exception(sErrorString & vbCrLf & sInvoiceText)
                                                End If

                                            End If

                                            ' Per-payment accumulators for the special
                                            ' open-invoice line. They must be reset here so
                                            ' amounts and texts from the previous payment do not
                                            ' leak in.
                                            dTempInvoiceAmount = 0
                                            sTempFreetext = ""
                                            bPaymentSpecial = False

                                            If sSpecial = "NORDEAFINANCE_APTIC" Then
                                                'Only list the unmatched payments
                                                For Each oInvoice In oPayment.Invoices
                                                    ' Only final invoices that are not matched
                                                    ' contribute. Their amounts are summed and their
                                                    ' freetexts are concatenated with no separator.
                                                    If oInvoice.MATCH_Final Then
                                                        If Not oInvoice.MATCH_Matched Then
                                                            dTempInvoiceAmount = dTempInvoiceAmount + oInvoice.MON_InvoiceAmount

                                                            For Each oFreetext In oInvoice.Freetexts
                                                                If vb_Utils.EmptyString(sTempFreetext) Then
                                                                    sTempFreetext = oFreetext.Text
                                                                Else
                                                                    sTempFreetext = sTempFreetext & oFreetext.Text
                                                                End If
                                                            Next oFreetext
                                                        End If
                                                    End If
                                                Next oInvoice
                                            End If

                                            If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                MsgBox("sUnmatchedFreetext = " & sTempFreetext)
                                            End If

                                            'Find the own account and the no match account
                                            If oPayment.I_Account <> sPreviousI_Account Then
                                                ' The lookup runs only for payments whose profile is
                                                ' in use. Otherwise bFoundOwnBgNo, sGLRef and
                                                ' sOwnBgNo keep whatever the previous lookup left.
                                                If oPayment.VB_ProfileInUse Then
                                                    sI_Account = oPayment.I_Account
                                                    bFoundOwnBgNo = False
                                                    sOwnBgGLNo = ""
                                                    sGLRef = ""
                                                    ' Searches every file setup, client and account of
                                                    ' the profile for the payment's own account,
                                                    ' matching either the raw or the converted account
                                                    ' number. The first hit supplies the GL reference
                                                    ' and the client's no-match account.
                                                    For Each oFilesetup In oBabelFile.VB_Profile.FileSetups

                                                        For Each oClient In oFilesetup.Clients

                                                            For Each oaccount In oClient.Accounts
                                                                If sI_Account = oaccount.Account Or sI_Account = oaccount.ConvertedAccount Then
                                                                    sGLRef = oaccount.GLAccount.Trim
                                                                    sOwnBgNo = bb_utils.GetNoMatchAccount(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")
                                                                    bFoundOwnBgNo = True
                                                                    ' These three Exit For statements stop the nested
                                                                    ' search at the first matching account, so later
                                                                    ' setups with the same account are never read.
                                                                    Exit For
                                                                End If
                                                            Next oaccount
                                                            If bFoundOwnBgNo Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                        If bFoundOwnBgNo Then
                                                            Exit For
                                                        End If
                                                    Next oFilesetup
                                                End If
                                            End If
                                            ' Stops the export when no account setup has been
                                            ' found yet. Err.Raise throws, so the Catch block
                                            ' turns this into a PaymentException and no file is
                                            ' saved.
                                            If Not bFoundOwnBgNo Then
                                                Err.Raise(12003, "WritePelnoVik_InnbetalingsFile", LRS(12003)) 'Kontoniummer %1 er ikke oppsatt.
                                            End If

                                            sIDText = ""
                                            sQ4Text = ""
                                            sCustomerText = ""
                                            sPayNameAndBatchAmountText = ""

                                            ' The payment's unique ID always leads the message
                                            ' text, so every line can be traced back to its
                                            ' payment.
                                            sIDText = oPayment.Unique_PaymentID.ToString

                                            If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                ' Uses the batch amount, not the payment amount,
                                                ' formatted with the separator arguments "." and
                                                ' ",". This differs from the amount attributes,
                                                ' which use "" and ".".
                                                sPayNameAndBatchAmountText = oPayment.E_Name.Trim & "-" & vb_Utils.ConvertFromAmountToString(oBatch.MON_InvoiceAmount, ".", ",")
                                            Else
                                                sPayNameAndBatchAmountText = vb_Utils.ConvertFromAmountToString(oBatch.MON_InvoiceAmount, ".", ",")
                                            End If
                                            If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                MsgBox("sPayNameAndBatchAmountText = " & sPayNameAndBatchAmountText)
                                            End If

                                            ' Counts the final, matched invoices that were matched
                                            ' on invoice or on customer, and records their
                                            ' customer numbers. Both figures feed the split text
                                            ' below.
                                            iSplitCount = 0
                                            iCustomerNoCollection.Clear()
                                            For Each oInvoice In oPayment.Invoices
                                                If oInvoice.MATCH_Final Then
                                                    If oInvoice.MATCH_Matched Then
                                                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                                                            If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                MsgBox("sFreeTextFixed = " & sFreetextFixed)
                                                            End If
                                                            iSplitCount = iSplitCount + 1

                                                            If iCustomerNoCollection.ContainsKey(oInvoice.CustomerNo) Then
                                                                ' A repeated customer number only overwrites the
                                                                ' value with 2. The dictionary is used for distinct
                                                                ' keys, not for counts.
                                                                iCustomerNoCollection.Item(oInvoice.CustomerNo) = 2 'We don't care for the real counter
                                                            Else
                                                                iCustomerNoCollection.Add(oInvoice.CustomerNo, 1)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next oInvoice
                                            ' Several distinct customers produce "Splittet
                                            ' <payment amount> " followed by the customer numbers
                                            ' separated by commas. For example, matched invoices
                                            ' for customers A, A and B give two keys and the text
                                            ' ends in "A, B".
                                            If iCustomerNoCollection.Count > 1 Then
                                                'We should add information about more than one customer is used for this payment
                                                sCustomerText = "Splittet " & vb_Utils.ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ",") & " " 'Amount is ALWAYS the Payment-amount, don't split into lesser amounts
                                                ' iCounter is reused here only to avoid a leading
                                                ' comma before the first customer number. It is
                                                ' reset again before it is used for the Q4 text.
                                                iCounter = 1
                                                For Each iContent In iCustomerNoCollection.Keys
                                                    If iCounter = 1 Then
                                                        sCustomerText = sCustomerText & iContent.ToString
                                                    Else
                                                        sCustomerText = sCustomerText & ", " & iContent.ToString
                                                    End If
                                                    iCounter = iCounter + 1
                                                Next iContent
                                            Else
                                                ' One customer but several matched invoices, for
                                                ' example two invoices both for customer A, still
                                                ' produce a split text, ending in that single
                                                ' customer number.
                                                If iSplitCount > 1 Then
                                                    sCustomerText = "Splittet " & vb_Utils.ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ",") & " " 'Amount is ALWAYS the Payment-amount, don't split into lesser amounts
                                                    For Each iContent In iCustomerNoCollection.Keys
                                                        sCustomerText = sCustomerText & iContent.ToString
                                                    Next iContent
                                                End If
                                            End If
                                            If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                MsgBox("sCustomerText = " & sCustomerText)
                                            End If

                                            ' iTransferCounter runs across all original invoices
                                            ' of the payment, so the freetext limit applies to the
                                            ' payment as a whole and not per invoice.
                                            iTransferCounter = 0
                                            sFreetextFixed = ""
                                            If sSpecial = "NORDEAFINANCE_APTIC" Then
                                                ' Take FIRST xxx freetexts from the document
                                                For Each oInvoice In oPayment.Invoices
                                                    ' Only invoices flagged MATCH_Original supply the
                                                    ' fixed freetext. These are the invoices as
                                                    ' originally received, not the ones produced by
                                                    ' matching.
                                                    If oInvoice.MATCH_Original Then
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            iTransferCounter = iTransferCounter + 1
                                                            If iTransferCounter = 1 Then
                                                                sFreetextFixed = Trim$(oFreetext.Text)
                                                                If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                    MsgBox("Freetextcounter = 1")
                                                                End If
                                                            ElseIf iTransferCounter = 2 Then
                                                                sFreetextFixed = sFreetextFixed & " " & Trim$(oFreetext.Text)
                                                                If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                    MsgBox("Freetextcounter = 2")
                                                                End If
                                                            ElseIf iTransferCounter > 2 And iTransferCounter < 10 Then
                                                                If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                    MsgBox("Freetextcounter = 3")
                                                                End If
                                                                If sSpecial = "NORDEAFINANCE_APTIC" Then
                                                                    sFreetextFixed = sFreetextFixed & " " & Trim$(oFreetext.Text)
                                                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                        MsgBox("Freetextcounter = 3 - Special slo til")
                                                                    End If
                                                                Else
                                                                    Exit For
                                                                End If
                                                            Else
                                                                ' Exit For leaves only the freetext loop. The next
                                                                ' original invoice raises the counter above 9 and
                                                                ' exits at once, so no further text is added.
                                                                Exit For
                                                            End If
                                                        Next oFreetext
                                                    End If
                                                Next oInvoice
                                                If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                    MsgBox("sFreetextFixed = " & sFreetextFixed)
                                                End If

                                                'Substring the freetext if more than 100 characters
                                                If Not vb_Utils.EmptyString(sFreetextFixed) Then
                                                    If sFreetextFixed.Length > 100 Then
                                                        sFreetextFixed = sFreetextFixed.Substring(0, 100)
                                                    End If
                                                End If
                                                If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                    MsgBox("sFreetextFixed = " & sFreetextFixed)
                                                End If

                                            Else
                                                'If the payment is NOT matched, use the freetexts from the original invoices
                                                If oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
                                                    'Take first xxx Freetexts from the document
                                                    For Each oInvoice In oPayment.Invoices
                                                        If oInvoice.MATCH_Original Then
                                                            For Each oFreetext In oInvoice.Freetexts
                                                                iTransferCounter = iTransferCounter + 1
                                                                If iTransferCounter = 1 Then
                                                                    sFreetextFixed = Trim$(oFreetext.Text)
                                                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                        MsgBox("Freetextcounter = 1")
                                                                    End If
                                                                ElseIf iTransferCounter = 2 Then
                                                                    sFreetextFixed = sFreetextFixed & " " & Trim$(oFreetext.Text)
                                                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                        MsgBox("Freetextcounter = 2")
                                                                    End If
                                                                ElseIf iTransferCounter > 2 And iTransferCounter < 10 Then
                                                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                        MsgBox("Freetextcounter = 3")
                                                                    End If
                                                                    ' This inner test can never be true in the
                                                                    ' non-special branch. Here the collection therefore
                                                                    ' stops after the second freetext.
                                                                    If sSpecial = "NORDEAFINANCE_APTIC" Then
                                                                        sFreetextFixed = sFreetextFixed & " " & Trim$(oFreetext.Text)
                                                                        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                            MsgBox("Freetextcounter = 3 - Special slo til")
                                                                        End If
                                                                    Else
                                                                        Exit For
                                                                    End If
                                                                Else
                                                                    Exit For
                                                                End If
                                                            Next oFreetext
                                                        End If
                                                    Next oInvoice
                                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                        MsgBox("sFreetextFixed = " & sFreetextFixed)
                                                    End If

                                                    'Substring the freetext if more than 100 characters
                                                    If Not vb_Utils.EmptyString(sFreetextFixed) Then
                                                        If sFreetextFixed.Length > 100 Then
                                                            sFreetextFixed = sFreetextFixed.Substring(0, 100)
                                                        End If
                                                    End If
                                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                        MsgBox("sFreetextFixed = " & sFreetextFixed)
                                                    End If
                                                End If
                                            End If

                                            ' The journal is opened lazily at the first payment
                                            ' written in the batch. Its bankaccount and
                                            ' externaljournalno values come from that first
                                            ' payment and batch.
                                            If Not bWriteJournal Then
                                                If Not vb_Utils.IsOCR(oPayment.PayCode) Then
                                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20190227" Then
                                                        MsgBox("Skal skrive JournalHeader på den som feilerNavn: " & oPayment.E_Name)
                                                    End If
                                                End If

                                                writer.WriteStartElement("journal")

                                                writer.WriteStartAttribute("date")
                                                writer.WriteString(Format(System.DateTime.Today, "yyyy-MM-dd"))
                                                writer.WriteEndAttribute()

                                                writer.WriteStartAttribute("totalamount")
                                                ' The batch total is written with the separator
                                                ' arguments "" and ".". It uses the same format as
                                                ' the payment amounts, so the totals can be
                                                ' compared.
                                                writer.WriteString(vb_Utils.ConvertFromAmountToString(dTotalAmount, "", "."))
                                                writer.WriteEndAttribute()

                                                writer.WriteStartAttribute("bankaccount")
                                                writer.WriteString(oPayment.I_Account)
                                                writer.WriteEndAttribute()

                                                sTxt = ""
                                                ' 17.10.2019
                                                sTxt = oPayment.DATE_Value & "_" & oBatch.REF_Bank

                                                If Not vb_Utils.EmptyString(sTxt) Then
                                                    writer.WriteStartAttribute("externaljournalno")
                                                    If sTxt.Length > 30 Then
                                                        writer.WriteString(sTxt.Substring(0, 30))
                                                    Else
                                                        writer.WriteString(sTxt)
                                                    End If
                                                    writer.WriteEndAttribute()
                                                End If

                                                ' bankaccountid comes from the GL account found in
                                                ' the account lookup. It is left out when that
                                                ' account has no GL value.
                                                If Not vb_Utils.EmptyString(sGLRef) Then
                                                    writer.WriteStartAttribute("bankaccountid")
                                                    writer.WriteString(sGLRef)
                                                    writer.WriteEndAttribute()
                                                End If

                                                ' type and approved are constant for every journal
                                                ' this function writes.
                                                writer.WriteStartAttribute("type")
                                                writer.WriteString("2")
                                                writer.WriteEndAttribute()

                                                writer.WriteStartAttribute("approved")
                                                writer.WriteString("true")
                                                writer.WriteEndAttribute()
                                                ' Marks the journal as open. It is closed once,
                                                ' after the batch's payment loop, at the check of
                                                ' bWriteJournal below.
                                                bWriteJournal = True
                                            End If

                                            ' Reset per payment. When True, the payment is written
                                            ' as a single line carrying the full payment amount
                                            ' instead of one line per invoice.
                                            bAddedToFreetext = False

                                            'If the payment is fully matched; export fully matched. Else export the payment as one unmatched posting
                                            If Not oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched And sSpecial <> "NORDEAFINANCE_APTIC" Then

                                                ' A payment with status NotMatched has had no
                                                ' matching applied, so undo and reset are skipped
                                                ' for it.
                                                If Not oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
                                                    'Only check this if we HAVE done or tried any matching
                                                    oPayment.MATCH_Undo()
                                                    oPayment.MATCH_Reset()
                                                End If
                                                bAddedToFreetext = True

                                            End If

                                            For Each oInvoice In oPayment.Invoices
                                                ' Non-final invoices are skipped entirely. They are
                                                ' neither written nor flagged Exported here.
                                                If oInvoice.MATCH_Final Then

                                                    bWriteStuff = True
                                                    bInvoiceSpecial = False

                                                    If sSpecial = "NORDEAFINANCE_APTIC" Then

                                                        ' In special mode only the first open invoice of a
                                                        ' payment produces a line, carrying the summed
                                                        ' unmatched amount. Any later open invoice of the
                                                        ' same payment is flagged Exported without output,
                                                        ' so it is neither written nor picked up again.
                                                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then 'If the invoice is open
                                                            If bPaymentSpecial Then
                                                                bWriteStuff = False
                                                                oInvoice.Exported = True 'Avoid writing the invoice
                                                            Else
                                                                bInvoiceSpecial = True
                                                                bPaymentSpecial = True
                                                            End If
                                                        End If

                                                    End If

                                                    If bWriteStuff Then

                                                        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20190227" Then
                                                            MsgBox("sFreeTextFixedNyttSted = " & sFreetextFixed)
                                                        End If

                                                        ' The Q4 text is rebuilt for each written line.
                                                        ' iCounter only marks whether a leading space is
                                                        ' needed.
                                                        sQ4Text = ""
                                                        iCounter = 1

                                                        'XNET 28.06.2020 - Included branch for NOT fullmatched
                                                        If bAddedToFreetext Then 'equals: not fullmatched, must use freetext from all invoices

                                                            ' Not fully matched: the qualifier-4 freetexts of
                                                            ' every invoice of the payment are joined with
                                                            ' spaces, because this single line stands for the
                                                            ' whole payment.
                                                            For Each oInvoiceNOTFullyMatched In oPayment.Invoices
                                                                For Each oFreetext In oInvoiceNOTFullyMatched.Freetexts
                                                                    If oFreetext.Qualifier = 4 Then
                                                                        If iCounter = 1 Then
                                                                            sQ4Text = oFreetext.Text.Trim
                                                                        Else
                                                                            sQ4Text = sQ4Text & " " & oFreetext.Text.Trim
                                                                        End If
                                                                        iCounter = iCounter + 1
                                                                    End If
                                                                Next oFreetext
                                                            Next oInvoiceNOTFullyMatched

                                                        Else 'fullmatched, must use only freetext from the actual matched invoice

                                                            ' Fully matched: only this invoice's qualifier-4
                                                            ' freetexts are used, so each line carries its own
                                                            ' reference text.
                                                            For Each oFreetext In oInvoice.Freetexts
                                                                If oFreetext.Qualifier = 4 Then
                                                                    If iCounter = 1 Then
                                                                        sQ4Text = oFreetext.Text.Trim
                                                                    Else
                                                                        sQ4Text = sQ4Text & " " & oFreetext.Text.Trim
                                                                    End If
                                                                    iCounter = iCounter + 1
                                                                    If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20190227" Then
                                                                        MsgBox("sQ4Text = " & sQ4Text)
                                                                    End If
                                                                End If
                                                                If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                                    MsgBox("sFreeTextVariable = " & sFreeTextVariable)
                                                                End If
                                                            Next oFreetext
                                                        End If

                                                        ' The message is assembled in a fixed order: payment
                                                        ' ID, Q4 text, split text, payer name with batch
                                                        ' amount, then fixed freetext. Each part is joined
                                                        ' with " - " and empty parts are skipped. For
                                                        ' example, ID 123 with Q4 text "ABC" and only a name
                                                        ' part gives "123 - ABC - Payer-<amount>".
                                                        sFreeTextVariable = ""
                                                        sFreeTextVariable = sIDText
                                                        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                            MsgBox("sFreeTextVariable + IDText " & sFreeTextVariable)
                                                        End If

                                                        If Not vb_Utils.EmptyString(sQ4Text) Then
                                                            sFreeTextVariable = sFreeTextVariable & " - " & sQ4Text
                                                        End If
                                                        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                            MsgBox("sFreeTextVariable + Q4Text = " & sFreeTextVariable)
                                                        End If

                                                        If Not vb_Utils.EmptyString(sCustomerText) Then
                                                            sFreeTextVariable = sFreeTextVariable & " - " & sCustomerText
                                                        End If
                                                        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                            MsgBox("sFreeTextVariable + sCustomerText = " & sFreeTextVariable)
                                                        End If

                                                        If Not vb_Utils.EmptyString(sPayNameAndBatchAmountText) Then
                                                            sFreeTextVariable = sFreeTextVariable & " - " & sPayNameAndBatchAmountText
                                                        End If
                                                        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                            MsgBox("sFreeTextVariable + sPayNameAndBatchAmountText = " & sFreeTextVariable)
                                                        End If

                                                        If Not vb_Utils.EmptyString(sFreetextFixed) Then
                                                            sFreeTextVariable = sFreeTextVariable & " - " & sFreetextFixed
                                                        End If
                                                        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                            MsgBox("sFreeTextVariable + sFreetextFixed = " & sFreeTextVariable)
                                                        End If

                                                        writer.WriteStartElement("payment")
                                                        writer.WriteStartAttribute("amount")
                                                        ' Amount source by case. A not fully matched payment
                                                        ' uses the whole payment amount. The special
                                                        ' open-invoice line uses the summed unmatched
                                                        ' invoices. Every other line uses the invoice's own
                                                        ' amount.
                                                        If bAddedToFreetext Then
                                                            writer.WriteString(vb_Utils.ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))
                                                        ElseIf bInvoiceSpecial Then
                                                            writer.WriteString(vb_Utils.ConvertFromAmountToString(dTempInvoiceAmount, "", "."))
                                                        Else
                                                            writer.WriteString(vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                        End If
                                                        writer.WriteEndAttribute()

                                                        ' The refno attribute depends on the match type.
                                                        ' Invoice matches use MATCH_ID. Open invoices use an
                                                        ' empty value in special mode and the no-match
                                                        ' account otherwise. Customer matches get a refno
                                                        ' only in special mode, and other match types get
                                                        ' none.
                                                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                            writer.WriteStartAttribute("refno")
                                                            writer.WriteString(oInvoice.MATCH_ID) 'InvoiceNo
                                                            writer.WriteEndAttribute()
                                                        ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                            writer.WriteStartAttribute("refno")
                                                            If sSpecial = "NORDEAFINANCE_APTIC" Then
                                                                writer.WriteString("")
                                                            Else
                                                                writer.WriteString(sOwnBgNo)
                                                            End If
                                                            writer.WriteEndAttribute()
                                                        ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                                                            If sSpecial = "NORDEAFINANCE_APTIC" Then
                                                                writer.WriteStartAttribute("refno")
                                                                writer.WriteString(oInvoice.MATCH_ID) 'InvoiceNo
                                                                writer.WriteEndAttribute()
                                                            End If
                                                        End If

                                                        writer.WriteStartAttribute("currency")
                                                        writer.WriteString(oPayment.MON_InvoiceCurrency)
                                                        writer.WriteEndAttribute()

                                                        ' paidbyid is a constant on every payment element.
                                                        writer.WriteStartAttribute("paidbyid")
                                                        writer.WriteString("1")
                                                        writer.WriteEndAttribute()

                                                        writer.WriteStartAttribute("paymentdate")
                                                        ' An 8-character DATE_Payment is split into
                                                        ' characters 1-4, 5-6 and 7-8 and joined with
                                                        ' dashes. A value of any other length falls back to
                                                        ' today's date in the same format.
                                                        If oPayment.DATE_Payment.Length = 8 Then
                                                            writer.WriteString(oPayment.DATE_Payment.Substring(0, 4) & "-" & oPayment.DATE_Payment.Substring(4, 2) & "-" & oPayment.DATE_Payment.Substring(6, 2))
                                                        Else
                                                            writer.WriteString(Format(System.DateTime.Today, "yyyy-MM-dd"))
                                                        End If
                                                        writer.WriteEndAttribute()

                                                        ' debtref carries the invoice number for invoice
                                                        ' matches, when one is present, and the no-match
                                                        ' account for open invoices. Other match types get
                                                        ' no debtref.
                                                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                            If Not vb_Utils.EmptyString(oInvoice.InvoiceNo) Then
                                                                writer.WriteStartAttribute("debtref")
                                                                writer.WriteString(oInvoice.InvoiceNo)
                                                                writer.WriteEndAttribute()
                                                            End If
                                                        ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                            writer.WriteStartAttribute("debtref")
                                                            writer.WriteString(sOwnBgNo)
                                                            writer.WriteEndAttribute()
                                                        End If

                                                        writer.WriteStartAttribute("approved")
                                                        writer.WriteString("true")
                                                        writer.WriteEndAttribute()

                                                        ' The payer's account is written unless the omit
                                                        ' table is active and lists it with the flag "True"
                                                        ' in row 2. The whole table is scanned, and any
                                                        ' matching entry blanks sOmitThisAccount.
                                                        If Not vb_Utils.EmptyString(oPayment.E_Account) Then
                                                            sOmitThisAccount = oPayment.E_Account
                                                            If Not bOmitThisAccount Then
                                                                For lCounter = 0 To aOmitAccount.GetUpperBound(1)
                                                                    If aOmitAccount(2, lCounter) = "True" Then
                                                                        If aOmitAccount(0, lCounter) = oPayment.E_Account Then
                                                                            sOmitThisAccount = String.Empty
                                                                        End If
                                                                    End If
                                                                Next
                                                            End If
                                                            If Not vb_Utils.EmptyString(sOmitThisAccount) Then
                                                                writer.WriteStartAttribute("bankaccountno")
                                                                writer.WriteString(oPayment.E_Account)
                                                                writer.WriteEndAttribute()
                                                            End If
                                                        End If

                                                        'Name
                                                        If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                            writer.WriteStartAttribute("firstname")
                                                            writer.WriteString(oPayment.E_Name.Trim())
                                                            writer.WriteEndAttribute()
                                                        End If

                                                        'Adress
                                                        sTxt = ""
                                                        If Not vb_Utils.EmptyString(oPayment.E_Adr1) Then
                                                            sTxt = oPayment.E_Adr1.Trim()
                                                            If Not vb_Utils.EmptyString(oPayment.E_Adr2) Then
                                                                sTxt = sTxt & " " & oPayment.E_Adr2.Trim()
                                                                If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                                                    sTxt = sTxt & " " & oPayment.E_Adr3.Trim()
                                                                End If
                                                            Else
                                                                If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                                                    sTxt = sTxt & " " & oPayment.E_Adr3.Trim()
                                                                End If
                                                            End If
                                                        Else
                                                            If Not vb_Utils.EmptyString(oPayment.E_Adr2) Then
                                                                sTxt = oPayment.E_Adr2.Trim()
                                                                If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                                                    sTxt = sTxt & " " & oPayment.E_Adr3.Trim()
                                                                End If
                                                            Else
                                                                If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                                                    sTxt = oPayment.E_Adr3.Trim()
                                                                End If
                                                            End If
                                                        End If
                                                        If Not vb_Utils.EmptyString(sTxt) Then
                                                            writer.WriteStartAttribute("street")
                                                            writer.WriteString(sTxt)
                                                            writer.WriteEndAttribute()
                                                        End If

                                                        'Place
                                                        If Not vb_Utils.EmptyString(oPayment.E_City) Then
                                                            writer.WriteStartAttribute("city")
                                                            writer.WriteString(oPayment.E_City.Trim())
                                                            writer.WriteEndAttribute()
                                                        End If

                                                        'Postnumber
                                                        If Not vb_Utils.EmptyString(oPayment.E_Zip) Then
                                                            writer.WriteStartAttribute("zipcode")
                                                            writer.WriteString(oPayment.E_Zip.Trim())
                                                            writer.WriteEndAttribute()
                                                        End If

                                                        ' countrycode is always written. Any value that is
                                                        ' empty or not exactly two characters long falls
                                                        ' back to "NO".
                                                        writer.WriteStartAttribute("countrycode")
                                                        If Not vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                                                            If oPayment.E_CountryCode.Length = 2 Then
                                                                writer.WriteString(oPayment.E_CountryCode)
                                                            Else
                                                                writer.WriteString("NO")
                                                            End If
                                                        Else
                                                            writer.WriteString("NO")
                                                        End If
                                                        writer.WriteEndAttribute()

                                                        ' source is a constant written on every payment
                                                        ' element.
                                                        writer.WriteStartAttribute("source")
                                                        writer.WriteString("PelnoVik")
                                                        writer.WriteEndAttribute()

                                                        ' Special mode only. externallyaccountedfor is
                                                        ' "true" for one fixed own account number and
                                                        ' "false" for every other account.
                                                        If sSpecial = "NORDEAFINANCE_APTIC" Then
                                                            writer.WriteStartAttribute("externallyaccountedfor")
                                                            If oPayment.I_Account = "81011704379" Then
                                                                writer.WriteString("true")
                                                            Else
                                                                writer.WriteString("false")
                                                            End If
                                                            writer.WriteEndAttribute()
                                                        End If

                                                        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
                                                            MsgBox("sFreeTextVariable = " & sFreeTextVariable)
                                                        End If

                                                        ' The message element is nested inside the payment
                                                        ' element, which is still open at this point. The
                                                        ' special open-invoice line also gets the
                                                        ' concatenated unmatched freetext after a space.
                                                        writer.WriteStartElement("message")
                                                        If bInvoiceSpecial Then
                                                            writer.WriteString(sFreeTextVariable & " " & sTempFreetext)
                                                        Else
                                                            writer.WriteString(sFreeTextVariable)
                                                        End If
                                                        writer.WriteEndElement()

                                                        ' Flagging the invoice here keeps a later export run
                                                        ' from writing the same line again.
                                                        oInvoice.Exported = True 'Flagge denne posten som "skrevet"; ikke eksporter igjen

                                                        ' Closes the payment element opened above. The
                                                        ' message element was already closed, so the nesting
                                                        ' stays balanced.
                                                        writer.WriteEndElement()

                                                        ' A not fully matched payment produces exactly one
                                                        ' line, written for the first final invoice. The
                                                        ' remaining invoices are not visited.
                                                        If bAddedToFreetext Then
                                                            Exit For
                                                        End If

                                                    End If

                                                End If  'If not final then don't export
                                            Next oInvoice

                                            ' Set for every payment processed in an exported
                                            ' batch, even one that produced no payment element. It
                                            ' is enough to make the document be saved.
                                            bPaymentWritten = True
                                        End If

                                        ' Every payment that passed the format and client test in
                                        ' an exported batch is flagged Exported, whether or not it
                                        ' produced any line.
                                        If bx = True Then oPayment.Exported = True
                                        ' Diagnostic after a payment is handled. It is active only
                                        ' on one fixed calendar day.
                                        If Not vb_Utils.IsOCR(oPayment.PayCode) Then
                                            If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20190227" Then
                                                MsgBox("Posten er skrevet Navn: " & oPayment.E_Name)
                                            End If
                                        End If

                                    Next

                                End If  'If dTotalAmount > 0 Then

                                ' Closes this batch's journal and clears the flag, so the next
                                ' exported batch opens a fresh journal element.
                                If bWriteJournal = True Then

                                    writer.WriteEndElement() 'journal
                                    bWriteJournal = False

                                End If

                            End If
                        Next oBatch

                    End If

                Next oBabelFile

                ' Closing the writer flushes everything it wrote into the root element. This must
                ' happen before the root attributes below are set and before OuterXml is read.
                writer.Close()

            End Using

            ' The schema attributes are added through the DOM after the writer is done, so the
            ' writer never emits namespace declarations of its own. The second SetAttribute places
            ' noNamespaceSchemaLocation in the XML Schema instance namespace declared on the line
            ' before.
            If bPaymentWritten Then
                sNameSpace = "http://www.w3.org/2001/XMLSchema-instance"
                oXMLElement.SetAttribute("xmlns:xsi", sNameSpace)
                oXMLElement.SetAttribute("noNamespaceSchemaLocation", sNameSpace, "http://schema.aptic.net/aptic-link-import-payments-complex.xsd")
                ' Without BOM (Byte Order Mark)
                Using sw As StreamWriter = New StreamWriter(sFILE_Name, False, System.Text.Encoding.GetEncoding("ISO-8859-1"))
                    ' StreamWriter with append False overwrites the file. It writes ISO-8859-1,
                    ' matching the declaration, without a byte order mark.
                    sw.Write(oXMLDocument.OuterXml)
                    sw.Close()
                End Using
            Else
                ' When nothing was processed no file is written, and any existing file at
                ' sFILE_Name is left as it was. The only other effect is this diagnostic on one
                ' fixed calendar day.
                If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20190227" Then
                    MsgBox("bPaymentsExported = False!")
                End If

            End If

        Catch ex As Exception
            ' Wraps every failure with the function name, the original message and the error text
            ' of the last payment prepared. The payment being processed and the file name are
            ' attached to the exception.
            Throw New Payment.PaymentException("Function: WriteApticIPCXML" & vbCrLf & ex.Message & vbCrLf & vbCrLf & sInvoiceText, ex, oPayment, "", sFILE_Name)
        Finally

        End Try

        ' Diagnostic after the export. It shows the last message text built and is active only on
        ' one fixed calendar day.
        If Format(System.DateTime.Today, "yyyyMMdd").Substring(0, 8) = "20220118" Then
            MsgBox("XXXXXXXXXXX sFreeTextVariable = " & sFreeTextVariable)
        End If

        ' Reached only when no exception escaped, so True means the run finished. It does not mean
        ' a file was written; bPaymentWritten decides that.
        WriteApticIPCXML = True

    End Function
End Module
