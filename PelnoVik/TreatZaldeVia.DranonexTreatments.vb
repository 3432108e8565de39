' Applies client-specific clean-up to parsed payment files, changing every file, batch, payment
' and, where needed, invoice of the BabelFiles collection in place. Each public function returns
' True once the walk finishes. The outgoing treatments set fixed currencies, default receiver
' names, shortened accounts and reference fields. The return and incoming treatments decide which
' accounting system each record belongs to and tag it with that choice. In every function the
' Catch block reads oBabelFile and oPayment again, so that a failure can be reported against the
' record and file being processed.
Imports System.Xml.XPath
Imports valdeNia
Imports vb = Microsoft.VisualBasic.Strings
Imports vbf = Microsoft.VisualBasic.FileIO

Partial Module TreatZaldeVia


    Public Function Treat_RecoverEntre(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        'Dette burde brukes for alle klienter
        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments
                        ' A 16-character account keeps its first 4 characters and its last 7
                        ' (positions 10 to 16), giving 11. For example, ABCDEFGHIJKLMNOP becomes
                        ' ABCDJKLMNOP. Accounts of any other length pass unchanged.
                        If Len(oPayment.E_Account) = 16 Then
                            oPayment.E_Account = Left(oPayment.E_Account, 4) & Mid(oPayment.E_Account, 10, 7)
                        End If
                    Next

                Next 'Batch

                ' Called once per file, after every batch of that file has had its accounts
                ' shortened, so the merge works on the final account values.
                oBabelFile.Visma_MergeCreditNotes()
            Next 'BabelFile

            Treat_RecoverEntre = True

        Catch ex As Exception

            ' Any error is rethrown as a PaymentException. When a file was being processed, the
            ' current payment and the input file name go with it so the failing record can be
            ' located. Otherwise only the message and inner exception are kept.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Marks every payment with PayType S and drops the first free text of each invoice, keeping
    ''' the rest of each invoice's texts.
    ''' </summary>
    Public Function Treat_RecoverHantverksdata(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        'Dette burde brukes for alle klienter
        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments
                        oPayment.PayType = "S"

                        '20.09.2016 Need to keep all invoices in case of Swedish supplier - to be used to get correct
                        ' PaymentTransfer paytext for each payment

                        For Each oInvoice In oPayment.Invoices
                            ' Removes by position 1, the first free text. The invoices themselves
                            ' are kept, as the comment above requires.
                            oInvoice.Freetexts.Remove((1))
                        Next oInvoice
                    Next

                Next 'Batch

            Next 'BabelFile

            Treat_RecoverHantverksdata = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Forces NOK as both invoice and transfer currency and PayType D on every payment. It applies
    ''' the same 16-to-11 account shortening as Treat_RecoverEntre, fills a default receiver name
    ''' and lifts '#'-prefixed references out of the first free text.
    ''' </summary>
    Public Function Treat_Dranonex_NO(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        'Dette burde brukes for alle klienter
        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        oPayment.MON_InvoiceCurrency = "NOK"
                        oPayment.MON_TransferCurrency = "NOK"
                        oPayment.PayType = "D"

                        If Len(oPayment.E_Account) = 16 Then
                            oPayment.E_Account = Left(oPayment.E_Account, 4) & Mid(oPayment.E_Account, 10, 7)
                        End If
                        ' Only empty names are replaced; a name already present is kept.
                        If EmptyString(oPayment.E_Name) Then
                            oPayment.E_Name = "Mottaker"
                        End If
                        For Each oInvoice In oPayment.Invoices
                            ' Count is checked first so Item(1) is never read on an invoice
                            ' without free texts.
                            If oInvoice.Freetexts.Count > 0 Then
                                ' For a first free text of '# 12345 ', Unique_Id becomes '12345':
                                ' Mid(...,2) drops the '#' and Trim drops the spaces. The text is
                                ' blanked rather than removed, so the collection keeps its count.
                                ' PayCode 301 is set on the payment, so one tagged invoice changes
                                ' the code for the whole payment.
                                If Left(oInvoice.Freetexts.Item(1).Text, 1) = "#" Then
                                    'Payments registered with Additional No. from Navision
                                    oInvoice.Unique_Id = Mid(oInvoice.Freetexts.Item(1).Text, 2).Trim
                                    oInvoice.Freetexts.Item(1).Text = ""
                                    oPayment.PayCode = "301"
                                End If
                            End If
                        Next oInvoice
                    Next

                Next 'Batch

            Next 'BabelFile

            Treat_Dranonex_NO = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Forces EUR currencies, sets the batch profile's company name and fills a default receiver
    ''' name. It also moves any invoice Unique_Id into a new free text and clears Unique_Id, so the
    ''' value travels as text instead of as a structured reference.
    ''' </summary>
    Public Function Treat_Dranonex_FI(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        'Dette burde brukes for alle klienter
        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments
                        oPayment.MON_InvoiceCurrency = "EUR"
                        oPayment.MON_TransferCurrency = "EUR"

                        ' Set inside the payment loop, so it is written once per payment, and a
                        ' batch with no payments keeps its profile name unchanged.
                        oBatch.VB_Profile.CompanyName = "DRANONEX OY"

                        If EmptyString(oPayment.E_Name) Then
                            oPayment.E_Name = "Receiver" '"Vastaanottaja"
                        End If

                        For Each oInvoice In oPayment.Invoices
                            ' A non-empty Unique_Id is appended as a new free text after any
                            ' existing ones and then cleared. An invoice without one is left
                            ' alone.
                            If Not EmptyString(oInvoice.Unique_Id) Then
                                'Solve from bank statement

                                oFreeText = oInvoice.Freetexts.Add()
                                oFreeText.Text = oInvoice.Unique_Id
                                oInvoice.Unique_Id = ""
                            End If
                        Next oInvoice
                    Next

                Next 'Batch

            Next 'BabelFile

            Treat_Dranonex_FI = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Same steps as Treat_Dranonex_FI, differing only in the company name written to the batch
    ''' profile.
    ''' </summary>
    Public Function Treat_Dranonex_EE(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        'Dette burde brukes for alle klienter
        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments
                        oPayment.MON_InvoiceCurrency = "EUR"
                        oPayment.MON_TransferCurrency = "EUR"

                        oBatch.VB_Profile.CompanyName = "DRANONEX OÜ"

                        If EmptyString(oPayment.E_Name) Then
                            oPayment.E_Name = "Receiver" '"Vastaanottaja"
                        End If

                        For Each oInvoice In oPayment.Invoices
                            If Not EmptyString(oInvoice.Unique_Id) Then
                                'Solve from bank statement

                                oFreeText = oInvoice.Freetexts.Add()
                                oFreeText.Text = oInvoice.Unique_Id
                                oInvoice.Unique_Id = ""
                            End If
                        Next oInvoice
                    Next

                Next 'Batch

            Next 'BabelFile

            Treat_Dranonex_EE = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Sets the company name and a default receiver name for every payment, but looks for '#'
    ''' references only on NOK payments. Payments in other currencies keep their invoice fields
    ''' untouched.
    ''' </summary>
    Public Function Treat_Dranonex_NO_Pain(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        'Dette burde brukes for alle klienter
        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments
                        oBatch.VB_Profile.CompanyName = "DRANONEX AS"
                        If EmptyString(oPayment.E_Name) Then
                            oPayment.E_Name = "Receiver"
                        End If
                        If oPayment.MON_InvoiceCurrency = "NOK" Then
                            'Payments registered in Navision will have "#" followed by Additional No "Reference"
                            For Each oInvoice In oPayment.Invoices
                                ' Both the first free text and the invoice number are checked. If
                                ' both start with '#', the invoice number is handled second, so
                                ' its value is the one left in Unique_Id.
                                If oInvoice.Freetexts.Count > 0 Then
                                    If Left(oInvoice.Freetexts.Item(1).Text, 1) = "#" Then
                                        'Payments registered with Additional No. from Navision
                                        oInvoice.Unique_Id = Mid(oInvoice.Freetexts.Item(1).Text, 2).Trim
                                        oInvoice.Freetexts.Item(1).Text = ""
                                        oPayment.PayCode = "301"
                                    End If
                                End If
                                If Left(oInvoice.InvoiceNo, 1) = "#" Then
                                    'Payments registered with Additional No. from Navision
                                    oInvoice.Unique_Id = Mid(oInvoice.InvoiceNo, 2).Trim
                                    ' InvoiceNo is cleared after its value moves to Unique_Id,
                                    ' leaving the reference only in the structured field.
                                    oInvoice.InvoiceNo = ""
                                    oPayment.PayCode = "301"
                                End If
                            Next oInvoice
                        End If
                    Next

                Next 'Batch

            Next 'BabelFile

            Treat_Dranonex_NO_Pain = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Maps each payment's I_Account to a converted account from the client accounts of the given
    ''' file setup. It then routes each payment by its references into one of three branches, which
    ''' set export flags, ERP tags, account and currency.
    ''' </summary>
    Public Function Treat_Dranonex_Return(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim sBBI_IAccount As String = "" 'I_Account received from PelnoVik
        Dim sI_IAccount As String = "" 'I_Account used for incoming payment
        Dim sI_OAccount As String = "" 'I_Account used for outgoing payment

        'Dette burde brukes for alle klienter
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' sBBI_IAccount holds the last account looked up, matched or not. A run of
                        ' payments with the same account is looked up once.
                        If oPayment.I_Account <> sBBI_IAccount Then
                            sBBI_IAccount = oPayment.I_Account
                            ' new I_Account, used when receiving payments. If changed from last client, reset;
                            sI_IAccount = oPayment.I_Account
                            sI_OAccount = oPayment.I_Account
                            oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)
                            For Each oClient In oFilesetup.Clients
                                For Each oaccount In oClient.Accounts
                                    ' A match replaces sI_IAccount with the trimmed
                                    ' ConvertedAccount while sI_OAccount keeps the account as
                                    ' received. Without a match, both stay equal to the received
                                    ' account. Exit For leaves only the account loop of the
                                    ' current client; the client loop carries on.
                                    If sI_IAccount = oaccount.Account Then
                                        ' HERE, 1 FOUND
                                        sBBI_IAccount = oPayment.I_Account
                                        sI_IAccount = Trim$(oaccount.ConvertedAccount)
                                        Exit For
                                    End If
                                Next 'Account
                            Next 'Client
                        End If
                        ' The payment takes the converted account; an empty value leaves I_Account
                        ' as it is.
                        If Not EmptyString(sI_IAccount) Then oPayment.I_Account = sI_IAccount

                        ' The branch is chosen per invoice but also writes payment fields. With
                        ' several invoices, the last invoice's branch decides the payment-level
                        ' values, and a payment with no invoices gets none of them.
                        For Each oInvoice In oPayment.Invoices

                            'XNET FAKTURERA (1)
                            If Left$(oPayment.REF_Bank1, 6) = "STONCM" Then
                                'Do not export
                                oPayment.Exported = True
                                oPayment.ToSpecialReport = True
                            ElseIf Left$(oInvoice.REF_Own, 2) = "A1" Or Left$(oInvoice.REF_Own, 2) = "A2" _
                                Or oPayment.REF_EndToEnd = "NOTPROVIDED" Then
                                'BS-tapes
                                oPayment.MATCH_MyField = "UNIT4"
                                oInvoice.MATCH_ERPName = "UNIT4"
                                oPayment.I_Account = sI_OAccount
                            Else
                                'Briljant
                                oBabelFile.Cargo.I_Account = oPayment.I_Account
                                oInvoice.MATCH_ERPName = "BRILJANT"
                                oPayment.MATCH_MyField = "BRILJANT"
                                oInvoice.REF_Own = oPayment.REF_EndToEnd
                                oPayment.PayType = "D"
                                oPayment.MON_InvoiceCurrency = "SEK"
                                oPayment.MON_TransferCurrency = "SEK"
                            End If
                        Next

                    Next
                Next 'Batch
            Next 'BabelFile

            Treat_Dranonex_Return = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Classifies incoming payments by the invoice numbers they carry. Eight-digit numeric numbers
    ''' are treated as matched and assigned through Dim1 to side 'B' or 'U' by comparing against a
    ''' per-prefix threshold. Each payment's MATCH_HowMatched then records which sides its invoices
    ''' fell on.
    ''' </summary>
    Public Function Treat_Dranonex_Incoming(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim sFakturaNo As String = ""
        Dim lCounter As Integer = 0
        Dim bHasBriljant As Boolean = False
        Dim bHasUnit4 As Boolean = False

        'Dette burde brukes for alle klienter
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Flags are reset for each payment so the summary below reflects only that
                        ' payment's invoices.
                        bHasBriljant = False
                        bHasUnit4 = False
                        For Each oInvoice In oPayment.Invoices
                            sFakturaNo = oInvoice.InvoiceNo
                            ' Len and IsNumeric together accept exactly eight characters that
                            ' parse as a number. Anything else leaves the invoice unmatched and
                            ' only sets SpecialMark.
                            If Len(sFakturaNo) = 8 And IsNumeric(sFakturaNo) = True Then
                                'All invoices sent 3 times earlier, e.g. 40010891
                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                oInvoice.MATCH_Matched = True
                                oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoiceNo
                                ' SpecialMark starts True for a matched invoice and is cleared
                                ' only by a 'B' branch below. Because it is a payment field, a
                                ' later invoice can set it again, so the last invoice decides.
                                oPayment.SpecialMark = True
                                ' The comparisons are between strings, which for two eight-digit
                                ' values orders them as numbers. For example, 50122400 is below
                                ' 50122401, giving Dim1 B, SpecialMark False and I_Account 26,
                                ' while 50122401 itself gives Dim1 U. A prefix not listed here
                                ' leaves Dim1 as it was, though the invoice is still marked
                                ' matched.
                                Select Case Left$(oInvoice.InvoiceNo, 2)
                                    Case "10"
                                        If oInvoice.InvoiceNo < "10741947" Then
                                            'Briljant
                                            oInvoice.Dim1 = "B"
                                            oPayment.SpecialMark = False
                                            ' Each 'B' branch also overwrites the payment's
                                            ' I_Account with the account tied to that prefix, so
                                            ' the last 'B' invoice of a payment sets it.
                                            oPayment.I_Account = "57004137"
                                        Else
                                            'Unit4
                                            oInvoice.Dim1 = "U"
                                        End If
                                    Case "50"
                                        If oInvoice.InvoiceNo < "50122401" Then
                                            'Briljant
                                            oInvoice.Dim1 = "B"
                                            oPayment.SpecialMark = False
                                            oPayment.I_Account = "26"
                                        Else
                                            'Unit4
                                            oInvoice.Dim1 = "U"
                                        End If
                                    Case "60"
                                        If oInvoice.InvoiceNo < "60079785" Then
                                            'Briljant
                                            oInvoice.Dim1 = "B"
                                            oPayment.SpecialMark = False
                                            oPayment.I_Account = "18"
                                        Else
                                            'Unit4
                                            oInvoice.Dim1 = "U"
                                        End If
                                    Case "70"
                                        If oInvoice.InvoiceNo < "70013575" Then
                                            'Briljant
                                            oInvoice.Dim1 = "B"
                                            oPayment.SpecialMark = False
                                            oPayment.I_Account = "91"
                                        Else
                                            'Unit4
                                            oInvoice.Dim1 = "U"
                                        End If
                                    Case "80"
                                        If oInvoice.InvoiceNo < "80167821" Then
                                            'Briljant
                                            oInvoice.Dim1 = "B"
                                            oPayment.SpecialMark = False
                                            oPayment.I_Account = "7471014"
                                        Else
                                            'Unit4
                                            oInvoice.Dim1 = "U"
                                        End If
                                    Case "90"
                                        If oInvoice.InvoiceNo < "90003708" Then
                                            'Briljant
                                            oInvoice.Dim1 = "B"
                                            oPayment.SpecialMark = False
                                            oPayment.I_Account = "1859339"
                                        Else
                                            'Unit4
                                            oInvoice.Dim1 = "U"
                                        End If
                                    Case "95"
                                        If oInvoice.InvoiceNo < "95002637" Then
                                            'Briljant
                                            oInvoice.Dim1 = "B"
                                            oPayment.SpecialMark = False
                                            oPayment.I_Account = "3738903"
                                        Else
                                            'Unit4
                                            oInvoice.Dim1 = "U"
                                        End If
                                End Select
                            Else
                                oPayment.SpecialMark = True
                            End If
                            ' These checks read Dim1 for every invoice, including unmatched ones,
                            ' so a Dim1 already set before this treatment also counts. A single
                            ' space counts as 'U'.
                            If oInvoice.Dim1 = "B" Then
                                bHasBriljant = True
                            End If
                            If oInvoice.Dim1 = "U" Or oInvoice.Dim1 = " " Then
                                bHasUnit4 = True
                            End If
                        Next oInvoice
                        ' With both flags the combined label is used, and with only 'B' the 'B'
                        ' label. In every other case, including a payment with no invoices or none
                        ' classified, the 'U' label is used.
                        If bHasUnit4 And bHasBriljant Then
                            'Some open invoices to Briljant and at least one to Unit4
                            oPayment.MATCH_HowMatched = "Briljant/Unit4"
                        ElseIf bHasBriljant Then
                            oPayment.MATCH_HowMatched = "Briljant"
                        Else
                            oPayment.MATCH_HowMatched = "Unit4"
                        End If

                    Next oPayment

                Next 'Batch
            Next 'BabelFile

            Treat_Dranonex_Incoming = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

End Module
