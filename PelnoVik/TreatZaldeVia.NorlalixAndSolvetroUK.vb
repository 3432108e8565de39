' Rewrites parsed payment data in place, walking each BabelFile, its batches, their payments and,
' where needed, their invoices, for several customer-specific cases before export. One routine
' converts foreign-currency amounts to NOK using rates from the profile. One looks up OCR payments
' in an ERP database by invoice identifier, moves matched payments to a new client and account,
' and builds a six-column summary array of batch totals. Two set the debit BIC and country and
' derive UK sort code and account from GB IBANs, and one stamps return payments with fixed codes.
' The loop variables oBabelFile, oBatch and oPayment are not declared in these functions, so they
' are module-level, and each Catch reports whatever file and payment the loop last reached.
Option Strict Off
Option Explicit On
Imports System.IO
Imports valdeNia
Imports Scripting

Partial Module TreatZaldeVia

#Region "Lanvano Travel"

    ''' <summary>
    ''' Converts SEK, DKK, EUR and ISK amounts to NOK in every batch with StatusCode above zero,
    ''' then relabels those payments as NOK. Other currencies and batches with StatusCode 0 or below
    ''' are left untouched. Returns True only if no exception occurs; any failure is rethrown as a
    ''' PaymentException.
    ''' </summary>
    Public Function TreatLanvanoTravel(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFormat_ID As Integer) As Boolean
        Dim nDKK_NOK As Double
        Dim nSEK_NOK As Double
        Dim nEUR_NOK As Double
        Dim nISK_NOK As Double

        Try

            'The exchange rates are stored in the profile
            nSEK_NOK = CDbl(ConvertToAmount(oBabelFiles.VB_Profile.Custom1Value, "", ",.", True, False)) / 100
            ' The SEK, DKK and EUR custom values are divided by 100, so the profile holds the
            ' price of 100 units (for example 85 gives 0.85 NOK per SEK). The ISK value on the
            ' next line is not divided and is read as a rate per single unit.
            nDKK_NOK = CDbl(ConvertToAmount(oBabelFiles.VB_Profile.Custom2Value, "", ",.", True, False)) / 100
            nEUR_NOK = CDbl(ConvertToAmount(oBabelFiles.VB_Profile.Custom3Value, "", ",.", True, False)) / 100
            nISK_NOK = CDbl(ConvertToAmount(oBabelFiles.VB_Profile.Custom4Value, "", ",.", True, False))

            'Default rates if nothing is stated in the profile
            If nSEK_NOK = 0 Then nSEK_NOK = 0.85
            ' A missing or unparsable profile value gives 0, and zero falls back to a fixed rate;
            ' a rate can therefore never be set to exactly zero through the profile.
            If nDKK_NOK = 0 Then nDKK_NOK = 1.1
            If nEUR_NOK = 0 Then nEUR_NOK = 8
            If nISK_NOK = 0 Then nISK_NOK = 0.073

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    If oBatch.StatusCode > 0 Then
                        For Each oPayment In oBatch.Payments
                            ' The four currency checks are separate Ifs, but only one can match
                            ' because the currency is not changed until after all of them. Payment
                            ' and invoice amounts are each rounded to whole minor units
                            ' independently, so their sums can drift apart. Example: a SEK payment
                            ' of 10000 at 0.85 becomes Round(8500.0) = 8500.
                            If oPayment.MON_InvoiceCurrency = "SEK" Then
                                oPayment.MON_InvoiceAmount = System.Math.Round(oPayment.MON_InvoiceAmount * nSEK_NOK, 0)
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.MON_InvoiceAmount = System.Math.Round(oInvoice.MON_InvoiceAmount * nSEK_NOK, 0)
                                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                                Next oInvoice
                            End If
                            If oPayment.MON_InvoiceCurrency = "DKK" Then
                                oPayment.MON_InvoiceAmount = System.Math.Round(oPayment.MON_InvoiceAmount * nDKK_NOK, 0)
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.MON_InvoiceAmount = System.Math.Round(oInvoice.MON_InvoiceAmount * nDKK_NOK, 0)
                                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                                Next oInvoice
                            End If
                            If oPayment.MON_InvoiceCurrency = "EUR" Then
                                oPayment.MON_InvoiceAmount = System.Math.Round(oPayment.MON_InvoiceAmount * nEUR_NOK, 0)
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.MON_InvoiceAmount = System.Math.Round(oInvoice.MON_InvoiceAmount * nEUR_NOK, 0)
                                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                                Next oInvoice
                            End If
                            If oPayment.MON_InvoiceCurrency = "ISK" Then
                                oPayment.MON_InvoiceAmount = System.Math.Round(oPayment.MON_InvoiceAmount * nISK_NOK, 0)
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.MON_InvoiceAmount = System.Math.Round(oInvoice.MON_InvoiceAmount * nISK_NOK, 0)
                                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                                Next oInvoice
                            End If
                            ' Must run after the conversion blocks and before the currency is
                            ' overwritten; otherwise converted payments would no longer be
                            ' recognised here. The exchange rate is cleared because the amounts
                            ' are already in NOK.
                            If oPayment.MON_InvoiceCurrency = "SEK" Or oPayment.MON_InvoiceCurrency = "DKK" Or oPayment.MON_InvoiceCurrency = "ISK" Or oPayment.MON_InvoiceCurrency = "EUR" Then
                                oPayment.MON_AccountAmount = oPayment.MON_InvoiceAmount
                                oPayment.MON_InvoiceCurrency = "NOK"
                                oPayment.MON_TransferCurrency = "NOK"
                                oPayment.MON_LocalExchRate = 0
                            End If
                        Next oPayment
                    End If
                Next oBatch
            Next
        Catch ex As Exception

            ' oBabelFile is module-level, so it may still refer to a file from an earlier call
            ' when the failure happens before the loop starts.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        'LanvanoTravel
        TreatLanvanoTravel = True

    End Function

