' Helpers that rewrite the payments in a loaded set of babel files before export. Each function
' walks files, then batches, then payments, and changes payment fields in place, so any change
' made before an error stays in place. TreatObbeRen_Remittance builds end-to-end references and,
' for Swedish receivers, looks up the debit account among the setup's clients to choose pay type
' and account type. TreatDTAUS_DKK forces DKK on domestic payments, and TreatzenmeTor asks the
' user for an SEK rate and converts the flagged payments. TreatzenmeTor_ExcelReport writes a
' semicolon-separated list of every payment, so it shows converted SEK amounts if it runs after
' TreatzenmeTor.
Option Strict Off
Option Explicit On
Imports Scripting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Module TreatSpecial

    Public Function TreatObbeRen_Remittance(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oFilesetup As valdeNia.FileSetup) As Boolean
        Dim bFoundAccount As Boolean = False
        Dim sCountryCodeClientAccount As String = ""
        Dim sDebtorCode As String = ""
        ' Problemet som oppstår er at det sendes med "DEBITOR X" på firemaer i Norge og
        ' "KUNDE X" på firmaer i Sverige - dette skal sendes med som referanse til sluttmottaker.
        ' Det er noe rot med knyttning av faktura til betaling; Firma 1 opplever at de må skrive "kreditt"
        ' closing 'Debit X' or 'KUNDE' referring to billing company

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' Binary comparison is case-sensitive, so only upper-case "DEBITOR"
                        ' matches; anything else, including an empty REF_Own, gets "KUNDE".
                        If InStr(oPayment.REF_Own, "DEBITOR", CompareMethod.Binary) > 0 Then
                            sDebtorCode = "DEBITOR"
                        Else
                            sDebtorCode = "KUNDE"
                        End If
                        If oPayment.Invoices.Count > 0 Then
                            ' The example invoice REF_Own " 1234 " with DEBITOR in the payment
                            ' reference gives "1234-DEBITOR".
                            oPayment.REF_EndToEnd = Trim$(oPayment.Invoices(1).REF_Own) & "-" & sDebtorCode
                        Else
                            ' Without invoices the old REF_Own is kept as it is, with no debtor
                            ' suffix.
                            oPayment.REF_EndToEnd = oPayment.REF_Own
                        End If
                        oPayment.REF_Own = oPayment.REF_EndToEnd

                        ' special for Sweden-payments.
                        ' Some adjustments
                        ' Get Debit PayType from clientsetup. 
                        If oPayment.E_CountryCode = "SE" Then
                            ' Both values are reset for each Swedish payment, so a match from an
                            ' earlier payment cannot carry over.
                            bFoundAccount = False
                            sCountryCodeClientAccount = ""
                            For Each oClient In oFilesetup.Clients
                                For Each oaccount In oClient.Accounts
                                    ' An account matches on its raw or its converted number, both
                                    ' trimmed, and the first match wins.
                                    If Trim$(oaccount.Account) = Trim$(oPayment.I_Account) Or Trim$(oaccount.ConvertedAccount) = Trim$(oPayment.I_Account) Then
                                        bFoundAccount = True
                                        sCountryCodeClientAccount = oaccount.DebitAccountCountryCode
                                        Exit For
                                    End If
                                Next oaccount
                                ' Exit For inside the account loop leaves only that loop, so the
                                ' flag is needed to stop the client loop too.
                                If bFoundAccount Then
                                    Exit For
                                End If
                            Next oClient
                            ' Only payments whose debit account is set up as Swedish are changed;
                            ' an unmatched or foreign debit account leaves the payment as it was.
                            If sCountryCodeClientAccount = "SE" Then
                                oPayment.PayType = "D"
                                oPayment.BANK_AccountCountryCode = sCountryCodeClientAccount
                                If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                    Select Case oPayment.BANK_SWIFTCode
                                        Case "BANKGIRO"    '-- 8585'
                                            oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankgiro
                                            oPayment.BANK_SWIFTCode = "BGABSESG"
                                        Case "NDEASESS" ' Pay to Swedish bank account
                                            oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Plusgiro
                                            oPayment.E_Account = Trim$(oPayment.E_Account)
                                            ' For an account "12345678901", the branch number
                                            ' becomes "1234" and the account becomes "5678901".
                                            oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)
                                            oPayment.E_Account = Mid$(oPayment.E_Account, 5)
                                        Case Else           '--- utenlandstransfer
                                            oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_PGNumber_BGNumber
                                            oPayment.E_Account = Trim$(oPayment.E_Account)
                                            ' Here the first four digits are copied to the branch
                                            ' number, but the account keeps all its digits.
                                            oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)
                                    End Select
                                Else
                                    ' A payment with no SWIFT code is treated as a bankgiro
                                    ' payment.
                                    oPayment.E_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankgiro
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            TreatObbeRen_Remittance = True

        Catch

            ' The exception is swallowed, and payments handled before the failure keep their
            ' changes.
            TreatObbeRen_Remittance = False

        End Try

    End Function
    Public Function TreatDTAUS_DKK(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Set DKK as Transfer- and Invoicecurrency for Dankse betalinger 
        ' Dette skyldes at alle rutiner for DKK-betaling går cfa DTAUS, men 
        ' da hoppes valutakoden over i feltet for valutakode

        On Error GoTo ErrorHandler

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only domestic payments are changed; payments of any other type keep their
                    ' currency codes.
                    If oPayment.PayType = "D" Then
                        oPayment.MON_InvoiceCurrency = "DKK"
                        oPayment.MON_TransferCurrency = "DKK"
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatDTAUS_DKK = True
        Exit Function

ErrorHandler:
        ' Payments changed before the error keep their changes.
        TreatDTAUS_DKK = False

    End Function
    Function TreatzenmeTor(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean

        ' New sub to adjust for zenmeTor
        ' THIS SUB IS ONLY RUN ONCE, IF USED REGULARLY THE CUSTOMER SHOULD MAKE HIS/HERS OWN VERTICAL SOLUTION
        ' zenmeTor gets a SWIFTCode = XXXXXXXXXXX if the Payment should be SEK (LB)

        On Error GoTo ErrorHandler

        ' "000" is the default shown in the first prompt, and later prompts show the last value
        ' entered.
        Dim sExchRate As String = "000"
        Dim iExchRate As Integer
        Dim sAccount As String
        Do While True
            sExchRate = InputBox("Legg inn valutakurs for SEK (100)", "Omregningskurs", sExchRate)
            ' Cancel, empty input or text such as "abc" all give Val 0 and leave the function with
            ' its default False, with no payment changed.
            If Val(sExchRate) = 0 Then
                Exit Function
            ElseIf IsNumeric(sExchRate) Then
                'OK;
                If sExchRate > 50 And sExchRate < 200 Then
                    ' Only rates strictly between 50 and 200 are accepted; other numbers show the
                    ' prompt again without a message, and a fractional rate is rounded to a whole
                    ' number.
                    iExchRate = Val(sExchRate)
                    Exit Do
                End If
            Else
                ' This is reached only for input such as "95x", which Val reads as non-zero but
                ' which is not numeric.
                MsgBox("Feil valutakurs for SEK oppgitt: " & sExchRate & vbCrLf & "Prøv på nytt!", MsgBoxStyle.OkOnly, "Feil omregningskurs")
            End If
        Loop

        sAccount = FindDebitAccountInSetup(oBabelFiles.VB_Profile, iFileSetup_ID, "TreatzenmeTor", False)

        ' Hyphens are removed so the account is stored as digits only.
        sAccount = Replace(sAccount, "-", "")

        ' SEK-payments have invoiceamount in the exportfile. NOK-payments in "transfer" (lbtotbel).
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.BANK_SWIFTCode = "XXXXXXXXXXX" Then

                        oPayment.I_Account = sAccount
                        ' The rate is per 100 and the amounts are in hundredths, so 10000 at rate
                        ' 95 gives Int(10000 * 95 / 100) = 9500; Int drops any fraction.
                        oPayment.MON_InvoiceAmount = Int(oPayment.MON_InvoiceAmount * iExchRate / 100)
                        oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                        oPayment.MON_InvoiceCurrency = "SEK"
                        oPayment.MON_TransferCurrency = "SEK"
                        oPayment.BANK_I_Domestic = True
                        oPayment.PayType = "D"
                        oPayment.PayCode = "203"
                        ' Invoice 1 is given the converted amount, so it matches the payment
                        ' total.
                        oPayment.Invoices(1).MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                        ' A free-text line is added to each converted payment's first invoice.
                        oFreeText = oPayment.Invoices(1).Freetexts.Add("")
                        oFreeText.Text = "zenmeTor lön"
                        oPayment.Exported = True
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

ErrorHandler:
        ' Payments converted before the error keep their new values.
        Return False

    End Function
    Public Function TreatzenmeTor_ExcelReport(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Object

        Dim oFs As New Scripting.FileSystemObject
        Dim oTsOut As Scripting.TextStream
        Dim oBabel As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.payment
        Dim sFilenameOut As String
        Dim sLine As String

        ' The output path comes from the profile's Custom1Value, and any date/time stamp in it is
        ' filled in by ReplaceDateTimeStamp.
        sFilenameOut = Trim(oProfile.Custom1Value)
        Dim bReturnObject As Boolean = False
        sFilenameOut = ReplaceDateTimeStamp(sFilenameOut, bReturnObject)
        ' The file is opened for writing and created if missing, so an existing report is
        ' replaced.
        oTsOut = oFs.OpenTextFile(sFilenameOut, IOMode.ForWriting, True)

        oTsOut.WriteLine("Navn;Kontonr.;Bet.dato;Beløp;Type betaling")

        For Each oBabel In oBabelFiles
            For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments

                    ' The apostrophe keeps a spreadsheet from reading the account as a number; the
                    ' amount is in hundredths, so 123456 is written as 1234.56.
                    sLine = oPayment.E_Name & ";" & "'" & oPayment.E_Account & ";" & oPayment.DATE_Payment & ";" & VB6.Format(oPayment.MON_InvoiceAmount / 100, "####0.00") & ";"

                    ' The flagged SEK payments are checked first, so they are labelled LB even if
                    ' their PayType is "I".
                    If oPayment.BANK_SWIFTCode = "XXXXXXXXXXX" Then
                        sLine = sLine & "Svenske LB-betalinger"
                    ElseIf oPayment.PayType = "I" Then
                        sLine = sLine & "Telepay utland"
                    Else
                        sLine = sLine & "Telepay innland"
                    End If

                    oTsOut.WriteLine(sLine)


                Next
            Next
        Next

        If Not oTsOut Is Nothing Then
            oTsOut.Close()
            oTsOut = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ' True is returned boxed as Object; write errors are not caught here, and any error passes
        ' to the caller.
        TreatzenmeTor_ExcelReport = True

    End Function

End Module
