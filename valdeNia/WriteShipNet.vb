' Exports payments as semicolon-separated text lines, writing one line per invoice. Payments are
' picked by their output format id and, when several output files are in use, also by debit
' account and own reference. The filter is checked at three levels. First it decides whether any
' payment in a BabelFile matches, then whether any payment in a batch matches, and then it picks
' the matching payments within that batch. Each written line combines profile, batch, payment and
' invoice fields. Matching payments are marked as exported, and their branch number is rewritten
' with a type prefix. Lines are appended to the output file, which is closed whether or not the
' export succeeds.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' With Option Compare Text in effect, the account, reference and date comparisons in this module
''' ignore case.
''' </summary>
Module WriteShipNet
    ''' <summary>
    ''' Returns True once every matching invoice has been written, and wraps any failure in a
    ''' PaymentException. bMultiFiles decides whether the I_Account and REF_Own filters apply in
    ''' addition to the format id.
    ''' </summary>
    Public Function WriteShipNetFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        ' Lag ny, M? v?re veldig f?rsiktig rundt start i hver join...
        Dim sLine As String
        ' Scripting runtime objects are used for file output, so the file must be closed
        ' explicitly in the Finally block.
        Dim oFs As Scripting.FileSystemObject
        Dim fOut As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sLastDate As String
        Dim sT As String
        Dim bFileStartWritten As Boolean
        Dim sFreetext As String
        ' Holds the payment's branch number as it was before any prefix, so every invoice line
        ' starts from the same base value.
        Dim sBranchNo As String
        Dim iBabelFileCounter As Integer
        ' bx, ba and bd are the match flags for file level, batch level and payment level. Each
        ' one is reset before its own scan.
        Dim bx As Boolean, ba As Boolean, bd As Boolean

        Try

            bFileStartWritten = False

            oFs = New Scripting.FileSystemObject
            ' The file is opened for appending and created if it is missing, so repeated calls add
            ' lines to earlier output rather than replacing it.
            fOut = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                ' bx must be reset for each BabelFile. Otherwise a match in an earlier file would
                ' cause a later file to be exported without being checked.
                bx = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' This is the matching rule used at all three levels. The format id must
                        ' always match, and when bMultiFiles is True the debit account and own
                        ' reference must match too.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bx = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bx = True
                                    End If
                                End If
                            End If
                        End If

                        If bx = True Then
                            Exit For
                        End If
                    Next oPayment
                    If bx = True Then
                        Exit For
                    End If
                Next oBatch

                ' The batches are walked again here, because the scan above only proved that at
                ' least one payment in the file matches.
                If bx = True Then
                    ' first check if we shall export this oBabelFile;
                    For Each oBatch In oBabelFile.Batches
                        ' Batches with no matching payment are skipped entirely, so nothing in
                        ' them is written or marked as exported.
                        ba = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    ba = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            ba = True
                                        End If
                                    End If
                                End If
                            End If
                            If ba = True Then
                                Exit For
                            End If
                        Next oPayment
                        If ba = False Then
                        Else
                            ' The batch's payments are visited a second time, and bd repeats the
                            ' match test so that only matching payments within a qualifying batch
                            ' are written.
                            For Each oPayment In oBatch.Payments
                                bd = False

                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bd = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bd = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bd = True Then

                                    sBranchNo = oPayment.BANK_BranchNo
                                    ' A payment with no invoices produces no line but is still
                                    ' marked as exported below.
                                    For Each oInvoice In oPayment.Invoices

                                        ' Every line begins with the profile's company number,
                                        ' which is the same for all files in oBabelFiles. The
                                        ' fields follow in a fixed order, and the trailing numbers
                                        ' in the comments count field positions.
                                        sLine = oBabelFiles.VB_Profile.CompanyNo
                                        'TD E-no.
                                        sLine = sLine & ";" & oBatch.I_EnterpriseNo '2
                                        'TD Delsystem
                                        sLine = sLine & ";" & oBatch.I_Branch '3
                                        'Betalingstype
                                        sLine = sLine & ";" & bbGetPayCode(oPayment.PayCode, "ShipNet", oPayment.PayType, False, "", False) '4
                                        'Status
                                        sLine = sLine & ";" & Right(oBatch.StatusCode, 1) '5
                                        'Referanse til avstemming
                                        sLine = sLine & ";" & oBatch.REF_Own '6
                                        'Referanse til linje
                                        sLine = sLine & ";" & oInvoice.REF_Own '7
                                        'Fra-konto 1 (Debetkonto)
                                        sLine = sLine & ";" & oPayment.I_Account
                                        'Til-konto (Kreditkonto)
                                        sLine = sLine & ";" & oPayment.E_Account  '9
                                        ' Empty placeholder fields such as this one keep later
                                        ' columns at their expected positions, so they must not be
                                        ' removed.
                                        sLine = sLine & ";" ' NY 10
                                        ' IB navn og adresse
                                        sLine = sLine & ";" & oPayment.I_Name
                                        sLine = sLine & ";" & oPayment.I_Adr1
                                        sLine = sLine & ";" & oPayment.I_Adr2
                                        sLine = sLine & ";" & oPayment.I_Adr3
                                        sLine = sLine & ";" & oPayment.I_Zip
                                        sLine = sLine & ";" & oPayment.I_City
                                        sLine = sLine & ";" & oPayment.I_CountryCode
                                        'EB navn og adresse
                                        sLine = sLine & ";" & oPayment.E_Name
                                        sLine = sLine & ";" & oPayment.E_Adr1
                                        sLine = sLine & ";" & oPayment.E_Adr2
                                        sLine = sLine & ";" & oPayment.E_Adr3
                                        sLine = sLine & ";" & oPayment.E_Zip
                                        sLine = sLine & ";" & oPayment.E_City
                                        sLine = sLine & ";" & oPayment.E_CountryCode
                                        ' Two empty fields stand in for the beneficiary identifier
                                        ' and country.
                                        sLine = sLine & ";" 'EB Identifier
                                        sLine = sLine & ";" 'EB Country
                                        sLine = sLine & ";" & oPayment.NOTI_NotificationIdent
                                        sLine = sLine & ";" & oPayment.NOTI_NotificationAttention
                                        '29 bank1
                                        sLine = sLine & ";" & oPayment.BANK_Name
                                        sLine = sLine & ";" & oPayment.BANK_Adr1 '30
                                        sLine = sLine & ";" & oPayment.BANK_Adr2
                                        sLine = sLine & ";" & oPayment.BANK_Adr3
                                        ' Two further empty bank fields keep the bank country code
                                        ' at its numbered position.
                                        sLine = sLine & ";" ' NY Bank4
                                        sLine = sLine & ";" ' NY
                                        sLine = sLine & ";" & oPayment.BANK_CountryCode '35
                                        sLine = sLine & ";" & oInvoice.Unique_Id
                                        sLine = sLine & ";" & oPayment.BANK_SWIFTCode '37

                                        ' The saved value is restored before prefixing. Otherwise
                                        ' a payment with several invoices would collect the prefix
                                        ' again on each pass, for example FWFW12345 on the second
                                        ' line.
                                        oPayment.BANK_BranchNo = sBranchNo
                                        ' Only these five branch types get a two-letter prefix,
                                        ' for example Fedwire 12345 becomes FW12345. Other types
                                        ' are written unchanged. The prefixed value stays on the
                                        ' payment object after export.
                                        Select Case oPayment.BANK_BranchType
                                            Case BabelFiles.BankBranchType.Fedwire
                                                oPayment.BANK_BranchNo = "FW" & oPayment.BANK_BranchNo
                                                Exit Select
                                            Case BabelFiles.BankBranchType.SortCode
                                                oPayment.BANK_BranchNo = "SC" & oPayment.BANK_BranchNo
                                                Exit Select
                                            Case BabelFiles.BankBranchType.Bankleitzahl
                                                oPayment.BANK_BranchNo = "BL" & oPayment.BANK_BranchNo
                                                Exit Select
                                            Case BabelFiles.BankBranchType.Chips 'Not in use as this code aer used for ABA
                                                oPayment.BANK_BranchNo = "CH" & oPayment.BANK_BranchNo
                                                Exit Select
                                            Case BabelFiles.BankBranchType.MEPS
                                                oPayment.BANK_BranchNo = "ME" & oPayment.BANK_BranchNo
                                        End Select

                                        sLine = sLine & ";" & oPayment.BANK_BranchNo
                                        sLine = sLine & ";" & oPayment.BANK_SWIFTCodeCorrBank

                                        ' ta vare p? kodene;
                                        ' 30 Detaljer, SWIFT/BIC for neste bank
                                        '40 Notifications
                                        'disse m? med
                                        If oPayment.NOTI_NotificationParty = 1 Then 'BEN
                                            ' The message to the bank is written only when the
                                            ' notification party is 1. Otherwise the field stays
                                            ' empty, so the column count does not change.
                                            sLine = sLine & ";" & oPayment.NOTI_NotificationMessageToBank
                                        Else
                                            sLine = sLine & ";"
                                        End If

                                        sLine = sLine & ";" & oInvoice.STATEBANK_Code '41
                                        sLine = sLine & ";" & oInvoice.STATEBANK_Text '42

                                        ' date Value - oppdatert pr 22/04/03
                                        sLine = sLine & ";"
                                        ' DATE_Value is expected in yyyymmdd form and is written
                                        ' as ddmmyyyy by taking the day, then the month, then the
                                        ' year substrings.
                                        sT = oPayment.DATE_Value
                                        ' A stored sentinel date means the value date is left
                                        ' blank instead of being converted.
                                        If sT = "19900101" Then
                                            ' don't export dateValue
                                            sLine = sLine & ";"
                                        Else
                                            sLine = sLine & ";" & Mid$(sT, 7, 2) & Mid$(sT, 5, 2) & Left$(sT, 4)
                                        End If

                                        ' 14.08.07
                                        ' Date Payment should follow DateValue, not Dateproduction??
                                        sT = oPayment.DATE_Payment
                                        ' The payment date gets the same ddmmyyyy conversion but
                                        ' has no sentinel check.
                                        sLine = sLine & ";" & Mid$(sT, 7, 2) & Mid$(sT, 5, 2) & Left$(sT, 4)
                                        sLine = sLine & ";" '46 Ikke i bruk 14.08.2018 har ikke bruk for dette
                                        ' Amounts are held in minor units. For example, 123456
                                        ' divided by 100 and formatted with two decimals becomes
                                        ' 1234.56.
                                        sLine = sLine & ";" & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "###0.00")  '47
                                        sLine = sLine & ";" '48 Ikke i bruk
                                        sLine = sLine & ";" & VB6.Format(oInvoice.MON_TransferredAmount / 100, "###0.00")  '49
                                        sLine = sLine & ";" & oPayment.MON_InvoiceCurrency
                                        sLine = sLine & ";" & oPayment.MON_TransferCurrency
                                        ' A zero or negative agreed rate leaves the field empty.
                                        ' Str is used because it always gives a period decimal
                                        ' separator, and Trim$ removes the leading space that Str
                                        ' adds to non-negative numbers.
                                        If oPayment.ERA_ExchRateAgreed > 0 Then
                                            sLine = sLine & ";" & Trim$(Str(oPayment.ERA_ExchRateAgreed))
                                        Else
                                            sLine = sLine & ";"
                                        End If
                                        sLine = sLine & ";" & oPayment.ERA_DealMadeWith  '53
                                        ' Both the account and the local exchange rates are always
                                        ' written with eight decimals, even when they are zero.
                                        sLine = sLine & ";" & VB6.Format(oPayment.MON_AccountExchRate, "###0.00000000")
                                        sLine = sLine & ";" & VB6.Format(oPayment.MON_LocalExchRate, "###0.00000000") '55
                                        sLine = sLine & ";" & oPayment.REF_Bank2
                                        sLine = sLine & ";" & oPayment.REF_Bank1
                                        sLine = sLine & ";" & oPayment.FRW_ForwardContractNo
                                        ' A forward contract rate is written only when it is
                                        ' positive, and then with eight decimals.
                                        If oPayment.FRW_ForwardContractRate > 0 Then
                                            sLine = sLine & ";" & VB6.Format(oPayment.FRW_ForwardContractRate, "###0.00000000")
                                        Else
                                            sLine = sLine & ";"
                                        End If
                                        ' The charges amount is formatted directly and is not
                                        ' divided by 100, unlike the invoice amounts.
                                        sLine = sLine & ";" & VB6.Format(oPayment.MON_ChargesAmount, "###0.00") '60

                                        ' Charge bearer codes map True to OUR and False to BEN,
                                        ' separately for domestic and foreign charges.
                                        If oPayment.MON_ChargeMeDomestic = True Then
                                            sLine = sLine & ";" & "OUR"
                                        Else
                                            sLine = sLine & ";" & "BEN"
                                        End If

                                        If oPayment.MON_ChargeMeAbroad = True Then
                                            sLine = sLine & ";" & "OUR"
                                        Else
                                            sLine = sLine & ";" & "BEN"
                                        End If

                                        sLine = sLine & ";" & oInvoice.InvoiceNo

                                        ' This is an empty debtor-number field, placed just before
                                        ' the customer number.
                                        sLine = sLine & ";" ' Debitornr
                                        sLine = sLine & ";" & oInvoice.CustomerNo

                                        ' Collect and export Freetexts?;
                                        sFreetext = ""
                                        ' Freetexts are joined with no separator, and empty
                                        ' entries are skipped.
                                        For Each oFreetext In oInvoice.Freetexts
                                            If oFreetext.Text <> "" Then
                                                sFreetext = sFreetext & oFreetext.Text
                                            End If
                                        Next oFreetext
                                        ' The joined text is cut to its first 255 characters. It
                                        ' is the last field, so no semicolon follows it.
                                        sLine = sLine & ";" & Left(sFreetext, 255)

                                        ' sLine always contains the semicolon separators, so this
                                        ' check never stops a line from being written.
                                        If Len(sLine) > 0 Then
                                            fOut.WriteLine(sLine)
                                        End If
                                        ' The payment is flagged after each invoice line, so a
                                        ' failure part-way still leaves the payment marked if at
                                        ' least one invoice line was written.
                                        oPayment.Exported = True

                                    Next oInvoice

                                    ' melding div
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If

            Next oBabelFile

            ' True is returned only after every BabelFile has been processed without an exception.
            Return True

        Catch exc As System.Exception

            ' oPayment is the payment being processed when the error occurred, or Nothing if the
            ' failure came before the first payment loop. That object is passed along for error
            ' reporting.
            Throw New Payment.PaymentException("Function: WriteShipNetFile" & vbCrLf & exc.Message, exc, oPayment, "", sFilenameOut)

        Finally
            ' The stream is closed on both success and failure, so any lines written before an
            ' exception stay in the file.
            If Not fOut Is Nothing Then
                Call fOut.Close()
                fOut = Nothing
            End If
            ' Only the reference is released here. FileSystemObject has nothing to close.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

    End Function
End Module
