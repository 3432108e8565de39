' Rewrites payment data in place before later processing, with one routine per setup. Each routine
' walks a BabelFiles collection through its files, batches, payments and, where needed, invoices,
' and returns True once the walk finishes. Most routines rethrow any failure as a PaymentException
' that carries the current payment and the input filename. A few catch errors and return False,
' which leaves every payment changed before the failure as it is. The routines share no module
' state and none calls another. Some move an invoice's first freetext into InvoiceNo or Unique_Id
' and then blank it, so a second run would set InvoiceNo to an empty string.
Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Appends a date-based suffix to every payment's own reference. Any exception returns False
    ''' and keeps the changes already made to earlier payments.
    ''' </summary>
    Public Function Treat_Dranevio_Vipps(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sText As String
        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' REF_Own = first 5 chars of REF_Own + last 5 chars of today's date
                        sText = vb_Utils.DateToString(Today)
                        ' Today is read again for each payment, so a run that crosses midnight can
                        ' give payments in one batch different suffixes. Left and Right accept
                        ' short input: a three-character REF_Own keeps all three characters, so
                        ' the result can be shorter than ten characters. The suffix depends on the
                        ' format DateToString returns.
                        oPayment.REF_Own = Left(oPayment.REF_Own, 5) & Right(sText, 5)
                    Next oPayment
                Next oBatch
            Next oBabelFile
            ' Reached only after every payment in every file has been stamped.
            Treat_Dranevio_Vipps = True
        Catch exc As Exception
            Treat_Dranevio_Vipps = False
        End Try
    End Function
    ''' <summary>
    ''' Uses the statement text as the receiver name wherever no name is set.
    ''' </summary>
    Public Function Treat_Text_To_Name(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sText As String
        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only an exactly empty name is replaced, so a name made only of spaces is
                        ' kept.
                        If oPayment.E_Name = "" Then
                            oPayment.E_Name = oPayment.Text_E_Statement
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
            Treat_Text_To_Name = True
        Catch exc As Exception
            Treat_Text_To_Name = False
        End Try
    End Function
    ''' <summary>
    ''' Gives invoices that carry no reference an invoice number taken from their freetext. For "I"
    ''' payments it moves Unique_Id into InvoiceNo. It then deletes all freetext lines from every
    ''' invoice.
    ''' </summary>
    Public Function Treat_Norlavel(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String
        Dim lCounter As Integer
        Dim sOldAccount As String

        Try
            ' Set before the loop, so the function can only return True; every failure leaves
            ' through the Throw in the handler.
            Treat_Norlavel = True
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        '19.06.2018
                        ' Check what payments that should be treated
                        For Each oInvoice In oPayment.Invoices
                            ' Ikke mapping - må trekkes ut fra Freetext, hvor nr blir lagt inn fra oppdrag
                            ' legges i Unique_Id fra Evdarel
                            If Trim(oInvoice.InvoiceNo) = "" And Trim(oInvoice.Unique_Id) = "" And Trim(oInvoice.CustomerNo) = "" Then
                                ' From old Raldador
                                '15.08.2019
                                sText = ""
                                ' Each line is joined with a trailing space, so freetexts "AB" and
                                ' "CD" give "AB CD ".
                                For Each oFreeText In oInvoice.Freetexts
                                    sText = sText & oFreeText.Text & " "
                                Next oFreeText
                                ' InStr and the Replace below both compare by case, so a lowercase
                                ' "invoice:" is not matched and the text is used as it stands.
                                If InStr(sText, "INVOICE:") > 0 Then
                                    ' The joined text is cut with xDelim, using a comma and index
                                    ' 1, before the marker is stripped and the result trimmed.
                                    sText = vb_Utils.xDelim(sText, ",", 1, "", "", "")
                                    sText = Replace(sText, "INVOICE:", "", , , vbBinaryCompare)
                                    sText = Trim(sText)
                                End If

                                ' Without the marker, the raw joined text becomes the invoice
                                ' number, trailing space included when it is under 35 characters.
                                ' With no freetext at all, InvoiceNo stays empty, but the payment
                                ' is still flagged Structured.
                                oInvoice.InvoiceNo = Left(sText, 35)
                                oPayment.Structured = True
                            Else
                                ' changed 13.01.2020 - added paytype clause
                                If CBool((oPayment.PayType = "I") And Not vb_Utils.EmptyString(oInvoice.Unique_Id)) Then
                                    ' Applies only to "I" payments with a non-empty Unique_Id.
                                    ' Clearing Unique_Id afterwards keeps the reference in one
                                    ' field only.
                                    oInvoice.InvoiceNo = oInvoice.Unique_Id
                                    oInvoice.Unique_Id = ""
                                    oPayment.Structured = True
                                End If
                            End If

                            'Clear out the Freetext
                            If oInvoice.Freetexts.Count > 0 Then
                                ' Removes from the end toward index 1, so each removal leaves the
                                ' lower indexes valid. This runs for every invoice, including
                                ' those the branches above left alone.
                                For lCounter = oInvoice.Freetexts.Count To 1 Step -1
                                    oInvoice.Freetexts.Remove(lCounter)
                                Next lCounter
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exc As Exception
            ' With a current file, the exception carries the payment and the input filename.
            ' Otherwise it carries only the message and the inner exception.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Makes NOK payments domestic Norwegian payments. It shortens domestic accounts and takes each
    ''' invoice's reference from its first freetext line.
    ''' </summary>
    Public Function Treat_Jalrarex(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String

        Try
            Treat_Jalrarex = True
            sText = ""
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        '20.06.2018 - changes due to set up of Jalrarex for E-billing
                        If oPayment.MON_InvoiceCurrency = "NOK" Then
                            ' Done before the PayType test below, so NOK payments always reach the
                            ' account truncation.
                            oPayment.PayType = "D"
                            oPayment.BANK_CountryCode = "NO"
                        End If
                        If oPayment.PayType = "D" Then
                            ' Also hits payments that were already "D" in other currencies.
                            ' Accounts longer than 11 characters lose their tail.
                            oPayment.E_Account = Left$(oPayment.E_Account, 11)
                        End If

                        For Each oInvoice In oPayment.Invoices
                            ' Move content from Freetext 1 to invoiceno;
                            ' invoice without ref-number - no E-Ref;
                            ' *-number is Unique-ID
                            If oInvoice.Freetexts.Count > 0 Then
                                ' Only the first freetext line is read. With a leading asterisk,
                                ' the rest becomes Unique_Id, so "*12345 " gives "12345"; any
                                ' other text becomes InvoiceNo.
                                If Left$(oInvoice.Freetexts(1).Text, 1) = "*" Then
                                    oInvoice.Unique_Id = Trim$(Mid$(oInvoice.Freetexts(1).Text, 2))
                                Else
                                    oInvoice.InvoiceNo = Trim$(oInvoice.Freetexts(1).Text)
                                End If
                                'Clear out the Freetext
                                oInvoice.Freetexts(1).Text = ""
                            End If
                        Next oInvoice

                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exc As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Turns off return files for each input file. It marks NOK payments as international, with SEK
    ''' as the transfer, local and account currency.
    ''' </summary>
    Public Function Treat_JalrarexReturn(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String

        Try
            Treat_JalrarexReturn = True
            sText = ""
            For Each oBabelFile In oBabelFiles
                ' Set per file before its batches are walked, including files that hold no NOK
                ' payments.
                oBabelFile.UseReturnFiles = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.MON_InvoiceCurrency = "NOK" Then
                            oPayment.PayType = "I"
                            oPayment.BANK_CountryCode = "NO"
                            ' Only the invoice currency stays NOK; the three other currency fields
                            ' become SEK.
                            oPayment.MON_TransferCurrency = "SEK"
                            oPayment.MON_LocalCurrency = "SEK"
                            oPayment.MON_AccountCurrency = "SEK"
                            For Each oInvoice In oPayment.Invoices
                                ' Copies the invoice amount with no conversion, so the local
                                ' amount holds the NOK figure.
                                oInvoice.MON_LocalAmount = oInvoice.MON_InvoiceAmount
                            Next oInvoice

                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exc As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function
    ''' <summary>
    ''' Edits the raw GenericText of each file rather than the parsed payments.
    ''' </summary>
    Public Function Treat_Evdarel_DK_Cremul(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String
        Try
            Treat_Evdarel_DK_Cremul = True
            sText = ""
            For Each oBabelFile In oBabelFiles
                sText = oBabelFile.GenericText
                sText = sText.Replace(vbCr, "")
                ' Removing CR and LF joins all segments into one line before the replacement
                ' below.
                sText = sText.Replace(vbLf, "")
                ' replace empty DOC-tag with same as EntEMEA
                sText = sText.Replace("DOC+999+0000", "DOC+999+")
                ' Strings are immutable, so the edited text has to be assigned back to the file.
                oBabelFile.GenericText = sText
            Next oBabelFile
        Catch exc As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Fills in missing currency and name data, forces domestic accounts to 11 characters and takes
    ''' invoice references from the first freetext line.
    ''' </summary>
    Public Function Treat_TALDEZA(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String

        Try
            Treat_TALDEZA = True
            sText = ""
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'Export Norwegian transferes as domestic.
                        If oPayment.MON_InvoiceCurrency = "" Then
                            ' A payment with no currency becomes NOK and "D", so it also receives
                            ' the account reshaping below.
                            oPayment.MON_InvoiceCurrency = "NOK"
                            oPayment.BANK_CountryCode = "NO"
                            oPayment.PayType = "D"
                        End If
                        If oPayment.MON_InvoiceCurrency = "SEK" And oPayment.PayType = "D" Then
                            ' Only SEK payments that are already "D" are recast as NOK; other SEK
                            ' payments keep their currency.
                            oPayment.MON_InvoiceCurrency = "NOK"
                            oPayment.BANK_CountryCode = "NO"
                        End If
                        If oPayment.PayType = "D" Then
                            ' Keeps the first 4 and the last 7 characters. A 12-character
                            ' "123456789012" becomes "12346789012", and an 11-character account is
                            ' returned unchanged.
                            oPayment.E_Account = Left$(oPayment.E_Account, 4) & Right$(oPayment.E_Account, 7)
                        End If
                        If oPayment.E_Name = "" Then
                            ' An empty name becomes "Ref: " followed by the own reference. A
                            ' payment with REF_Own "A1" gets "Ref: A1".
                            oPayment.E_Name = "Ref: " & oPayment.REF_Own
                        End If

                        For Each oInvoice In oPayment.Invoices
                            ' Move content from Freetext 1 to invoiceno;
                            ' invoice without ref-number - no E-Ref;
                            ' *-number is Unique-ID
                            If oInvoice.Freetexts.Count > 0 Then
                                ' Same first-line rule as the NOK routine above: a leading
                                ' asterisk fills Unique_Id and any other text fills InvoiceNo.
                                If Left$(oInvoice.Freetexts(1).Text, 1) = "*" Then
                                    oInvoice.Unique_Id = Trim$(Mid$(oInvoice.Freetexts(1).Text, 2))
                                Else
                                    oInvoice.InvoiceNo = Trim$(oInvoice.Freetexts(1).Text)
                                End If

                                'Clear out the Freetext
                                oInvoice.Freetexts(1).Text = ""
                            End If
                        Next oInvoice

                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exc As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sorts payments into two client numbers by the first character of REF_Own.
    ''' </summary>
    Public Function TreatBelverexGlobalSplit(ByVal oBabelFiles As BabelFiles) As Boolean
        ' check refnumber, if starts with 1 or 7 then Customer,
        ' else Supplier
        On Error GoTo errTreatBelverexGlobalSplit
        ' Any error jumps to the label below and returns False, keeping the client numbers already
        ' set.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' An empty REF_Own has no first character, so it falls to "SUPPLIER", as does
                    ' any other leading character.
                    If Left(oPayment.REF_Own, 1) = "1" Or Left(oPayment.REF_Own, 1) = "7" Then
                        oPayment.VB_ClientNo = "CUSTOMER"
                    Else
                        oPayment.VB_ClientNo = "SUPPLIER"
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        ' Returning here keeps the success path from falling through into the error label.
        Return True

errTreatBelverexGlobalSplit:
        Return False

    End Function
    ''' <summary>
    ''' Shortens every invoice number to a numeric code of at most six characters.
    ''' </summary>
    Public Function Treat_ZENRITECInvoiceNo(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String

        Try
            Treat_ZENRITECInvoiceNo = True
            sText = ""
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' KeepNumericsOnly runs first, so the six-character cut below is taken
                            ' from its result.
                            oInvoice.InvoiceNo = vb_Utils.KeepNumericsOnly(oInvoice.InvoiceNo)
                            ' A seven-character "1234567" becomes "123456"; a shorter value is
                            ' kept whole.
                            oInvoice.InvoiceNo = Left$(oInvoice.InvoiceNo, 6)
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exc As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Keeps only payments to the two listed accounts, swapping their receiver and own accounts.
    ''' Every other payment is flagged Exported and then removed from its batch.
    ''' </summary>
    Public Function TreatZENMETROBrilato(ByVal oBabelFiles As BabelFiles) As Boolean

        Dim oFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext 'Unused?
        Dim sOldAccount As String = ""
        Dim iPaymentCounter As Long = 0 'Preset to key start position
        Dim iExportedCounter As Long = 0 'Preset to key start position

        Try
            For Each oFile In oBabelFiles
                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        '17.03.2014 - New accounts in the same batch:
                        '82760100435 - VB_ClientNo 435
                        '82760300256 - VB_ClientNo 256
                        'Change paycode to 510
                        If (oPayment.E_Account = "82760100435" Or oPayment.E_Account = "82760300256") Then
                            oPayment.PayCode = "510"
                            oPayment.VB_ClientNo = Right$(oPayment.E_Account, 3)
                            ' The temporary holds the receiver account so the two accounts can be
                            ' swapped.
                            sOldAccount = oPayment.E_Account
                            oPayment.E_Account = oPayment.I_Account
                            oPayment.I_Account = sOldAccount
                            For Each oInvoice In oPayment.Invoices
                                'Put InvoiceRef into Unique_Id. Hopfully invoicenumbers are not over the 107-character limit (vbProjNo)
                                oInvoice.Unique_Id = oInvoice.InvoiceNo
                                If oInvoice.Freetexts.Count > 0 Then
                                    ' Only the first freetext line is blanked; any further lines
                                    ' remain.
                                    oInvoice.Freetexts(1).Text = ""
                                Else
                                    'INC0021301 - blank invoice
                                    oPayment.PayCode = "510"
                                End If
                            Next oInvoice
                        Else
                            ' The flag marks the payment for removal in the backward pass below.
                            oPayment.Exported = True
                            ' must count No exported here
                            iExportedCounter = iExportedCounter + 1
                        End If
                    Next oPayment
                    iPaymentCounter = oBatch.Payments.Count
                    ' as we then must cope with max-values, count backward
                    For iPaymentCounter = oBatch.Payments.Count To 1 Step -1
                        ' Reads by 1-based index, so the list can change during the pass without
                        ' skipping entries.
                        oPayment = oBatch.Payments.Item(iPaymentCounter)
                        If oPayment.Exported Then
                            ' Removal moves only the entries above this index, and those have
                            ' already been checked.
                            oBatch.Payments.Remove(iPaymentCounter)
                        End If
                    Next
                    ' Called once the batch's removals are done, so it works on the final list of
                    ' kept payments.
                    oBatch.ReIndexPayments()
                Next oBatch
            Next oFile
            TreatZENMETROBrilato = True

        Catch e As Exception

            ' Batches processed before the error have already lost their removed payments.
            TreatZENMETROBrilato = False

        End Try

    End Function

    ''' <summary>
    ''' Sets every payment to a domestic Swedish SEK payment. It normalizes the receiver account and
    ''' types it by length.
    ''' </summary>
    Public Function Treat_ZENRITEC_SwedenOutgoing(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String

        Try
            Treat_ZENRITEC_SwedenOutgoing = True
            sText = ""
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.MON_InvoiceCurrency = "SEK"
                        oPayment.MON_TransferCurrency = "SEK"
                        oPayment.BANK_CountryCode = "SE"
                        oPayment.PayType = "D"
                        ' Leading zeros go before hyphens: "0-0123" becomes "-0123" and then
                        ' "0123", so the inner zero stays. Above 8 characters after cleaning, the
                        ' account is typed Postgiro, otherwise Bankgiro. "1234567-8" becomes
                        ' "12345678", which is 8 characters and therefore Bankgiro.
                        oPayment.E_Account = Replace(vb_Utils.RemoveLeadingCharacters(oPayment.E_Account, "0"), "-", "")
                        ' Also find out if bg or pg
                        ' Count length of E_Account. If > 8 then pg. Else bg
                        If Len(oPayment.E_Account) > 8 Then
                            'PG
                            oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.PostgiroSE
                        Else
                            'BG
                            oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.BankgiroSE
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exc As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sets every payment to a domestic Finnish EUR payment.
    ''' </summary>
    Public Function Treat_ZENRITEC_FinlandOutgoing(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String

        Try
            Treat_ZENRITEC_FinlandOutgoing = True
            sText = ""
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Values already on the payment are overwritten without any test.
                        oPayment.MON_InvoiceCurrency = "EUR"
                        oPayment.MON_TransferCurrency = "EUR"
                        oPayment.BANK_CountryCode = "FI"
                        oPayment.PayType = "D"
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exc As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function
    ''' <summary>
    ''' Blanks SWIFT code fields that hold only the placeholder "X".
    ''' </summary>
    Public Function Treat_ZENRITEC_PolandOutgoing(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sText As String

        Try
            Treat_ZENRITEC_PolandOutgoing = True
            sText = ""
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Remove X for BANK_SWIFTCodeCorrBank and BANK_SWIFTCode
                        If oPayment.BANK_SWIFTCode = "X" Then
                            ' The match is exact, so "x" or " X" is kept.
                            oPayment.BANK_SWIFTCode = ""
                        End If
                        If oPayment.BANK_SWIFTCodeCorrBank = "X" Then
                            ' Checked apart from the bank's own code, so either field can be
                            ' cleared alone.
                            oPayment.BANK_SWIFTCodeCorrBank = ""
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch exc As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exc.Message, exc)
            End If
        End Try

    End Function

End Module
