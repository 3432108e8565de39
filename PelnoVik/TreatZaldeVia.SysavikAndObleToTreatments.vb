' Rewrites payment data in place for several customer-specific flows. Each public function walks
' every BabelFile, batch and payment in the given collection, and the invoices where needed. Along
' the way it sets currencies, pay types and pay codes, moves references between InvoiceNo,
' Unique_Id and REF_Own, or normalises accounts, SWIFT codes and bank address lines. Two routines
' look through the profile's file setups, clients and accounts to find a converted account or a
' SWIFT address, and none of the functions calls another. All except TreatObleTo rethrow any error
' as PaymentException and otherwise return True, while TreatObleTo splits batches by reference
' length, builds a report array and returns False on error.
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Marks payments for the later matching step from their invoice numbers. Any invoice number of
    ''' exactly eight characters that IsNumeric accepts sets the payment to Matched and the invoice
    ''' to matched on invoice number, with Dim1 "U". For example, "12345678" matches, while
    ''' "1234567" or "1234567A" do not. The payment status is never reset by a later non-matching
    ''' invoice. SpecialMark is set on every payment that has at least one invoice, and
    ''' MATCH_HowMatched is set on every payment, even one with no invoices.
    ''' </summary>
    Public Function Treat_Dranonex_IncomingUnit4Only(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim sKID As String

        Dim iFormat_ID As Integer
        Dim bKIDdfacturaNo As Boolean
        Dim bUnit4 As Boolean

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        bKIDdfacturaNo = False
                        bUnit4 = False
                        For Each oInvoice In oPayment.Invoices
                            sKID = oInvoice.InvoiceNo

                            If Len(sKID) = 8 And IsNumeric(sKID) Then
                                oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched  ' 3
                                oInvoice.MATCH_Matched = True
                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoiceNo
                                oPayment.SpecialMark = True
                                oInvoice.Dim1 = "U"
                            Else
                                oPayment.SpecialMark = True
                            End If
                            bUnit4 = True
                        Next oInvoice
                        oPayment.MATCH_HowMatched = "Unit4"
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            ' The exception is rewrapped as PaymentException. When a file was being processed, the
            ' current payment and that file's input name are attached so the caller can locate the
            ' failing record. The other routines except TreatObleTo handle errors the same way.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Treat_Dranonex_IncomingUnit4Only = True

    End Function ' Dranonex
    ''' <summary>
    ''' Every payment is forced to NOK in both currencies with PayType "D", whatever the file said.
    ''' </summary>
    Public Function Treat_Sysavik_NO(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Sysavik
        ' Norway
        ' NOK
        ' If *, then remove * and assign rest of string to Unique_Id


        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.MON_InvoiceCurrency = "NOK"
                        oPayment.MON_TransferCurrency = "NOK"
                        oPayment.PayType = "D"

                        For Each oInvoice In oPayment.Invoices
                            ' An invoice number starting with "*" is treated as a reference.
                            ' Everything after the star moves to Unique_Id, InvoiceNo is emptied
                            ' and the payment gets PayCode "301", so "*12345" gives Unique_Id
                            ' "12345". One starred invoice is enough to set the code for the whole
                            ' payment.
                            If Left(oInvoice.InvoiceNo, 1) = "*" Then
                                oInvoice.Unique_Id = Mid$(oInvoice.InvoiceNo, 2)
                                oInvoice.InvoiceNo = ""
                                oPayment.PayCode = "301"
                            End If
                        Next oInvoice

                        ' A 16-character E_Account is cut to 11 characters by keeping the first 4
                        ' and positions 10 to 16, dropping positions 5 to 9. For example,
                        ' "ABCD12345EFGHIJK" becomes "ABCDEFGHIJK". Any other length is left as it
                        ' is.
                        If Len(oPayment.E_Account) = 16 Then
                            oPayment.E_Account = Left$(oPayment.E_Account, 4) & Mid$(oPayment.E_Account, 10, 7)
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

        Treat_Sysavik_NO = True

    End Function
    ''' <summary>
    ''' Same shape as Treat_Sysavik_NO, but fixed to DKK, using PayCode "371", and removing slashes
    ''' from the starred reference.
    ''' </summary>
    Public Function Treat_Sysavik_DK(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Sysavik
        ' Denmark 
        ' DKK
        ' If *, then assign rest (without /) to Unique_Id
        ' If 8 pos account and 15 pos Unique_Id, then add 71 in front

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.MON_InvoiceCurrency = "DKK"
                        oPayment.MON_TransferCurrency = "DKK"
                        oPayment.PayType = "D"

                        For Each oInvoice In oPayment.Invoices
                            If Left(oInvoice.InvoiceNo, 1) = "*" Then
                                ' For example, "*1234/5678" gives Unique_Id "12345678".
                                oInvoice.Unique_Id = Replace(Mid$(oInvoice.InvoiceNo, 2), "/", "")
                                oInvoice.InvoiceNo = ""
                                oPayment.PayCode = "371"
                            End If
                        Next oInvoice

                        ' Runs after the star loop, so Unique_Id values just built from starred
                        ' invoice numbers are already in place. Only the first invoice's Unique_Id
                        ' length is tested (the collection is indexed from 1), yet when it is 15
                        ' characters every invoice gets "71" in front, turning a 15-character
                        ' reference into 17 characters. The Count check keeps the index from
                        ' failing on a payment without invoices.
                        If Len(oPayment.E_Account) = 8 Then
                            If oPayment.Invoices.Count > 0 Then
                                If Len(oPayment.Invoices(1).Unique_Id) = 15 Then
                                    For Each oInvoice In oPayment.Invoices
                                        oInvoice.Unique_Id = "71" & oInvoice.Unique_Id
                                        oInvoice.InvoiceNo = ""
                                    Next
                                    oPayment.PayCode = "371"
                                End If
                            End If
                        End If

                    Next 'payment
                Next 'batch
            Next 'BabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Treat_Sysavik_DK = True

    End Function
    ''' <summary>
    ''' Every payment becomes PayType "D". Its I_Account is replaced by the converted account
    ''' configured under the given file setup, and each invoice's REF_Own takes the payment's
    ''' REF_EndToEnd.
    ''' </summary>
    Public Function Treat_Sysavik_Return(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        ' Sysavik
        ' filter out account from ES-account
        ' assign REF_Own = REF_EndToEnd from Den norske Bank-file to Invoice.Ref_Own

        Dim sOldAccount As String = ""
        ' sOldAccount and sNewAccount carry the last successful lookup across payments. A payment
        ' whose I_Account equals the last matched raw account reuses the converted value without
        ' scanning the setup again.
        Dim sNewAccount As String = ""

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' new code 22.jun.2018; set all payments to paytype = "D" to create Orders in AutoPay
                        oPayment.PayType = "D"

                        ' filter out account from ES-account
                        If oPayment.I_Account <> sOldAccount Then
                            ' Starts from the raw account, so a payment with no configured match
                            ' keeps its own account. In that case sOldAccount is not updated, and
                            ' the next payment with the same account searches again.
                            sNewAccount = oPayment.I_Account
                            oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)
                            For Each oClient In oFilesetup.Clients
                                For Each oaccount In oClient.Accounts
                                    If sNewAccount = oaccount.Account Then
                                        sOldAccount = oPayment.I_Account
                                        sNewAccount = Trim$(oaccount.ConvertedAccount)
                                        ' Exit For leaves only the accounts loop of the current
                                        ' client. The clients loop goes on, now comparing later
                                        ' accounts against the converted value.
                                        Exit For
                                    End If
                                Next oaccount
                            Next oClient
                        End If
                        ' Assigned on every payment, so a conversion cached from an earlier
                        ' payment is applied when the raw accounts are equal.
                        oPayment.I_Account = sNewAccount

                        For Each oInvoice In oPayment.Invoices
                            oInvoice.REF_Own = oPayment.REF_EndToEnd
                        Next

                        ' A message box is shown for each payment carrying more than one invoice.
                        ' It only informs, and processing continues with the next payment once it
                        ' is closed.
                        If oPayment.Invoices.Count > 1 Then
                            MsgBox("Mer enn en faktura pr betaling")
                        End If

                    Next 'payment
                Next 'batch
            Next 'BabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Treat_Sysavik_Return = True

    End Function
    ''' <summary>
    ''' Adjusts charges and codes for each payment. Payments accepted by IsEU_EEAPayment get
    ''' domestic charges instead of abroad, and two country and currency rules below may set
    ''' PayCode.
    ''' </summary>
    Public Function Treat_DorrorelISO20022(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' switch to ChargeMeDomestic for EU/EEA-payments
        ' Also assign 281 if payments to US beneficiaries.
        Dim sADSSwift As String = ""
        Dim bADSFound As Boolean = False


        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If IsEU_EEAPayment(oPayment, "", False) Then
                            oPayment.MON_ChargeMeAbroad = False
                            oPayment.MON_ChargeMeDomestic = True
                        End If

                        ' 09.05.2018 - Miderel - Singapore
                        If oPayment.BANK_CountryCode = "SG" And oPayment.MON_InvoiceCurrency = "SGD" And oPayment.MON_TransferCurrency = "SGD" Then
                            ' Applies only when the bank is in Singapore and both currencies are
                            ' SGD. The US rule below cannot overwrite this PayCode because it
                            ' needs country "US".
                            oPayment.PurposeCode = "SUPP"
                            oPayment.PayCode = "D"
                        End If

                        ' Reset for each payment, so a SWIFT address found for an earlier payment
                        ' cannot set PayCode on this one.
                        bADSFound = False
                        sADSSwift = ""
                        ' US-payments; add 281 if we can find bank with "DNBAUS"
                        If oPayment.BANK_CountryCode = "US" And oPayment.MON_TransferCurrency = "USD" Then
                            ' Searches every file setup in this file's profile for an account
                            ' equal to the payment's I_Account and takes its trimmed SWIFTAddress.
                            ' The flag checks stop all three loops at the first match. If nothing
                            ' matches, sADSSwift stays empty and PayCode is left unchanged.
                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                For Each oClient In oFilesetup.Clients
                                    For Each oaccount In oClient.Accounts
                                        If oPayment.I_Account = oaccount.Account Then
                                            sADSSwift = Trim$(oaccount.SWIFTAddress)
                                            bADSFound = True
                                            Exit For
                                        End If
                                    Next oaccount
                                    If bADSFound Then
                                        Exit For
                                    End If
                                Next oClient
                                If bADSFound Then
                                    Exit For
                                End If
                            Next
                            ' Only the first six characters are compared, so both 8- and
                            ' 11-character addresses with that prefix set PayCode "281".
                            If Left$(sADSSwift, 6) = "DNBAUS" Then
                                oPayment.PayCode = "281"
                            End If
                        End If

                    Next 'payment
                Next 'batch
            Next 'BabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Treat_DorrorelISO20022 = True

    End Function
    ''' <summary>
    ''' Normalises each payment's bank SWIFT code to upper case and a length of 8 or 11 characters;
    ''' an empty code stays empty.
    ''' </summary>
    Public Function TreatSG_Outgoing(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' make sure we have a valid swiftcode
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.BANK_SWIFTCode = oPayment.BANK_SWIFTCode.ToUpper
                        If oPayment.BANK_SWIFTCode.Length > 0 Then
                            ' Lengths 8 and 11 pass unchanged. Codes shorter than 8 are padded
                            ' with "X" to 8, so "ABCDEF" becomes "ABCDEFXX". Codes of 9 or 10
                            ' characters are cut to 8, so "ABCDEFGH12" becomes "ABCDEFGH".
                            ' Anything longer than 11 is cut to 11.
                            If Not oPayment.BANK_SWIFTCode.Length = 8 And Not oPayment.BANK_SWIFTCode.Length = 11 Then
                                If oPayment.BANK_SWIFTCode.Length < 8 Then
                                    oPayment.BANK_SWIFTCode = Left(oPayment.BANK_SWIFTCode & "XXXXXXXXXX", 8)
                                ElseIf oPayment.BANK_SWIFTCode.Length < 11 Then
                                    oPayment.BANK_SWIFTCode = Left(oPayment.BANK_SWIFTCode, 8)
                                ElseIf oPayment.BANK_SWIFTCode.Length > 11 Then
                                    oPayment.BANK_SWIFTCode = Left(oPayment.BANK_SWIFTCode, 11)
                                End If
                            End If
                        End If
                    Next 'payment
                Next 'batch
            Next 'BabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        TreatSG_Outgoing = True

    End Function
    ''' <summary>
    ''' Splits each OCR batch between two client numbers by reference length and records the split
    ''' totals in a report array. Unlike the other routines, an exception makes it return False
    ''' instead of being rethrown.
    ''' </summary>
    Public Function TreatObleTo(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sFilenameOut As String) As Boolean

        ' Each column of aReport is one report line, and the first index selects the field within
        ' it: 0 label, 1 text or value, 2 client, 3 bank reference, 4 amount. Lines are columns
        ' because ReDim Preserve can only grow the last dimension.
        Dim aReport(,) As Object
        Dim lCounter As Long
        Dim nAmount_713 As Double
        Dim nAmount_20 As Double

        Dim oReport As valdeNia.Report
        Dim oBabelReport As BabelReport

        Dim sFilename As String

        Try

            nAmount_713 = 0
            nAmount_20 = 0

            lCounter = 0
            ReDim aReport(5, 0)
            aReport(0, lCounter) = "Splittede OCR bunter"
            aReport(1, lCounter) = "&M"

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' Totals restart for each batch, so the split lines show only their own batch.
                    nAmount_20 = 0
                    nAmount_713 = 0
                    ' The first increment leaves an empty column that separates batches, and the
                    ' second holds the date line.
                    lCounter = lCounter + 1
                    ReDim Preserve aReport(5, lCounter)
                    lCounter = lCounter + 1
                    ReDim Preserve aReport(5, lCounter)

                    aReport(0, lCounter) = "&BDato:"
                    aReport(1, lCounter) = oBatch.DATE_Production
                    aReport(3, lCounter) = ""
                    aReport(4, lCounter) = ""

                    lCounter = lCounter + 1
                    ReDim Preserve aReport(5, lCounter)
                    aReport(0, lCounter) = "&BOpprinnelig bunt:"
                    aReport(1, lCounter) = ""
                    aReport(3, lCounter) = ""
                    ' Amounts are stored in hundredths, so 123456 is shown as "1,234.56", using
                    ' the current culture's separators.
                    aReport(4, lCounter) = "&B&R" & Format(oBatch.MON_TransferredAmount / 100, "##,##0.00")

                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' A Unique_Id of 20 characters after trimming marks the payment
                            ' "KID_20", and any other length marks it "KID713". The test runs per
                            ' invoice, so with mixed invoices the last one decides VB_ClientNo.
                            ' Each invoice also adds the payment's whole transferred amount, so a
                            ' payment of 500 with two 20-character invoices adds 1000 to
                            ' nAmount_20.
                            If Len(Trim(oInvoice.Unique_Id)) = 20 Then
                                ' 20-pos
                                oPayment.VB_ClientNo = "KID_20"
                                nAmount_20 = nAmount_20 + oPayment.MON_TransferredAmount
                            Else
                                oPayment.VB_ClientNo = "KID713"
                                nAmount_713 = nAmount_713 + oPayment.MON_TransferredAmount
                            End If
                        Next oInvoice
                        ' Every payment is given the same fixed account, whatever it had before.
                        oPayment.I_Account = "15033393897"
                    Next oPayment

                    ' Two split lines follow per batch, each with the batch's bank reference,
                    ' below the original batch amount.
                    lCounter = lCounter + 1
                    ReDim Preserve aReport(5, lCounter)
                    aReport(0, lCounter) = ""
                    aReport(1, lCounter) = "Visma bunt:"
                    aReport(2, lCounter) = "       -" ' Client
                    aReport(3, lCounter) = oBatch.REF_Bank
                    aReport(4, lCounter) = "&R" & Format(nAmount_20 / 100, "##,##0.00") ' Payment.Amount

                    lCounter = lCounter + 1
                    ReDim Preserve aReport(5, lCounter)
                    aReport(0, lCounter) = ""
                    aReport(1, lCounter) = "SAP bunt:"
                    aReport(2, lCounter) = "       -" ' Client
                    aReport(3, lCounter) = oBatch.REF_Bank
                    aReport(4, lCounter) = "&R" & Format(nAmount_713 / 100, "##,##0.00")

                Next oBatch
            Next oBabelFile

            oReport = Nothing
            oBabelReport = Nothing


            TreatObleTo = True

        Catch ex As Exception
            ' Any failure, including one while building the report, gives False with no exception
            ' details for the caller.
            TreatObleTo = False
        End Try

    End Function

    ''' <summary>
    ''' When BANK_Name starts with "//", that value is discarded and the address lines move up one
    ''' place. For example, Name "//x", Adr1 "Bank", Adr2 "Street", Adr3 "City" gives Name "Bank",
    ''' Adr1 "Street", Adr2 "City" and an empty Adr3.
    ''' </summary>
    Public Function TreatEllanex(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' For Ellanex we get fileds in PayType = D which contains information presented as
        ' 59A with the "//". This must moved to BANK_Name;

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Mid$(oPayment.BANK_Name, 1, 2) = "//" Then
                            ' Only US and DE are handled, so other countries keep their "//" name.
                            ' US payments shift only when vb_Utils.EmptyString reports a non-empty
                            ' SWIFT code, while DE payments always shift. Both clear the branch
                            ' number and set the branch type to FedWire.
                            Select Case oPayment.BANK_CountryCode
                                Case "US"
                                    If Not vb_Utils.EmptyString(oPayment.BANK_SWIFTCode) Then
                                        oPayment.BANK_Name = oPayment.BANK_Adr1
                                        oPayment.BANK_Adr1 = oPayment.BANK_Adr2
                                        oPayment.BANK_Adr2 = oPayment.BANK_Adr3
                                        oPayment.BANK_Adr3 = ""
                                        oPayment.BANK_BranchNo = "" ' Scop can be used locally. Do not use for branchno, use the scope for add
                                        oPayment.BANK_BranchType = BabelFiles.BankBranchType.FedWire
                                    End If
                                Case "DE"
                                    oPayment.BANK_Name = oPayment.BANK_Adr1
                                    oPayment.BANK_Adr1 = oPayment.BANK_Adr2
                                    oPayment.BANK_Adr2 = oPayment.BANK_Adr3
                                    oPayment.BANK_Adr3 = ""
                                    oPayment.BANK_BranchNo = "" ' Scop can be used locally. Do not use for branchno, use the scope for add
                                    oPayment.BANK_BranchType = BabelFiles.BankBranchType.FedWire
                            End Select
                        End If
                    Next 'payment
                Next 'batch
            Next 'BabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        TreatEllanex = True

    End Function
    ''' <summary>
    ''' The two steps together work like this. With StatusCode "00", an invoice currency "NKR"
    ''' becomes "NOK" in both currencies. With any other status, a payment whose invoice currency is
    ''' "NOK", or becomes it in the first step, ends with "NKR" in both.
    ''' </summary>
    Public Function Treat_MideroISO20022(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' If NKR then switch to NOK
        ' Not when return from GOP-file

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only the invoice currency is tested, but both currencies are
                        ' overwritten, even a differing transfer currency.
                        If oPayment.MON_InvoiceCurrency = "NKR" Then
                            oPayment.MON_InvoiceCurrency = "NOK"
                            oPayment.MON_TransferCurrency = "NOK"
                        End If

                        ' not for Returns
                        If oPayment.StatusCode <> "00" Then
                            ' For example, StatusCode "01" with invoice currency "NKR" first
                            ' becomes "NOK", then returns to "NKR". An invoice currency of "NOK"
                            ' straight from the file also becomes "NKR".
                            If oPayment.MON_InvoiceCurrency = "NOK" Then
                                oPayment.MON_InvoiceCurrency = "NKR"
                                oPayment.MON_TransferCurrency = "NKR"
                            End If
                        End If
                    Next 'payment
                Next 'batch
            Next 'BabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Treat_MideroISO20022 = True

    End Function

End Module
