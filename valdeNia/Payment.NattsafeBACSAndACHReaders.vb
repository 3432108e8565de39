' Reads single payment records from three bank file layouts into the current Payment: a
' semicolon-delimited line, a quoted comma-delimited BACS line, and fixed-position ACH entry and
' addenda records. Each reader starts from the line already held in sImportLineBuffer and fills
' the payment's fields from it. It then adds Invoice objects to oInvoices and passes the buffer
' through Invoice.Import. Finally it reads the next line from oFile and returns it, so the caller
' can tell whether that line starts a new payment. Option Compare Text makes every string
' comparison here ignore case, including client numbers, record type codes and the ACH reference
' check.
Option Compare Text

Partial Public Class Payment

    ''' <summary>
    ''' Maps one semicolon-separated line onto the payment. Field 9 is the amount and field 10 is an
    ''' extra part of the account amount; fields 11, 12 and 13 are charges, local and euro amounts.
    ''' Field 3 is a bank reference, 4 the receiving account, 5 a department code and 1 the own
    ''' reference. Fields 7 and 6 are the payment and value dates.
    ''' </summary>
    Private Function ReadZentalorNattsafe() As String

        Dim sTmp As String
        Dim dTmp As String

        Dim oInvoice As Invoice
        Dim bFreetextCreated As Boolean = False
        Dim bCreateInvoice As Boolean = False
        Dim bReadNewRecord As Boolean
        Dim bFirstDelivery As Boolean = True
        Dim bCancelRecord As Boolean

        Dim sRecordStatus As String = "D"
        sFormatType = "ZentalorNattsafe"
        bReadNewRecord = True

        ' Each amount is multiplied by 100 and added to what the payment already holds. For
        ' example, with field 9 "125.40" and field 10 "4.60", under a culture that reads "." as
        ' the decimal point, transferred and invoice amounts grow by 12540 and the account amount
        ' by 13000. CDbl throws on an empty or non-numeric field.
        nMON_TransferredAmount = nMON_TransferredAmount + (CDbl(xDelim(sImportLineBuffer, ";", 9, "", "", "")) * 100)
        nMON_InvoiceAmount = nMON_InvoiceAmount + (CDbl(xDelim(sImportLineBuffer, ";", 9, "", "", "")) * 100)
        nMON_AccountAmount = nMON_AccountAmount + (CDbl(xDelim(sImportLineBuffer, ";", 9, "", "", "")) + CDbl(xDelim(sImportLineBuffer, ";", 10, "", "", ""))) * 100
        ' Takes the accumulated invoice total, not only this line's amount.
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount

        nMON_LocalAmount = nMON_LocalAmount + ((CDbl(xDelim(sImportLineBuffer, ";", 12, "", "", ""))) * 100)
        nMON_ChargesAmount = nMON_ChargesAmount + ((CDbl(xDelim(sImportLineBuffer, ";", 11, "", "", ""))) * 100)
        nMON_EuroAmount = nMON_EuroAmount + ((CDbl(xDelim(sImportLineBuffer, ";", 13, "", "", ""))) * 100)
        sREF_Bank1 = xDelim(sImportLineBuffer, ";", 3, "", "", "")
        sREF_Bank2 = "Avd: " & xDelim(sImportLineBuffer, ";", 5, "", "", "")
        sI_Account = xDelim(sImportLineBuffer, ";", 4, "", "", "")
        ' A four-character department code is used as it is. Shorter codes go through PadLeft with
        ' "0" and may receive a client prefix further down.
        sTmp = Trim(xDelim(sImportLineBuffer, ";", 5, "", "", ""))
        If Len(sTmp) = 4 Then
            sI_Name = sTmp
        Else
            sI_Name = PadLeft(sTmp, 3, "0")
        End If

        ' Gives the file setup index whose Clients are searched for the receiving account.
        iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
        Dim sClientnoTemp As String
        Dim bFound As Boolean = False
        ' Stops at the first client owning an account that matches field 4 after trimming. If none
        ' matches, sClientnoTemp stays Nothing and no prefix is added.
        For Each oClient In oProfile.FileSetups(iFilenameOut_ID).Clients
            For Each oaccount As Account In oClient.Accounts
                If Trim$(oaccount.Account) = sI_Account Then
                    sClientnoTemp = UCase(oClient.ClientNo)
                    bFound = True
                    Exit For
                End If
            Next oaccount
            If bFound Then
                Exit For
            End If
        Next oClient

        If Len(sI_Name) = 4 Then
            sI_Name = sI_Name 'OK
        Else
            ' Example: department "42", padded to "042", becomes "1042" for client RNA and "1542"
            ' for RNB, since RNB keeps only the last two characters. Any other client keeps "042".
            If sClientnoTemp = "RNA" Then
                sI_Name = "1" & sI_Name
            ElseIf sClientnoTemp = "RNB" Then
                sI_Name = "15" & Right(sI_Name, 2)
            End If
        End If

        sE_Name = "Zentalor"

        sREF_Own = xDelim(sImportLineBuffer, ";", 1, "", "", "")

        'Find paymentdate from payment collumn
        dTmp = xDelim(sImportLineBuffer, ";", 7, "", "", "")
        ' Positions 1-4, 5-6 and 7-8 expect yyyyMMdd, so "20240315" gives 15 March 2024. Shorter
        ' or non-numeric text makes CInt throw.
        dDate_Payment = DateSerial(CInt(Mid(dTmp, 1, 4)), CInt(Mid(dTmp, 5, 2)), CInt(Mid(dTmp, 7, 2)))
        'Find Invoice date from value column
        dTmp = xDelim(sImportLineBuffer, ";", 6, "", "", "")
        dDATE_Value = DateSerial(CInt(Mid(dTmp, 1, 4)), CInt(Mid(dTmp, 5, 2)), CInt(Mid(dTmp, 7, 2)))

        bReadNewRecord = True
        sPayCode = "650"

        bCancelRecord = False

        'XNET - 16.03.2011 - Added bProfileInUse
        If bReadNewRecord Then
            ' Recomputed only when a profile is in use; otherwise the index found above is kept.
            If bProfileInUse Then 'XNET - 16.03.2011 - Added If bProfileInUse
                iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
            End If
        End If

        'New
        oInvoice = oInvoices.Add("")
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.StatusCode = sStatusCode
        oInvoice.objFile = oFile
        'Version 1.0.8 - Positive bAmountSetExternally - see different places
        'Updating sImportLineBuffer by using ByRef
        sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

        'Read one record at the time
        If oFile.AtEndOfStream Then
            If sImportLineBuffer = "" Then
                'Readrecord will then handle EOF
            End If
        Else
            ' The next line becomes the buffer and is what this function returns. At end of stream
            ' the buffer stays as Import left it.
            sImportLineBuffer = ReadRecords.ReadSecuritasNattsafeRecord(oFile)
        End If

        'XNET - 05.03.2013 - Start
        'Need to set the vaule once again (if I knew why, then comment would have been made)
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        ' Written after Import, so the invoice ends up with the payment's accumulated totals
        ' whatever Import set on it.
        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
        oInvoice.MON_AccountAmount = nMON_AccountAmount

        ReadZentalorNattsafe = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Maps one quoted, comma-separated BACS line to a GBP payment with a sort-code branch and
    ''' exactly one invoice carrying a freetext. It then reads the next line and sums invoice
    ''' amounts onto the payment.
    ''' </summary>
    Private Function ReadBACSforLANDANIX() As String
        Dim sTmp As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFreetextCreated As Boolean = False
        bCancel = False
        Dim bCreateInvoice As Boolean = False
        Dim bReadNewRecord As Boolean = False
        Dim bContinue As Boolean
        Dim bReturnValue As Boolean
        Dim sBACScreateOn, sBACSfetchOn, sBACSfetchFrom, sBACSsettleOn As String

        If bFreetextCreated Then
            'Obsolete - Into ReadGenMktg    10072011
        Else

            ' bFreetextCreated is always False here, so this branch runs on every call.
            bReadNewRecord = True
            bContinue = True

            sFormatType = "BACS for LANDANIX"
            sPayType = "D"
            sPayCode = "150"
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100
            eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode

            sE_Name = xDelim(sImportLineBuffer, ",", 1, """", "", "") ' Account name in microsoft format (150)
            sBANK_BranchNo = xDelim(sImportLineBuffer, ",", 2, """", "", "")   ' Sortcode in Microsoft format(6-digit)
            sE_Account = xDelim(sImportLineBuffer, ",", 3, """", "", "")       ' Account number in Microsoft (8-digit)
            sTmp = xDelim(sImportLineBuffer, ",", 5, """", "", "")             ' Amount
            ' Field 5 is parsed by ConvertToAmount, which is told to accept both "," and ".".
            nMON_InvoiceAmount = ConvertToAmount(sTmp, "", ",.", True, False)

            If EmptyString(xDelim(sImportLineBuffer, ",", 6, """", "", "")) Then
                ' With no date in field 6, the payment date comes from GetBankday, using today,
                ' country "GB" and an offset of 2.
                dDate_Payment = GetBankday(System.DateTime.Today, "GB", 2)
            Else
                sBACSfetchOn = Trim(xDelim(sImportLineBuffer, ",", 6, """", "", ""))     ' BACS/settle-Date MM/??
                'Remove embedded text
                If InStr(sBACSfetchOn, " ") > 0 Then
                    ' Drops anything after the first space, such as a time, so "3/7/24 10:00"
                    ' becomes "3/7/24".
                    sBACSfetchOn = Left(sBACSfetchOn, InStr(sBACSfetchOn, " ") - 1)
                End If
                ' A one-digit first component is zero-padded, and the text after its slash is
                ' split the same way. For example, "3/7/24" gives first "03", then remainder
                ' "7/24" gives second "07" and year part "24".
                If Mid(sBACSfetchOn, 2, 1) = "/" Then
                    'Day missing
                    sBACSfetchFrom = "0" & Left(sBACSfetchOn, 1)
                    sBACSfetchOn = Mid(sBACSfetchOn, 3)
                    If Mid(sBACSfetchOn, 2, 1) = "/" Then
                        sBACScreateOn = "0" & Left(sBACSfetchOn, 1)
                    Else
                        sBACScreateOn = Left(sBACSfetchOn, 2)
                    End If
                    sBACSsettleOn = Mid(sBACSfetchOn, InStr(sBACSfetchOn, "/") + 1)
                    ' A year part of at most four characters that starts with "20" is kept.
                    ' Otherwise "20" is put before its first two characters, so "24" becomes
                    ' "2024".
                    If Len(sBACSsettleOn) <= 4 And Left(sBACSsettleOn, 2) = "20" Then
                        sBACSsettleOn = sBACSsettleOn
                    Else
                        sBACSsettleOn = "20" & Left(sBACSsettleOn, 2)
                    End If
                Else
                    ' A two-digit first component is taken as it is: "12/25/2024" gives first
                    ' "12", remainder "25/2024", second "25" and year "2024".
                    sBACSfetchFrom = Left(sBACSfetchOn, 2)
                    sBACSfetchOn = Mid(sBACSfetchOn, 4)
                    If Mid(sBACSfetchOn, 2, 1) = "/" Then
                        sBACScreateOn = "0" & Left(sBACSfetchOn, 1)
                    Else
                        sBACScreateOn = Left(sBACSfetchOn, 2)
                    End If
                    sBACSsettleOn = Mid(sBACSfetchOn, InStr(sBACSfetchOn, "/") + 1)
                    If Len(sBACSsettleOn) <= 4 And Left(sBACSsettleOn, 2) = "20" Then
                        sBACSsettleOn = sBACSsettleOn
                    Else
                        sBACSsettleOn = "20" & Left(sBACSsettleOn, 2)
                    End If
                End If
                ' The string is built as year, first component, second component, for example
                ' "20240307" from "3/7/24" and "20241225" from "12/25/2024".
                dDate_Payment = StringToDate(sBACSsettleOn & sBACSfetchFrom & sBACScreateOn)
            End If

            ' I_Account
            If EmptyString(xDelim(sImportLineBuffer, ",", 7, """", "", "")) Then
                ' An empty field 7 falls back to the receiving account held on oCargo.
                sI_Account = oCargo.I_Account
            Else
                sI_Account = xDelim(sImportLineBuffer, ",", 7, """", "", "")     ' BACS/IBan
            End If

            sREF_Own = xDelim(sImportLineBuffer, ",", 8, """", "", "") ' E-statementtext
            bCreateInvoice = True
            If bCancel Then
                Do Until oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop
                sImportLineBuffer = "ERROR"
                bContinue = False
            End If
        End If

        If bReadNewRecord Then
            If bProfileInUse Then 'XNET - 16.08.2012 - Added If bProfileInUse
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        If bCreateInvoice Then

            'New
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat

            ' The amount is set before Import runs, whereas the semicolon reader sets its amounts
            ' afterwards.
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount

            'Version 1.0.8 - Positive bAmountSetExternally - see different places
            'Updating sImportLineBuffer by using ByRef
            sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

            oFreetext = oInvoice.Freetexts.Add("")
            'Specific for this fileformat
            oFreetext.Text = xDelim(sImportLineBuffer, ",", 4, """", "", "")
            ' An empty own reference from field 8 is replaced by a fixed text on the invoice only;
            ' the payment's sREF_Own stays empty.
            If EmptyString(sREF_Own) Then
                oInvoice.REF_Own = "ZENMETRO BACS"
            Else
                oInvoice.REF_Own = sREF_Own
            End If
            bFreetextCreated = True

        End If

        If bContinue Then
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
            Else
                ' The next line, or an empty buffer at end of stream, is what the function
                ' returns.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
        End If


        ' Runs once the invoice is in oInvoices; its result is not checked.
        bReturnValue = AddInvoiceAmountOnPayment()


        ReadBACSforLANDANIX = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Walks ACH records starting at the current line. Type "6" is an entry detail, "7" an addenda
    ''' and "8" batch control. Invoices are built from entries, and the loop stops at the next entry
    ''' once an invoice exists.
    ''' </summary>
    Private Function ReadFirst_Union_ACH() As String

        Dim sTmp As String

        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFreetextCreated As Boolean
        Dim bCreateInvoice As Boolean
        Dim bReadNewRecord As Boolean
        Dim bFirstDelivery As Boolean
        Dim bInvoice As Boolean
        Dim bGETAvtrans As Boolean
        Dim sCustomerNo As String
        Dim sTransactionCode As String
        Dim bReturnValue As Boolean

        sMON_LocalCurrency = "USD"
        sMON_InvoiceCurrency = "USD"
        sMON_TransferCurrency = "USD"
        bInvoice = False
        bFirstDelivery = False

        Do While True

            bCreateInvoice = False
            bReadNewRecord = False
            bFreetextCreated = False

            sTransactionCode = Trim$(Mid$(sImportLineBuffer, 1, 1))

            If sTransactionCode = "6" Then
                ' Leaves this "6" line in the buffer so the caller can start the next payment with
                ' it.
                If bInvoice Then
                    Exit Do
                End If
                ' Codes 22, 23, 32 and 33 keep the amount positive; 27, 28, 37 and 38 negate it.
                ' An unknown code is reported, but parsing goes on with the sign flag left by the
                ' previous entry, which is False on the first.
                Select Case Trim$(Mid$(sImportLineBuffer, 2, 2))
                    Case "22"
                        ' Credit
                        'credit ACH payment always have positive amounts
                        bGETAvtrans = True
                    Case "23"
                        ' Debit
                        'debit ACH payment always have positive amounts
                        bGETAvtrans = True
                    Case "27"
                        ' Credit
                        'credit ACH payment always have positive amounts
                        bGETAvtrans = False
                    Case "28"
                        ' Debit
                        'credit ACH payment always have positive amounts
                        bGETAvtrans = False

                    Case "32"
                        ' Bank
                        'credit ACH payment always have positive amounts
                        bGETAvtrans = True
                    Case "33"
                        ' Bank
                        'credit ACH payment always have positive amounts
                        bGETAvtrans = True
                    Case "37"
                        ' Bank
                        'credit ACH payment always have positive amounts
                        bGETAvtrans = False
                    Case "38"
                        ' Bank
                        'credit ACH payment always have positive amounts
                        bGETAvtrans = False

                    Case Else
                        ' feilmelding om ukjent transaksjonskode
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10045-025", Trim$(Mid$(sImportLineBuffer, 2, 2)), "", "", 0)
                End Select
                eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
                ' Fixed positions are routing number 4-12, account 13-29 with dots removed, amount
                ' 30-39, customer number 40-54, name 55-76, addenda flag 79 and reference 80-94.
                sBANK_BranchNo = Trim$(Mid$(sImportLineBuffer, 4, 9))
                sE_Account = Replace$(Trim$(Mid$(sImportLineBuffer, 13, 17)), ".", "")
                If bGETAvtrans = True Then
                    ' Example: "0000012550" with code 27 gives -12550. Val of a blank field gives
                    ' 0.
                    nMON_InvoiceAmount = Val(Trim$(Mid$(sImportLineBuffer, 30, 10)))
                Else
                    nMON_InvoiceAmount = Val(Trim$(Mid$(sImportLineBuffer, 30, 10))) * -1
                End If
                nMON_TransferredAmount = nMON_InvoiceAmount
                sCustomerNo = Mid$(sImportLineBuffer, 40, 15)  'Customerno in centre
                sE_Name = RTrim$(Mid$(sImportLineBuffer, 55, 22))
                ' With addenda flag "1" the invoice waits for the "7" record and only the next
                ' line is read. Otherwise the invoice is created right after the next line is
                ' read.
                If Mid$(sImportLineBuffer, 79, 1) = "1" Then
                    bFirstDelivery = True
                    bCreateInvoice = True
                    bReadNewRecord = False
                Else
                    bFirstDelivery = False
                    bCreateInvoice = True
                    bReadNewRecord = True
                End If
                'Ref value
                sREF_Own = Mid$(sImportLineBuffer, 80, 15)

            ElseIf sTransactionCode = "7" Then
                'Name of company paying
                If bFirstDelivery = False Then
                    'Error
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10046-025", "", "", "", 0)
                End If
                ' Addenda text is positions 4-83. Positions 88-94 must equal the last seven
                ' characters of the entry's reference, compared without case.
                sTmp = Mid$(sImportLineBuffer, 4, 80)
                If Right(sREF_Own, 7) <> Mid$(sImportLineBuffer, 88, 7) Then
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10047-025", Mid$(sImportLineBuffer, 88, 7), Right(sREF_Own, 7), "", 0)
                End If
                'Do not process text from CheckDetail
                sExtraD1 = sTmp
                bCreateInvoice = False
                ' Makes the loop create the invoice for the preceding entry, using its amount,
                ' customer number and reference.
                bReadNewRecord = True

            ElseIf sTransactionCode = "8" Then
                'Name of company paying, extract invoiceinfo, handled when entire record is read
                bReadNewRecord = False
                ' Leaves the batch control line in the buffer for the caller without reading
                ' further.
                bCreateInvoice = False
                Exit Do
            Else
                ' feilmelding om ukjent record
                ' transaksjonkode
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-025", "", "", "", 0)
                Exit Do
            End If

            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bFreetextCreated Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' The next line is read before the invoice is created, so the invoice uses the values
            ' parsed from the previous line while the buffer already holds the following one.
            If bCreateInvoice Or bReadNewRecord Then
                sImportLineBuffer = ReadRecords.ReadFirst_Union_ACHRecord(oFile)
            End If
            If bReadNewRecord Then
                'New
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.CustomerNo = sCustomerNo
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oFreetext = oInvoice.Freetexts.Add("")
                ' sText_E_Statement is not set in this function; the freetext takes whatever value
                ' the payment already holds.
                oFreetext.Text = sText_E_Statement
                bInvoice = True
            End If

        Loop

        bReturnValue = AddInvoiceAmountOnPayment()

        ' Val gives a Double and "02" converts to 2 for the comparison. So status 2 calls both
        ' helpers, 3 or more calls only the account-amount one, and 0 or 1 calls neither.
        If Val(sStatusCode) = "02" Then
            bReturnValue = AddTransferedAmountOnInvoice()
        End If
        If Val(sStatusCode) > 1 Then
            bReturnValue = AddAccountAmountOnInvoice()
        End If

        ' Returns the line that ended the loop.
        ReadFirst_Union_ACH = sImportLineBuffer

    End Function

End Class