#End Region

#Region "NORLALIX"
    ''' <summary>
    ''' Finds the ERP query whose type is SPLITTEKID and runs it for each payment in qualifying OCR
    ''' batches. The first returned row sets the payment's client number and debit account. Each
    ''' batch's total is then split into a matched part and a rest in a report array. With no such
    ''' query configured nothing is changed. Both normal paths return True.
    ''' </summary>
    Public Function TreatNORLALIX_SplitBasedOnKID(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer, ByVal oProfile As Profile, Optional ByVal sSpecial As String = "") As Boolean
        Dim oDAL As valdeNia.DAL = Nothing
        Dim bExportOut As Boolean = True
        Dim sSQL As String
        Dim sClientNo As String
        Dim sInv As String
        Dim sAccount As String
        Dim lCounter As Long
        Dim iPos As Integer
        Dim sPath As String
        Dim aERPArray(,,) As String
        Dim lUBound As Long
        Dim sType As String
        Dim sMessage As String
        Dim aArray(,) As Object
        Dim nBunt_totalsum, nFJKSum, nTotalSum As Double
        Dim bReportExport As Boolean
        Dim oBabelReport As valdeNia.BabelReport
        Dim oNewReport As valdeNia.Report
        Dim sFilenameReport As String
        Dim bExportRestBR As Boolean = False
        Dim lCompany_ID As Long = 1

        Try

            ' The third dimension of the ERP info array indexes the configured queries. Element
            ' (0,4,n) holds the query type and (0,0,n) the SQL text; when several rows are
            ' SPLITTEKID, the last one wins.
            aERPArray = GetERPDBInfo(1, 5)
            lUBound = UBound(aERPArray, 3)

            For lCounter = 0 To lUBound
                sType = UCase(aERPArray(0, 4, lCounter))
                Select Case sType
                    Case "SPLITTEKID"
                        sPath = Trim(aERPArray(0, 0, lCounter))
                End Select
            Next lCounter

            If Not EmptyString(sPath) Then
                'Set the values (client) for the DAL-object
                oDAL = New DAL
                oDAL.TypeOfMatching = DAL.MatchingType.Automatic
                oDAL.TypeOfDB = DAL.DatabaseType.ERPDB
                oDAL.CreateArrayForReturnvalues(aERPArray)

                oDAL.Company_ID = CInt(lCompany_ID)

                oDAL.DBProfile_ID = 1

                If Not oDAL.ConnectToDB() Then
                    Throw New Exception(oDAL.ErrorMessage)
                End If

                lCounter = 0
                ' aArray has six columns (0 to 5) per row and grows one row at a time via ReDim
                ' Preserve, which can only extend the last dimension. Row 0 carries the heading,
                ' and markers such as &M, &B, &R, &G and &S stay inside the text for whatever
                ' consumes the array.
                ReDim aArray(5, 0)
                aArray(0, lCounter) = "OCR bunter"
                aArray(1, lCounter) = "&M"


                For Each oBabelFile In oBabelFiles
                    ' The parameter sSpecial is overwritten from each file. After the loop it
                    ' holds the last file's value, which later chooses the wording of the final
                    ' total row.
                    sSpecial = oBabelFile.Special
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then
                            If IsOCR(oBatch.Payments.Item(1).PayCode) Then
                                ' Only the first payment's PayCode decides whether the batch is
                                ' OCR. For NORLALIX, that first payment must also carry the one
                                ' fixed debit account; SPLITKID and MIDERO ENERGI batches qualify
                                ' on the file setting alone.
                                If (oBabelFile.Special = "NORLALIX" And oBatch.Payments.Item(1).I_Account = "52010661641") Or oBabelFile.Special = "SPLITKID" Or oBabelFile.Special = "MIDERO ENERGI" Then

                                    bExportRestBR = True

                                    ' Two increments leave an empty row between batches before the
                                    ' header row. Each qualifying batch adds four rows: blank,
                                    ' original batch, rest and transferred part.
                                    lCounter = lCounter + 1
                                    ReDim Preserve aArray(5, lCounter)
                                    lCounter = lCounter + 1
                                    ReDim Preserve aArray(5, lCounter)
                                    aArray(0, lCounter) = "&BOpprinnelig bunt:"
                                    aArray(1, lCounter) = ""
                                    aArray(3, lCounter) = "&B" & oBatch.REF_Bank
                                    aArray(4, lCounter) = "&B&R" & Format(oBatch.MON_TransferredAmount / 100, "##,##0.00")
                                    ' nBunt_totalsum accumulates whole batch amounts in minor
                                    ' units, while nFJKSum restarts per batch and counts only
                                    ' matched payments.
                                    nBunt_totalsum = nBunt_totalsum + oBatch.MON_TransferredAmount
                                    nFJKSum = 0
                                    For Each oPayment In oBatch.Payments
                                        ' MIDERO ENERGI skips the lookup, so nFJKSum stays 0. Its
                                        ' "rest" row then equals the whole batch and its fiber row
                                        ' is 0.00.
                                        If sSpecial <> "MIDERO ENERGI" Then
                                            ' The placeholder BB_InvoiceIdentifier in the
                                            ' configured SQL is replaced by the first invoice's
                                            ' Unique_Id. Single quotes are doubled so the value
                                            ' stays inside an SQL string literal (O'Neil becomes
                                            ' O''Neil). Every payment must therefore have at least
                                            ' one invoice.
                                            sSQL = Replace(sPath, "BB_InvoiceIdentifier", Replace(oPayment.Invoices(1).Unique_Id, "'", "''"))
                                            oDAL.SQL = sSQL
                                            ' A failed query aborts the whole run. A query that
                                            ' succeeds but returns no rows leaves the payment
                                            ' unchanged, and its amount stays in the batch's rest.
                                            If oDAL.Reader_ReadERPRecord() Then
                                                If oDAL.Reader_HasRows Then
                                                    ' Only the first returned row is used; Exit Do
                                                    ' leaves after it. The matched payment's amount is
                                                    ' added both to this batch's split sum and to the
                                                    ' grand total.
                                                    Do While oDAL.Reader_ReadRecord()
                                                        sClientNo = oDAL.ClientNo
                                                        oPayment.VB_ClientNo = sClientNo
                                                        sAccount = oDAL.String1
                                                        oPayment.I_Account = sAccount
                                                        nFJKSum = nFJKSum + oPayment.MON_TransferredAmount
                                                        nTotalSum = nTotalSum + oPayment.MON_TransferredAmount
                                                        Exit Do
                                                    Loop
                                                Else
                                                    sSQL = sSQL
                                                End If
                                            Else
                                                Throw New Exception(LRSCommon(45002) & oDAL.ErrorMessage)
                                            End If
                                        End If
                                    Next

                                    lCounter = lCounter + 1
                                    ReDim Preserve aArray(5, lCounter)
                                    aArray(0, lCounter) = ""
                                    If oBabelFile.Special = "MIDERO ENERGI" Then
                                        aArray(1, lCounter) = "Rest Midero Nett bunt:"
                                    Else
                                        aArray(1, lCounter) = "Rest NORLALIX bunt:"
                                    End If
                                    aArray(2, lCounter) = "       -"
                                    aArray(3, lCounter) = oBatch.REF_Bank
                                    ' Rest equals the batch amount minus the matched amount, both
                                    ' scaled from minor units. Example: batch 150000 with 40000
                                    ' matched shows 1,100.00 here and 400.00 on the next row.
                                    aArray(4, lCounter) = "&R" & Format((oBatch.MON_TransferredAmount / 100) - (nFJKSum / 100), "##,##0.00")

                                    lCounter = lCounter + 1
                                    ReDim Preserve aArray(5, lCounter)
                                    aArray(0, lCounter) = ""
                                    If oBabelFile.Special = "MIDERO ENERGI" Then
                                        aArray(1, lCounter) = "&GRest Midero Fiber bunt:"
                                    Else
                                        aArray(1, lCounter) = "&GOverført Torsatia"
                                    End If
                                    aArray(2, lCounter) = "       -"
                                    aArray(3, lCounter) = "&G" & oBatch.REF_Bank
                                    aArray(4, lCounter) = "&G&R" & Format(nFJKSum / 100, "##,##0.00")

                                End If
                            End If
                        End If
                    Next oBatch

                Next oBabelFile
                ' After all files come a blank row, the total of all qualifying batches, and the
                ' total of all matched payments.
                lCounter = lCounter + 1
                ReDim Preserve aArray(5, lCounter)
                lCounter = lCounter + 1
                ReDim Preserve aArray(5, lCounter)
                aArray(1, lCounter) = "&S"
                aArray(0, lCounter) = "Totalbeløp OCR    " & Format(nBunt_totalsum / 100, "##,##0.00")
                lCounter = lCounter + 1
                ReDim Preserve aArray(5, lCounter)
                aArray(1, lCounter) = "&S"
                If sSpecial = "MIDERO ENERGI" Then
                    aArray(0, lCounter) = "Totalt Midero Fiber " & Format(nTotalSum / 100, "##,##0.00")
                Else
                    aArray(0, lCounter) = "Totalt Torsatia    " & Format(nTotalSum / 100, "##,##0.00")

                End If

                bExportOut = True

                If bExportRestBR Then

                    oNewReport = New valdeNia.Report
                    oBabelReport = New valdeNia.BabelReport

                    oNewReport.ReportNo = "951"
                    oNewReport.Heading = "OCR bunter"
                    oNewReport.Preview = False
                    oNewReport.Printer = False
                    ' Decide if export to file should be done
                    If Not EmptyString(oProfile.Custom1Value) Then
                        sFilenameReport = oProfile.Custom1Value
                        oNewReport.ExportType = "PDF"
                        oNewReport.ExportFilename = ReplaceDateTimeStamp(sFilenameReport, False)
                    End If

                    oNewReport.DetailLevel = 1
                    oNewReport = Nothing
                    oBabelReport = Nothing
                End If

            Else
                TreatNORLALIX_SplitBasedOnKID = True
            End If

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally

            'Kill all the created objects
            If Not oDAL Is Nothing Then
                ' Runs on success and on failure, so the database connection is closed even when
                ' the wrapped exception is rethrown.
                oDAL.Close()
                oDAL = Nothing
            End If

        End Try

        TreatNORLALIX_SplitBasedOnKID = bExportOut

    End Function

    ''' <summary>
    ''' Prepares outgoing UK payments that still have StatusCode 0. It sets the debit side's BIC and
    ''' country, and it checks or derives the sort code and account for GBP payments. Other
    ''' currencies are set to XXX, and name and address fields are trimmed for the output format.
    ''' Returns True unless an exception is wrapped and rethrown.
    ''' </summary>
    Public Function TreatSOLVETRO_UK(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sBIC As String
        Dim sCountryCode As String
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.StatusCode = 0 Then
                            sBIC = ""
                            ' FindAccSWIFTAddr fills sBIC for the debit account. sBIC is cleared
                            ' first so a lookup that finds nothing cannot reuse the previous
                            ' payment's BIC.
                            FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sBIC, True, "", "")
                            ' Characters 5 and 6 of a BIC are the ISO country code, so "ABCDGB2L"
                            ' gives "GB". An empty BIC gives an empty country code.
                            sCountryCode = Mid$(sBIC, 5, 2)
                            oPayment.I_CountryCode = sCountryCode
                            oPayment.BANK_I_SWIFTCode = sBIC
                            oPayment.BANK_I_BranchType = BabelFiles.BankBranchType.SWIFT
                            If oPayment.MON_InvoiceCurrency <> "GBP" Then
                                oPayment.MON_InvoiceCurrency = "XXX"
                            Else
                                If Not IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                    ' A GBP domestic account is kept only with a six-digit sort
                                    ' code and an eight-digit account, and it then gets GB as its
                                    ' country. Any other shape gets a leading hyphen, so it no
                                    ' longer has the eight-digit form.
                                    If Len(oPayment.BANK_BranchNo) = 6 And oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode Then
                                        If Len(oPayment.E_Account) = 8 Then
                                            oPayment.BANK_AccountCountryCode = "GB"
                                            oPayment.BANK_CountryCode = "GB"
                                        Else
                                            oPayment.E_Account = "-" & oPayment.E_Account
                                        End If
                                    Else
                                        oPayment.E_Account = "-" & oPayment.E_Account
                                    End If
                                Else
                                    'UK IBAN - pick sortcode and account from the IBAN
                                    If Left(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP" And IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                        oPayment.BANK_BranchNo = Mid(oPayment.E_Account, 9, 6)
                                        oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                                        oPayment.E_Account = Right(oPayment.E_Account, 8)
                                        oPayment.BANK_AccountCountryCode = "GB"
                                        oPayment.BANK_CountryCode = "GB"
                                    End If
                                End If
                            End If
                            ' "UK" is not an ISO 3166 code, so it is normalised to "GB".
                            If oPayment.E_CountryCode = "UK" Then
                                oPayment.E_CountryCode = "GB"
                            End If
                            oPayment.PayType = "M"
                            oPayment.DnBNORTBIPayType = "ACH"
                            ' The beneficiary name is cut to 18 characters and all address lines
                            ' are emptied, whatever their content.
                            oPayment.E_Name = Left(oPayment.E_Name, 18)
                            oPayment.E_Adr1 = ""
                            oPayment.E_Adr2 = ""
                            oPayment.E_Adr3 = ""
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
        TreatSOLVETRO_UK = True
    End Function

    ' Added 20200220 due to new file format to SOLVETRO
    Public Function TreatNHSTXML_UK(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFilesetup_ID As Integer) As Boolean
        ' Applies the same debit BIC and UK account handling as TreatSOLVETRO_UK to payments with
        ' StatusCode 0. It checks no currency up front and never marks accounts with a hyphen, and
        ' it sets no DnBNORTBIPayType. It also clears each batch's I_Branch before its payments
        ' are handled.
        Dim sBIC As String
        Dim sCountryCode As String

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' I_Branch is cleared for every batch, including batches whose payments are
                    ' all skipped by the StatusCode test.
                    oBatch.I_Branch = ""
                    For Each oPayment In oBatch.Payments
                        If oPayment.StatusCode = 0 Then
                            sBIC = ""
                            FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sBIC, True, "", "")
                            sCountryCode = Mid$(sBIC, 5, 2)
                            oPayment.I_CountryCode = sCountryCode
                            oPayment.BANK_I_SWIFTCode = sBIC
                            oPayment.BANK_I_BranchType = BabelFiles.BankBranchType.SWIFT

                            ' Non-IBAN accounts without a six-digit sort code or an eight-digit
                            ' account are left as they are; only well-formed ones get country GB.
                            If Not IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                If Len(oPayment.BANK_BranchNo) = 6 And oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode Then
                                    If Len(oPayment.E_Account) = 8 Then
                                        oPayment.BANK_AccountCountryCode = "GB"
                                        oPayment.BANK_CountryCode = "GB"
                                    End If
                                End If
                            Else
                                'UK IBAN - pick sortcode and account from the IBAN
                                If Left(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP" And IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                    oPayment.BANK_BranchNo = Mid(oPayment.E_Account, 9, 6)
                                    oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                                    oPayment.E_Account = Right(oPayment.E_Account, 8)
                                    oPayment.BANK_AccountCountryCode = "GB"
                                    oPayment.BANK_CountryCode = "GB"
                                End If
                            End If
                            If oPayment.E_CountryCode = "UK" Then
                                oPayment.E_CountryCode = "GB"
                            End If
                            oPayment.PayType = "M"
                            oPayment.E_Name = Left(oPayment.E_Name, 18)
                            oPayment.E_Adr1 = ""
                            oPayment.E_Adr2 = ""
                            oPayment.E_Adr3 = ""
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
        TreatNHSTXML_UK = True
    End Function

    ''' <summary>
    ''' Marks every payment, whatever its StatusCode, with PayCode 150 and PayType I. There is no
    ''' Try block, so errors propagate unwrapped and without the file name.
    ''' </summary>
    Public Function TreatSOLVETRO_UK_Return(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    oPayment.PayCode = "150"
                    oPayment.PayType = "I"
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatSOLVETRO_UK_Return = True
    End Function


#End Region

End Module
