' Payment adjustment routines that each walk every BabelFile, batch and payment in the collection
' they are given and change those objects in place: they set PayType and PayCode, rework accounts
' and references, split or move payments and drop unwanted ones. Each routine is independent and
' works only on the collection passed in. Most wrap their loops in a Try and rethrow any failure
' as a PaymentException, adding the current payment and input filename once a file has been
' reached. The Selsavia and RennoBex routines run in several passes: they first mark or copy
' objects, then remove them by index from the highest down.
Imports valdeNia

Partial Module TreatZaldeVia

    Public Function Treat_ZENRITEC_DenmarkOutgoing(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        ' All payments to Denmark/DKK are Denmark-payments
        Dim lNoError As Integer
        Dim lInvoiceCounter As Integer
        Dim sTxt As String = ""

        Try

            ' The True result is set before the loops, so the function reports True whenever it
            ' does not throw.
            Treat_ZENRITEC_DenmarkOutgoing = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only DKK invoices to a DK bank count as domestic; any other currency or
                        ' country combination becomes international and skips the invoice handling
                        ' below.
                        If oPayment.MON_InvoiceCurrency = "DKK" And oPayment.BANK_CountryCode = "DK" Then
                            oPayment.PayType = "D"
                        Else
                            oPayment.PayType = "I"
                        End If
                        If oPayment.PayType = "D" Then
                            For Each oInvoice In oPayment.Invoices
                                ' Invoices with an empty Unique_Id leave the payment's account and
                                ' PayCode as they are. Each non-empty one overwrites E_Account and
                                ' may overwrite PayCode, so the last such invoice decides them.
                                If Len(oInvoice.Unique_Id) > 0 Then
                                    sTxt = oInvoice.Unique_Id
                                    ' Both SplitFI calls read the untouched text held in sTxt, so
                                    ' overwriting Unique_Id on the next line cannot change what
                                    ' the first part returns.
                                    oPayment.E_Account = bb_utils.SplitFI(sTxt, 1)
                                    oInvoice.Unique_Id = bb_utils.SplitFI(sTxt, 2)
                                    ' The first two characters of the reduced reference choose the
                                    ' PayCode by putting 3 in front of them, for example "71…"
                                    ' gives "371". Any other prefix leaves PayCode unchanged.
                                    Select Case Left$(oInvoice.Unique_Id, 2)
                                        Case "04"
                                            oPayment.PayCode = "304"
                                        Case "71"
                                            oPayment.PayCode = "371"
                                        Case "73"
                                            oPayment.PayCode = "373"
                                        Case "75"
                                            oPayment.PayCode = "375"
                                    End Select
                                End If
                            Next oInvoice
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            ' oBabelFile and oPayment still hold whatever the loops last assigned, so the
            ' exception reports the item being processed when the failure happened.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    Public Function Treat_ZENRITEC_DenmarkOutgoingReturn(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        ' All payments are set to international payments
        Dim lNoError As Integer
        Dim lInvoiceCounter As Integer
        Dim sTxt As String = ""


        Try

            Treat_ZENRITEC_DenmarkOutgoingReturn = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Every payment is marked international, whatever its country or currency.
                        oPayment.PayType = "I"
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function


    Public Function Treat_SelsaviaOutgoing(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        Dim lInvoiceCounter As Integer
        Dim sTxt As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim oInvoices As valdeNia.Invoices
        Dim oNewPayment As valdeNia.Payment


        Try

            Treat_SelsaviaOutgoing = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Spaces are stripped from every payment's account before any country
                        ' check, and PayTypeSetInImport is cleared for every payment.
                        oPayment.E_Account = Replace(oPayment.E_Account, " ", "")
                        oPayment.PayTypeSetInImport = False
                        If oPayment.BANK_CountryCode = "SE" And oPayment.MON_InvoiceCurrency = "SEK" Then
                            ' Hopefully all paymenst are domestic to Sweden.
                            If bb_utils.IsPaymentDomestic(oPayment, "", True, True, False, "") Then
                                ' Set accounttypes for Sweden
                                If Right$(oPayment.E_Account, 1) = "-" Then
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_PG
                                End If
                                ' Leading zeros and then all dashes are removed, and the remaining
                                ' length decides the type: more than 8 characters is a bank
                                ' account, 8 or fewer is SE_BG unless the first free text says
                                ' otherwise.
                                oPayment.E_Account = Replace(vb_Utils.RemoveLeadingCharacters(oPayment.E_Account, "0"), "-", "")
                                If Len(oPayment.E_Account) > 8 Then
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankaccount
                                Else
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_BG
                                    ' This branch reads Invoices(1), so the payment must have at
                                    ' least one invoice. Only the first free text of the first
                                    ' invoice is checked.
                                    If Not oPayment.Invoices(1).Freetexts Is Nothing Then
                                        If oPayment.Invoices(1).Freetexts.Count > 0 Then
                                            If Left(oPayment.Invoices(1).Freetexts(1).Text, 2) = "P-" Then
                                                oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_PG
                                                ' Once the "P-" marker has set SE_PG, Mid from
                                                ' position 3 drops those two characters so the
                                                ' marker is not exported as text.
                                                oPayment.Invoices(1).Freetexts(1).Text = Mid(oPayment.Invoices(1).Freetexts(1).Text, 3)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If oPayment.BANK_CountryCode = "DK" And oPayment.MON_InvoiceCurrency = "DKK" Then
                            ' Havn't found out if all payments are unique claim payments. If so, do this: 
                            For Each oInvoice In oPayment.Invoices
                                ' Only references longer than 20 characters that start with "+71"
                                ' are reduced. After only the digits are kept, Left(…, 17) keeps
                                ' "71" followed by the next 15 digits, and the payment gets
                                ' PayCode 371.
                                If Len(oInvoice.Unique_Id) > 20 And Left(oInvoice.Unique_Id, 3) = "+71" Then
                                    oInvoice.Unique_Id = vb_Utils.KeepNumericsOnly(oInvoice.Unique_Id)
                                    oInvoice.Unique_Id = Left(oInvoice.Unique_Id, 17)
                                    oPayment.PayCode = "371"
                                End If
                            Next oInvoice
                            ' The "KIDsplit" check stops payments created here from being split
                            ' again if the enumeration reaches them later in the same batch.
                            If vb_Utils.IsFIK(oPayment.PayCode) = True And oPayment.Invoices.Count > 1 And oPayment.MATCH_MyField3 <> "KIDsplit" Then
                                ' Make one payment for each invoive (accepts only one invoice pr payment when exporting to Selsavia)
                                oInvoices = oPayment.Invoices
                                oNewPayment = Nothing
                                ' The loop counts down to 2. With 3 invoices it creates one
                                ' payment that keeps invoice 3 and one that keeps invoice 2, and
                                ' the original payment keeps invoice 1.
                                For i = oInvoices.Count To 2 Step -1
                                    ' Must copy payment first
                                    oNewPayment = New valdeNia.Payment
                                    ' Each copy is taken from the original while its invoices
                                    ' carry no Cancel marks yet, because the original marks its
                                    ' own invoices only after this loop ends.
                                    bb_utils.CopyPaymentObject(oPayment, oNewPayment, -1)
                                    oNewPayment = oBatch.Payments.VB_AddWithObject(oNewPayment) ' Will fail some places, must use special Add-method.
                                    oNewPayment.MATCH_MyField3 = "KIDsplit" ' To keep track of invoices that are splitted to different payments
                                    ' Remove invoices we don't want on the current Payment
                                    For j = oNewPayment.Invoices.Count To 1 Step -1
                                        ' On each copy, every invoice except number i is marked
                                        ' Cancel, and the copy's amounts are taken from invoice i
                                        ' alone.
                                        If i <> j Then
                                            ' Mark this invoice for deletion
                                            oNewPayment.Invoices(j).Cancel = True
                                        Else
                                            oNewPayment.MON_InvoiceAmount = oNewPayment.Invoices(j).MON_InvoiceAmount
                                            oNewPayment.MON_TransferredAmount = oNewPayment.Invoices(j).MON_TransferredAmount
                                        End If
                                    Next j
                                Next i
                                ' Mark all but the first invoice for deletion
                                For j = oPayment.Invoices.Count To 2 Step -1
                                    ' Invoices here are only marked. Removing them now would
                                    ' change the indexes that the copies still depend on, so the
                                    ' removal happens in the next pass.
                                    oPayment.Invoices(j).Cancel = True
                                Next j
                            End If
                        End If

                    Next oPayment
                    ' This second pass runs over all payments in the batch, including the copies
                    ' added above, and removes the invoices that were marked Cancel.
                    For Each oPayment In oBatch.Payments
                        If oPayment.BANK_CountryCode = "DK" And oPayment.MON_InvoiceCurrency = "DKK" Then
                            ' Havn't found out if all payments are unique claim payments. If so, do this: 
                            If vb_Utils.IsFIK(oPayment.PayCode) = True Then
                                ' Removal runs from the highest index down, so removing one
                                ' invoice does not shift the indexes still to be visited.
                                For i = oPayment.Invoices.Count To 1 Step -1
                                    If oPayment.Invoices(i).Cancel Then
                                        oPayment.Invoices.Remove(i)
                                    End If
                                Next i
                                ' Re-set payment-amount
                                oPayment.MON_InvoiceAmount = oPayment.Invoices(1).MON_InvoiceAmount
                                ' Every DK/DKK FIK payment, split or not, gets its invoice and
                                ' transferred amounts from its first remaining invoice. This
                                ' assumes at least one invoice is left.
                                oPayment.MON_TransferredAmount = oPayment.Invoices(1).MON_TransferredAmount
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

    Public Function Treat_Lorroren(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        ' JPY-payments get the payment date as value date
        Dim lNoError As Integer
        Dim lInvoiceCounter As Integer
        Dim sTxt As String = ""

        Try

            Treat_Lorroren = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.MON_InvoiceCurrency = "JPY" Then
                            ' Only JPY payments are changed. A payment date equal to the fixed
                            ' literal leaves the value date untouched.
                            If oPayment.DATE_Payment <> "19900101" Then
                                oPayment.DATE_Value = oPayment.DATE_Payment
                            End If
                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

    Public Function Treat_SytaLor(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim lCounter As Integer

        Treat_SytaLor = True

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' remove the first 9 chars from the front of every freetext for all SE and GB payments
                        If oPayment.BANK_CountryCode = "SE" Or oPayment.BANK_CountryCode = "GB" Then
                            For Each oInvoice In oPayment.Invoices
                                For Each oFreeText In oInvoice.Freetexts
                                    ' Texts of 10 characters or fewer stay as they are. Longer
                                    ' ones keep everything from position 10 onward and are then
                                    ' trimmed. For example, "ABCDEFGHI Hello" becomes " Hello" and
                                    ' then "Hello".
                                    If Len(oFreeText.Text) > 10 Then
                                        oFreeText.Text = Mid(oFreeText.Text, 10).Trim
                                    End If
                                Next oFreeText
                            Next oInvoice
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try
    End Function

    Public Function Treat_RennoBex(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Treat_RennoBex = True
        Dim sOrigUnique_ID As String = ""
        Dim oTempBatch As valdeNia.Batch
        Dim iTempBatchNo As Integer, lPaymentNo As Integer, lBatchNo As Integer
        Dim oNewBatch As valdeNia.Batch
        Dim oNewPayment As valdeNia.Payment

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If vb_Utils.IsOCR(oPayment.PayCode) Then
                            ' Only OCR payments into the first hard-coded account are checked. One
                            ' qualifying invoice is enough to move the whole payment.
                            If oPayment.I_Account = "51240502538" Then
                                For Each oInvoice In oPayment.Invoices
                                    'OCR-payments (39 and 73) - both Bankgirot and ZenmeTro NOR Bank csv
                                    If Len(oInvoice.Unique_Id) = 13 Then
                                        ' For a 13-character reference, characters 7 to 12 are
                                        ' read as a number. If the reference is "1234564235001",
                                        ' "423500" reaches the threshold, and the payment moves to
                                        ' the second account and client 400.
                                        sOrigUnique_ID = Mid$(oInvoice.Unique_Id, 7, 6)
                                        If Val(sOrigUnique_ID) >= 423500 Then
                                            oPayment.I_Account = "51240002538"
                                            oPayment.I_Client = "400"
                                            oPayment.VB_ClientNo = "400"
                                        Else
                                            sOrigUnique_ID = sOrigUnique_ID
                                        End If
                                    End If
                                Next oInvoice
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile


            ' Then loop batches and specate them into 24 / 25 account
            For Each oBabelFile In oBabelFiles
                ' Each existing batch gets a copy that is appended to the collection. Counting
                ' down from the starting Count means only the original batches are copied.
                For iTempBatchNo = oBabelFile.Batches.Count To 1 Step -1
                    oTempBatch = oBabelFile.Batches.Item(iTempBatchNo)
                    oNewBatch = New valdeNia.Batch
                    bb_utils.CopyBatchObject(oTempBatch, oNewBatch)
                    ' The "Fake" Version is what the later passes use to tell the copies apart
                    ' from the original batches.
                    oNewBatch.Version = "Fake" 'To be able to check for this one later.
                    oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)
                Next iTempBatchNo
                ' remove 24 account showing the 25 account
                For lBatchNo = oBabelFile.Batches.Count To 1 Step -1
                    ' Original batches keep every payment except those on the second account. The
                    ' next pass leaves in the copies only the payments on that account. The moved
                    ' payments therefore end up in the copied batches.
                    oBatch = oBabelFile.Batches.Item(lBatchNo)
                    If oBatch.Version <> "Fake" Then
                        ' Old batch
                        For lPaymentNo = oBatch.Payments.Count To 1 Step -1
                            oPayment = oBatch.Payments.Item(lPaymentNo)
                            If oPayment.I_Account = "51240002538" Then
                                ' Payments are removed by index from the highest down, so the
                                ' indexes still to be visited remain valid.
                                oBabelFile.Batches.Item(lBatchNo).Payments.Remove(lPaymentNo)
                            Else
                                lPaymentNo = lPaymentNo
                            End If
                        Next lPaymentNo
                    End If
                Next lBatchNo
                ' remove 25 account not showing the 24 account
                For lBatchNo = oBabelFile.Batches.Count To 1 Step -1
                    oBatch = oBabelFile.Batches.Item(lBatchNo)
                    If oBatch.Version = "Fake" Then
                        ' New batch
                        For lPaymentNo = oBatch.Payments.Count To 1 Step -1
                            oPayment = oBatch.Payments.Item(lPaymentNo)
                            If oPayment.I_Account <> "51240002538" Then
                                oBabelFile.Batches.Item(lBatchNo).Payments.Remove(lPaymentNo)
                            Else
                                lPaymentNo = lPaymentNo
                            End If
                        Next lPaymentNo
                    End If
                Next lBatchNo
                ' remove batch without any payments
                For lBatchNo = oBabelFile.Batches.Count To 1 Step -1
                    ' A batch left with no payments after the filtering is removed, whether it is
                    ' an original or a copy.
                    If oBabelFile.Batches.Item(lBatchNo).Payments.Count = 0 Then
                        oBabelFile.Batches.Remove(lBatchNo)
                    End If
                Next lBatchNo

            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

    Public Function TreatJaldetoOCR(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sFilenameOut As String) As Boolean

        Dim nTotERPAmount As Double = 0
        Dim nTotNAVAmount As Double = 0

        Try


            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    nTotNAVAmount = 0
                    nTotERPAmount = 0
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' Each invoice sets VB_ClientNo, so the payment's last invoice decides
                            ' it: a trimmed reference of exactly 8 characters gives "NAV", and any
                            ' other length gives "ERP".
                            If Len(Trim$(oInvoice.Unique_Id)) = 8 Then
                                oPayment.VB_ClientNo = "NAV"
                                nTotNAVAmount = nTotNAVAmount + oPayment.MON_TransferredAmount
                            Else
                                oPayment.VB_ClientNo = "ERP"
                                nTotERPAmount = nTotERPAmount + oPayment.MON_TransferredAmount
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile

            Return True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try
    End Function
    Public Function Treat_EvriTorAdyenXML(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim lCounter As Integer
        Dim sCurrency As String
        Dim nTotalNOKAmount As Double = 0
        Dim nTotalEURAmount As Double = 0
        Dim nTotalGBPAmount As Double = 0
        Dim nTotalSEKAmount As Double = 0
        Dim nTotalAll As Double = 0
        Dim bUSD_EvriTor As Boolean = False

        ' The company name on the first file's profile chooses the default currency offered in the
        ' prompt, so the collection must hold at least one file.
        If oBabelFiles.Item(1).VB_Profile.CompanyName = "EvriTor US" Or oBabelFiles.Item(1).VB_Profile.CompanyName = "ECom USA" Then
            ' specific for Evritor, compared on companyname, as theCompany_ID in Adyen is different for ECom usa
            sCurrency = "USD"
            bUSD_EvriTor = True
        Else
            sCurrency = "NOK"
            bUSD_EvriTor = False
        End If

        Do While True
            ' Let user choose a currency and split all other out
            ' Loop until valid code is given (3 characters)
            sCurrency = InputBox(LRS(35075), LRS(35076), sCurrency).ToUpper  ' Oppgi ønsket valuta for import, Valuta

            ' Only these seven answers end the loop. An empty answer returns False before any
            ' payment is removed, and any other answer shows an error and asks again.
            If sCurrency = "ALL" Or sCurrency = "NOK" Or sCurrency = "GBP" Or sCurrency = "SEK" Or sCurrency = "DKK" Or sCurrency = "USD" Or sCurrency = "EUR" Then
                ' OK, we know what to do:
                Exit Do
            ElseIf sCurrency = "" Then
                ' Cancel:
                Return False
            Else
                MsgBox("Feil valutakode oppgitt: " & sCurrency & vbCrLf & "Prøv på nytt!", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Feil valuta")
            End If
        Loop

        ' Remove all payments that are not in selected currency:
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                ' With "ALL", no payment is removed. Otherwise, every payment whose transfer
                ' currency differs from the chosen code is removed, counting down so removals do
                ' not shift the indexes still to be visited.
                For lCounter = oBatch.Payments.Count To 1 Step -1
                    If sCurrency <> "ALL" Then
                        If oBatch.Payments.Item(lCounter).MON_TransferCurrency <> sCurrency Then
                            ' Remove current payment
                            oBatch.Payments.Remove(lCounter)
                        End If
                    End If
                Next
            Next
        Next

        Return True

    End Function

    Public Function Treat_SelraTraDomestic(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        ' set PayType

        Treat_SelraTraDomestic = True
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Every payment is set to domestic, whatever its country or currency.
                        oPayment.PayType = "D"
                    Next
                Next
            Next

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

End Module
