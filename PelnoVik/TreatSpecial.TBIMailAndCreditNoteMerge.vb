' Chooses and applies a bank payment category for TBI exports, sends plain-text mail notices,
' splits long invoice freetexts and merges credit notes. DetectTBIPaymentType reads the country
' code in the debit account's SWIFT address and the payment's own fields, then returns a category
' code. On the way it also rewrites pay code, pay type, receiver account, freetexts and invoice
' ids so the payment fits that category. TBIComposeMail builds a text block that TBISendMail can
' send with the profile's SMTP or MAPI settings. MergeOCRCreditNotes must stamp each payment's
' MergeCriteria before it calls PelnoVik_MergeCreditNotes. That function groups payments by the
' part of the key before a double quote and covers negative payments against others in the same
' batch.
Option Strict Off
Option Explicit On
Imports valdeNia
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Partial Module TreatSpecial

#Region "DnBNOR"
    ''' <summary>
    ''' Builds a block of text. The receiver name (when present) and the first address line share
    ''' the first line. The second and third address lines follow on their own lines, then a blank
    ''' line and the invoice amount.
    ''' </summary>
    Private Function TBIComposeMail(ByRef oPayment As Payment, ByRef bReportAllPayments As Boolean) As String

        Dim sMailText As String = ""
        ' Included employeename in first row 16.11.2013

        If Not EmptyString(oPayment.E_Name) Then
            ' No line break is added after the name, so E_Adr1 continues the same line after one
            ' space. With an empty name, the first line is just a space and E_Adr1.
            sMailText = sMailText & Space(1) & oPayment.E_Name
        End If
        sMailText = sMailText & Space(1) & oPayment.E_Adr1 & vbCrLf
        sMailText = sMailText & Space(1) & oPayment.E_Adr2 & vbCrLf
        sMailText = sMailText & Space(1) & oPayment.E_Adr3 & vbCrLf
        sMailText = sMailText & vbCrLf

        ' Str always uses a period as decimal separator and puts a space before zero or positive
        ' values, so 125.5 is written as " 125.5".
        sMailText = sMailText & Str(oPayment.MON_InvoiceAmount) & vbCrLf
        TBIComposeMail = sMailText

    End Function
    ''' <summary>
    ''' Returns codes such as FIK, REF, ACH, GEN, SAL, OCB, the LOCAL codes or the IPB codes, chosen
    ''' mostly from the debit country. It often changes oPayment as well (PayCode, PayType,
    ''' E_Account, DnBNORTBIPayType, freetexts, Unique_Id), so callers must use the changed payment
    ''' together with the returned value.
    ''' </summary>
    Public Function DetectTBIPaymentType(ByVal sDebetSWIFTAddress As String, ByVal oPayment As Payment, ByVal oProfile As Profile, ByVal sSpecial As String) As String
        ' Decides Paytype for TBI (DnBNOR);
        ' New 260414
        Dim sDnBNORPayType As String
        Dim sCLINM2 As String
        Dim sNewAccountCurrency As String = ""
        Dim bUsedDnBNORCategory As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim intCounter As Integer
        Dim strFIK As String
        Dim strFIKRef As String
        Dim strAccount As String
        Dim sValidateText As String
        ' Characters 5 and 6 of a BIC are its country code, so a debit SWIFT of the form xxxxUS33
        ' gives "US".
        Dim bUSA_Canada As Boolean = (Mid$(sDebetSWIFTAddress, 5, 2) = "US" Or Mid$(sDebetSWIFTAddress, 5, 2) = "CA")

        ' NEW WAY: The flag DnBNORPayType is set in PayCode control if we have UseOriginalPaycode
        ' We will not overwrite the flag, but use it as value sDnBNORPayType
        sDnBNORPayType = oPayment.DnBNORTBIPayType

        ' For a US or Canadian debit account, a category already stored on the payment is returned
        ' and nothing else is touched. With an empty stored category, a Canadian debit falls
        ' through; no country branch below handles "CA", so a "D" or "I" payment ends as GEN.
        If bUSA_Canada And Not EmptyString(sDnBNORPayType) Then
            ' New 27.01.2020 - check if DnBNOR has set PayType in PayCode function
            DetectTBIPaymentType = oPayment.DnBNORTBIPayType
        ElseIf Mid$(sDebetSWIFTAddress, 1, 6) = "OCBCSG" Then
            ' The OCBCSG test comes before the pay type is looked at, so every payment from such
            ' an account, salary included, becomes OCB with pay code 150.
            oPayment.DnBNORTBIPayType = "OCB"
            oPayment.PayCode = "150"
            ' OCB - Spore Local
            DetectTBIPaymentType = "OCB"
        ElseIf oPayment.PayType = "D" Or oPayment.PayType = "I" Then
            ' Domestic payments
            If Mid$(sDebetSWIFTAddress, 5, 2) = "DK" Then
                ' Denmark
                If oPayment.PayCode = "301" Or oPayment.PayCode = "302" Then
                    ' Pay code 301 or 302 already marks FIK, so the freetext scan is skipped and
                    ' the payment is left unchanged.
                    DetectTBIPaymentType = "FIK"
                Else
                    ' FIK
                    If oPayment.ImportFormat = BabelFiles.FileType.CREMUL Then
                        ' The flag starts True and any failing invoice clears it. FIK is used only
                        ' when every invoice has a non-negative amount and a first freetext
                        ' starting with "*" that ValidateFI accepts. Zero-amount invoices are
                        ' checked too, unlike in the Finnish branch.
                        bUsedDnBNORCategory = True ' added 06.12.2019 - Many payments in each file
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MON_InvoiceAmount < 0 Then
                                bUsedDnBNORCategory = False
                            Else
                                If oInvoice.Freetexts.Count > 0 Then
                                    For Each oFreetext In oInvoice.Freetexts
                                        If Left$(oFreetext.Text, 1) = "*" Then
                                            strFIK = ""
                                            strFIKRef = ""
                                            strAccount = ""
                                            If InStr(oFreetext.Text, ";") > 0 Then
                                                ' Takes the text between the leading "*" and the
                                                ' first ";". For "*ABC;rest", InStr gives 5, so the
                                                ' length is 5 - 2 = 3 and the result is "ABC".
                                                sCLINM2 = Mid$(oFreetext.Text, 2, InStr(oFreetext.Text, ";") - 2)
                                            Else
                                                sCLINM2 = Trim$(Mid$(oFreetext.Text, 2))
                                            End If
                                            ' ValidateFI hands back the FIK, reference and account
                                            ' through the three variables cleared above. The id
                                            ' stored on the invoice is FIK followed by reference.
                                            If ValidateFI(sCLINM2, strFIK, strFIKRef, strAccount, BabelFiles.FileType.ISO20022, sValidateText, True) Then
                                                oInvoice.Unique_Id = strFIK & strFIKRef
                                            Else
                                                'Not a valid FIK & account
                                                bUsedDnBNORCategory = False
                                            End If
                                        Else
                                            ' No valid FIK
                                            bUsedDnBNORCategory = False
                                        End If
                                        ' Only the first freetext of each invoice is ever
                                        ' examined; later freetexts do not affect the outcome.
                                        Exit For
                                    Next oFreetext
                                Else
                                    ' no freetext
                                    bUsedDnBNORCategory = False
                                End If
                            End If
                        Next oInvoice
                        If bUsedDnBNORCategory Then
                            ' strAccount holds the value from the last invoice whose freetext was
                            ' validated, so the payment gets that invoice's account.
                            oPayment.E_Account = strAccount
                            oPayment.PayCode = "301"
                            DetectTBIPaymentType = "FIK"
                            ' remove FIK and account from freetext 1
                            For Each oInvoice In oPayment.Invoices
                                ' Invoices whose id starts with 04, 71 or 75 lose all their
                                ' freetexts. All other invoices keep their first freetext with the
                                ' FIK data cut from its start.
                                Select Case Left$(oInvoice.Unique_Id, 2)
                                    Case "04", "71", "75"
                                        ' Counting down keeps the remaining indexes valid while
                                        ' items are removed.
                                        For intCounter = oInvoice.Freetexts.Count To 1 Step -1
                                            oFreetext = oInvoice.Freetexts.Item(intCounter)
                                            oInvoice.Freetexts.Remove((oFreetext.Index))
                                        Next intCounter
                                    Case Else
                                        For Each oFreetext In oInvoice.Freetexts
                                            ' Drops the first Len(Unique_Id) + Len(E_Account) + 2
                                            ' characters. For example, a 17-character id and an
                                            ' 8-character account make Mid start at 28, so the
                                            ' first 27 characters go.
                                            oFreetext.Text = LTrim$(Mid$(oFreetext.Text, Len(oInvoice.Unique_Id) + Len(oPayment.E_Account) + 3))
                                            Exit For
                                        Next oFreetext
                                End Select
                            Next oInvoice

                        Else
                            ' regular GEN
                            DetectTBIPaymentType = "GEN"
                            ' Clears ids written during the scan, so a partly successful check
                            ' leaves no FIK data on any invoice.
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.Unique_Id = ""
                            Next oInvoice
                        End If

                    Else
                        ' regular GEN
                        DetectTBIPaymentType = "GEN"
                    End If
                End If
            ElseIf Mid$(sDebetSWIFTAddress, 5, 2) = "FI" Then
                ' Finland
                If oPayment.PayCode = "301" Or oPayment.PayCode = "302" Then
                    ' Pay code 301 or 302 already marks a reference payment; no freetext is read
                    ' or changed.
                    DetectTBIPaymentType = "REF"
                Else
                    ' Ref
                    If oPayment.ImportFormat = BabelFiles.FileType.CREMUL Then
                        ' Unlike the Danish branch, invoices with an amount of zero or below are
                        ' skipped entirely and cannot block REF. Only positive invoices need a
                        ' first freetext starting with "*", and the reference is not validated
                        ' here.
                        bUsedDnBNORCategory = True ' added 06.12.2019 - Many payments in each file
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MON_InvoiceAmount > 0 Then
                                If oInvoice.Freetexts.Count > 0 Then
                                    For Each oFreetext In oInvoice.Freetexts
                                        If Left$(oFreetext.Text, 1) = "*" Then
                                            If InStr(oFreetext.Text, ";") > 0 Then
                                                ' Same extraction as in the Danish branch: the text
                                                ' between "*" and the first ";", or the trimmed rest
                                                ' when there is no ";".
                                                sCLINM2 = Mid$(oFreetext.Text, 2, InStr(oFreetext.Text, ";") - 2)
                                            Else
                                                sCLINM2 = Trim$(Mid$(oFreetext.Text, 2))
                                            End If
                                            oInvoice.Unique_Id = sCLINM2
                                        Else
                                            ' No valid reference
                                            bUsedDnBNORCategory = False
                                        End If
                                        ' Only the first freetext decides for each invoice.
                                        Exit For
                                    Next oFreetext
                                Else
                                    ' no freetext
                                    bUsedDnBNORCategory = False
                                End If
                            End If
                        Next
                        If bUsedDnBNORCategory Then
                            oPayment.PayCode = "301"
                            DetectTBIPaymentType = "REF"
                            ' remove Ref from freetext 1
                            For Each oInvoice In oPayment.Invoices
                                For Each oFreetext In oInvoice.Freetexts
                                    ' Cuts the leading "*", the reference and one separator; no
                                    ' account is part of the freetext in this branch.
                                    oFreetext.Text = LTrim$(Mid$(oFreetext.Text, Len(oInvoice.Unique_Id) + 3))
                                    Exit For
                                Next
                            Next
                        Else
                            ' regular GEN
                            DetectTBIPaymentType = "GEN"
                            ' Removes references stored during a scan that ended without REF.
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.Unique_Id = ""
                            Next oInvoice
                        End If
                    Else
                        ' regular GEN
                        DetectTBIPaymentType = "GEN"
                    End If
                End If
            ElseIf Mid$(sDebetSWIFTAddress, 5, 2) = "SG" Then
                ' first add Local payment categories
                ' Singapore
                If oPayment.PayType = "D" Then
                    ' A Singapore domestic payment becomes a cheque when it has an empty account,
                    ' pay code 160 or the literal account "ACHEQUE". The stored type becomes CHECK
                    ' while the returned category is GEN.
                    If EmptyString(oPayment.E_Account) Or oPayment.PayCode = "160" Or oPayment.E_Account = "ACHEQUE" Then
                        ' Dom
                        oPayment.DnBNORTBIPayType = "CHECK"
                        oPayment.PayCode = "160" ' check
                        DetectTBIPaymentType = "GEN"
                    ElseIf oPayment.Priority Then
                        ' Dom
                        DetectTBIPaymentType = "GEN"
                    Else
                        ' Dom
                        DetectTBIPaymentType = "ACH"
                        ' Non-priority domestic payments to another party's account are switched
                        ' to pay type "M", the same type that maps to ACH at the end of this
                        ' function.
                        If Not oPayment.ToOwnAccount Then
                            oPayment.PayType = "M"
                        End If
                    End If
                Else
                    ' not domestic
                    DetectTBIPaymentType = "GEN"
                End If

                ' Looks up the debit account's currency from the database. The value is used only
                ' by the local-currency override below.
                sNewAccountCurrency = dbSelectAccountCurrency(oPayment.I_Account)
                ' Covers two cases: AUD from a DNBASGSG account, or CAD from a DNBAUS33 account.
                ' The receiver or its bank must be in that currency's country and the debit
                ' account must be held in that currency. Such payments become domestic LOCAL
                ' categories, replacing ACH or GEN chosen above, and a pay type of "M" set above
                ' goes back to "D". The test also runs for "I" payments.
                If (Left(oPayment.BANK_I_SWIFTCode, 8) = "DNBASGSG" And oPayment.MON_InvoiceCurrency = "AUD" And _
                    (oPayment.E_CountryCode = "AU" Or oPayment.BANK_CountryCode = "AU") And sNewAccountCurrency = "AUD") _
                    Or (Left(oPayment.BANK_I_SWIFTCode, 8) = "DNBAUS33" And oPayment.MON_InvoiceCurrency = "CAD" And _
                        (oPayment.E_CountryCode = "CA" Or oPayment.BANK_CountryCode = "CA") And sNewAccountCurrency = "CAD") Then
                    ' New 30.09.2013:
                    oPayment.PayType = "D"
                    ' An empty account gives LOCALCHECK, otherwise priority decides between
                    ' LOCALHIGH and LOCALLOW. The code is both returned and stored on the payment.
                    If EmptyString(oPayment.E_Account) Then
                        DetectTBIPaymentType = "LOCALCHECK"
                        oPayment.DnBNORTBIPayType = "LOCALCHECK"
                    ElseIf oPayment.Priority Then
                        DetectTBIPaymentType = "LOCALHIGH"
                        oPayment.DnBNORTBIPayType = "LOCALHIGH"
                    Else
                        DetectTBIPaymentType = "LOCALLOW"
                        oPayment.DnBNORTBIPayType = "LOCALLOW"
                    End If
                End If

            ElseIf Mid$(sDebetSWIFTAddress, 5, 2) = "GB" Then
                ' A Bacs import is ACH whatever its pay type, currency or amount.
                If oPayment.ImportFormat = BabelFiles.FileType.Bacs Then
                    ' ACH from BGM
                    DetectTBIPaymentType = "ACH"
                Else
                    ' UK
                    ' Only Check if domestic
                    If oPayment.PayType = "D" Then
                        ' The tests run in order and the first true one gives GEN. ACH is reached
                        ' only for a non-priority GBP payment from a GBP account, with an amount
                        ' of at most 20000000 and a receiving bank that is neither DNBAGB nor sort
                        ' code 405114. It must also fit neither the foreign-SWIFT case nor the
                        ' own-account DNBA case.
                        If Not oPayment.BANK_I_Domestic And Left$(oPayment.BANK_I_SWIFTCode, 4) <> "DNBA" Then
                            ' foreign SWIFT-payment
                            DetectTBIPaymentType = "GEN"
                        ElseIf oPayment.ToOwnAccount And Left$(oPayment.BANK_SWIFTCode, 4) = "DNBA" Then
                            ' If DnBNOR and to Own account
                            DetectTBIPaymentType = "GEN"
                        ElseIf Left$(oPayment.BANK_SWIFTCode, 6) = "DNBAGB" Or (oPayment.BANK_BranchNo = "405114" And oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode) Then
                            DetectTBIPaymentType = "GEN"
                        ElseIf oPayment.MON_InvoiceCurrency <> "GBP" Then
                            DetectTBIPaymentType = "GEN"

                        ElseIf oPayment.MON_InvoiceCurrency <> oPayment.MON_AccountCurrency And oPayment.MON_InvoiceCurrency = "GBP" Then
                            ' I_account not GBP
                            DetectTBIPaymentType = "GEN"

                        ElseIf oPayment.MON_InvoiceAmount > 20000000 Then
                            ' Amount to high for ACH
                            DetectTBIPaymentType = "GEN"
                        ElseIf oPayment.Priority Then
                            ' Priority is non-ACH
                            DetectTBIPaymentType = "GEN"
                        Else
                            DetectTBIPaymentType = "ACH"
                        End If
                    Else
                        ' UK payments of type "I" are always GEN.
                        DetectTBIPaymentType = "GEN"
                    End If
                End If
            ElseIf Mid$(sDebetSWIFTAddress, 5, 2) = "US" Then
                ' USA
                '150417-Only use ACH if BANK_BranchNo is 9 numeric characters
                '150521-Only use ACH if BANK_BranchType not 2
                If Len(oPayment.BANK_BranchNo) = 9 And vbIsNumeric(oPayment.BANK_BranchNo, "") And oPayment.BANK_BranchType <> 2 And (oPayment.BANK_CountryCode = "US" Or (oPayment.BANK_CountryCode = "" And oPayment.E_CountryCode = "US")) Then
                    ' ACH
                    DetectTBIPaymentType = "ACH"
                Else
                    ' GEN covers a branch number that is not exactly nine digits, a branch type of
                    ' 2, or a bank outside the US. Examples: an 8-digit branch number, or nine
                    ' digits with BANK_CountryCode blank and E_CountryCode "CA".
                    DetectTBIPaymentType = "GEN"
                End If

                ' The cheque rewrites below are skipped when either the bank or the receiver is
                ' Canadian. The notification overrides after this block still apply to them.
                If oPayment.BANK_CountryCode = "CA" Or oPayment.E_CountryCode = "CA" Then
                    ' Canadian receivers are left as they are
                Else
                    ' The search ignores case, so any account text containing CHEQUE, such as "a
                    ' cheque", makes the payment a domestic cheque with pay code 160.
                    If InStr(UCase(oPayment.E_Account), "CHEQUE") > 0 Then
                        ' NB! Special keyword in TBI-file to convert to cheque payment
                        oPayment.DnBNORTBIPayType = "CHECK"
                        oPayment.PayCode = "160"
                        oPayment.PayType = "D"
                        DetectTBIPaymentType = "GEN"
                        ' 07.11.2018
                        ' In case of A CHEQUE. Send E_Account = A CHEQUE, not only ACHEQUE
                        If InStr(UCase(oPayment.E_Account), "ACHEQUE") > 0 Or InStr(UCase(oPayment.E_Account), "A CHEQUE") > 0 Then
                            ' Both spellings are stored as "A CHEQUE"; other texts containing
                            ' CHEQUE are kept as they are.
                            oPayment.E_Account = "A CHEQUE"
                        End If
                    End If

                    ' Applies when a name and first address line are given but the account, bank
                    ' name and branch number are all empty. Pay code 160, SWIFT IRVTUS3N and SWIFT
                    ' branch type are then set. The stored type ends as GEN, and the return value
                    ' chosen above is unchanged.
                    If Not EmptyString(oPayment.E_Name) And Not EmptyString(oPayment.E_Adr1) Then
                        If EmptyString(oPayment.E_Account) And EmptyString(oPayment.BANK_Name) And EmptyString(oPayment.BANK_BranchNo) Then

                            oPayment.DnBNORTBIPayType = "CHECK"
                            oPayment.PayCode = "160"
                            oPayment.BANK_SWIFTCode = "IRVTUS3N"
                            oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT
                            oPayment.DnBNORTBIPayType = "GEN"
                        End If
                    End If
                End If

                ' NOTI_NotificationMessageToBank can force a category over everything above,
                ' Canadian receivers included. Each If tests the same field, so at most one value
                ' matches overall, and it is both returned and stored.
                If oPayment.NOTI_NotificationMessageToBank = "LOCALLOW" Then
                    DetectTBIPaymentType = "LOCALLOW"
                    oPayment.DnBNORTBIPayType = "LOCALLOW"
                ElseIf oPayment.NOTI_NotificationMessageToBank = "LOCALHIGH" Then
                    DetectTBIPaymentType = "LOCALHIGH"
                    oPayment.DnBNORTBIPayType = "LOCALHIGH"
                ElseIf oPayment.NOTI_NotificationMessageToBank = "LOCALCHECK" Then
                    DetectTBIPaymentType = "LOCALCHECK"
                    oPayment.DnBNORTBIPayType = "LOCALCHECK"
                End If
                If oPayment.NOTI_NotificationMessageToBank = "IPBLOW" Then
                    DetectTBIPaymentType = "IPBLOW"
                    oPayment.DnBNORTBIPayType = "IPBLOW"
                ElseIf oPayment.NOTI_NotificationMessageToBank = "IPBHIGH" Then
                    DetectTBIPaymentType = "IPBHIGH"
                    oPayment.DnBNORTBIPayType = "IPBHIGH"
                End If

            Else
                ' ACH for Germany - Domestic payments
                If oPayment.ImportFormat = BabelFiles.FileType.DTAUS And oPayment.PayType = "D" And Mid$(sDebetSWIFTAddress, 5, 2) = "DE" Then
                    ' For all other countries, ACH is used only for a DTAUS import of a domestic
                    ' payment from a German account. A domestic payment from, say, a Swedish
                    ' account returns GEN.
                    DetectTBIPaymentType = "ACH"
                Else
                    DetectTBIPaymentType = "GEN"
                End If
            End If
        ElseIf oPayment.PayType = "S" Then
            ' Salary payments
            DetectTBIPaymentType = "SAL"
        ElseIf oPayment.PayType = "M" Then
            ' AXS Markets - DnBNOR TBI
            DetectTBIPaymentType = "ACH"
        Else
            ' Raises error 17008 for pay types other than D, I, S and M, with the pay type in the
            ' localized message. This is reached only after the US/Canada and OCBCSG shortcuts
            ' have not applied.
            Err.Raise(17008, , LRS(17008, oPayment.PayType, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(15006, Nothing, Nothing, Nothing))
        End If

    End Function
    ''' <summary>
    ''' Sends sMsgNote to every address in aeMailAddresses through SMTP or MAPI, as set in the
    ''' profile, and shows a localized message box with the outcome. Errors raised after the On
    ''' Error line are turned into error 15011 carrying the original description, except MAPI error
    ''' 32001.
    ''' </summary>
    Private Function TBISendMail(ByRef oProfile As Profile, ByRef sSubject As String, ByRef sMsgNote As String, ByRef aeMailAddresses() As String) As Boolean

        Dim oMail As vbMail
        Dim bx As String
        Dim iIndex As Short

        oMail = New valdeNia.vbMail

        ' Each transport installs its own error handler before any property is set, so the handler
        ' active while sending matches the transport in use.
        If oProfile.EmailSMTP = True Then

            ' Set eMail properties
            On Error GoTo CreateMailSMTP_Error

            oMail.EMail_SMTP = True

            ' set new 2.5.2018
            oMail.EMail_SMTP = True

            ' The host is only needed for SMTP; MAPI sends through the local mail client.
            oMail.eMailSMTPHost = oProfile.EmailSMTPHost

        Else

            On Error GoTo CreateMailMAPI_Error
            oMail.EMail_SMTP = False

        End If

        oMail.eMailSender = oProfile.EmailSender
        oMail.eMailSenderDisplayName = oProfile.EmailDisplayName
        ' Runs from index 0 to UBound, so every element is added, empty strings included.
        For iIndex = 0 To UBound(aeMailAddresses)
            oMail.AddReceivers(aeMailAddresses(iIndex), "")
        Next iIndex
        oMail.eMailReplyTo = oProfile.EmailReplyAdress
        oMail.Subject = sSubject
        oMail.Body = sMsgNote

        ' 22.03.2019 - added if/else
        oMail.Send()
        ' A failed Send is reported through Success rather than as an error, so it shows a warning
        ' box and does not reach the handlers below.
        If Not oMail.Success Then
            ' Error from dll
            MsgBox(LRS(60190, Nothing, Nothing, Nothing), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        Else
            MsgBox(LRS(62026, Nothing, Nothing, Nothing), MsgBoxStyle.OkOnly + MsgBoxStyle.Information)
        End If

        oMail = Nothing

        ' Stops the normal path before it runs into the error-handler labels.
        Exit Function

CreateMailSMTP_Error:

        oMail = Nothing

        ' Err.Raise resets Err, so the description is copied first to keep the original text in
        ' the new error.
        bx = Err.Description

        Err.Raise(15011, , bx) 'Untrapped error during email processing: !
        Exit Function

CreateMailMAPI_Error:

        ' 32001 = user stops from the mailclient.
        ' Should not think of this as an error.
        If Err.Number <> 32001 Then
            bx = Err.Description
            Err.Raise(15011, , bx)
        End If
        Exit Function

    End Function


    ''' <summary>
    ''' Works on each payment not yet exported. Freetext beyond 35 characters on an invoice is moved
    ''' into new invoices added to the same payment, each with one freetext of up to 35 characters
    ''' and all amounts zero. The original invoice then keeps only its first freetext.
    ''' </summary>
    Private Sub MergeSplitInvoices(ByVal oBatch As valdeNia.Batch)
        ' Special rule:
        '  - IF freetexts are over 35 characters, split the invoice in several 35 chars long invoices
        Dim sMaxLength As Integer = 35
        Dim oPayment As valdeNia.Payment
        Dim sRemainingString As String
        Dim oFreetext As valdeNia.Freetext
        Dim oNewFreetext As valdeNia.Freetext
        Dim iInvoices As Integer
        Dim iInvoiceCounter As Integer
        Dim iFreetextCounter As Integer
        Dim oInvoice As valdeNia.Invoice
        Dim oNewInvoice As valdeNia.Invoice
        Dim sFreetext As String

        For Each oPayment In oBatch.Payments
            If Not oPayment.Exported Then
                ' The count is taken before the loop, so invoices added inside it are not visited
                ' and split again.
                iInvoices = oPayment.Invoices.Count
                sFreetext = ""
                For iInvoiceCounter = 1 To iInvoices
                    oInvoice = oPayment.Invoices.Item(iInvoiceCounter)
                    sRemainingString = ""
                    sFreetext = ""

                    ' Concat all. Take from position 36
                    For Each oFreetext In oInvoice.Freetexts
                        ' Freetexts are joined without separators, so the 35-character cuts can
                        ' fall across freetext boundaries.
                        sFreetext = sFreetext & oFreetext.Text
                    Next
                    ' New invoices are made whenever there is text beyond the first 35
                    ' characters. An 80-character text gives new invoices of 35 and 10
                    ' characters.
                    sRemainingString = Mid$(sFreetext, sMaxLength + 1)
                    ' A joined text of 35 characters or less creates no new invoice, but the
                    ' freetext removal below still runs.
                    If Len(sRemainingString) > 0 Then
                        ' Add a new line with X chars from long freetext
                        Do
                            If Len(sRemainingString) = 0 Then
                                Exit Do
                            End If
                            ' Create a new invoice
                            oNewInvoice = New valdeNia.Invoice
                            oNewInvoice = oInvoice.CopyObject
                            ' The invoice used from here on is the one returned by Invoices.Add,
                            ' appended at the end of the payment's invoices.
                            oNewInvoice = oPayment.Invoices.Add("")
                            ' "Nullstill" beløpene, slik at ikke det skrives ut mer enn en gang.
                            oNewInvoice.MON_AccountAmount = 0
                            oNewInvoice.MON_InvoiceAmount = 0
                            oNewInvoice.MON_LocalAmount = 0
                            oNewInvoice.MON_TransferredAmount = 0
                            ' Add ONE new freetext for each new invoice
                            oNewFreetext = oNewInvoice.Freetexts.Add("")
                            ' Each pass takes the next 35 characters. The check at the top ends
                            ' the loop once the rest is empty.
                            oNewFreetext.Text = Left$(sRemainingString, sMaxLength)
                            sRemainingString = Mid$(sRemainingString, sMaxLength + 1)

                        Loop
                    End If
                    ' Slett alle Freetexts i etterkant

                    oNewInvoice = oPayment.Invoices.Item(1)
                    ' Removes from the last index down to 2 so indexes stay valid. Freetext 1
                    ' stays on the original invoice whatever its length.
                    For iFreetextCounter = oInvoice.Freetexts.Count To 2 Step -1
                        oInvoice.Freetexts.Remove(iFreetextCounter)
                    Next iFreetextCounter

                Next iInvoiceCounter
            End If
        Next oPayment


    End Sub
    ''' <summary>
    ''' Builds a MergeCriteria key for each payment that is not pay type "I" and whose first invoice
    ''' has a Unique_Id, then runs the credit-note merge file by file. Payments that do not qualify
    ''' keep whatever MergeCriteria they had.
    ''' </summary>
    Private Sub MergeOCRCreditNotes(ByVal oBabelFiles As BabelFiles)
        ' Purpose
        ' -Alternative to normal matching, hvis vi er løs på antall tegn i fritekst/kid/f.nr
        '  Vi baserer oss på at dato + motpart er identisk, i tillegg til "datamatchingen"

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.PayType <> "I" Then
                        If oPayment.Invoices.Count > 0 Then
                            If Not EmptyString(oPayment.Invoices(1).Unique_Id) Then
                                ' The key is debit account, receiver account, receiver name and
                                ' "S", then a double quote, "/d" and the payment date. The double
                                ' quote is the delimiter that PelnoVik_MergeCreditNotes passes to
                                ' xDelim.
                                oPayment.MergeCriteria = oPayment.I_Account & oPayment.E_Account & oPayment.E_Name & "S" & Chr(34) & Chr(47) & "d" & oPayment.DATE_Payment
                            End If

                        End If
                    End If
                Next
            Next
            ' Runs once per file, after all of its batches have been stamped.
            PelnoVik_MergeCreditNotes(oBabelFile)
        Next
    End Sub
    ''' <summary>
    ''' Handles each negative, not yet exported payment without MATCH_DifferenceExact. It tries the
    ''' file's Visma_ cover methods in a fixed order and stops at the first that returns True. If
    ''' none does, it throws with message 36021 and the payment's standard error text.
    ''' </summary>
    Public Function PelnoVik_MergeCreditNotes(ByVal oMergeBabelFile As BabelFile)
        ' New function to merge in an MergeBabelFile-object
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim sErrorString As String
        Dim sMergeCriteria As String
        Dim iBatchIndex As Long
        Dim iPayIndex As Long


        Try
            For Each oBatch In oMergeBabelFile.Batches

                ' The criterion is reset for each batch, so grouping never spans batches.
                sMergeCriteria = ""

                For Each oPayment In oBatch.Payments
                    ' bruk datadelen i Mergecriteria til gruppering av oppgjøre ;
                    If xDelim(oPayment.MergeCriteria, Chr(34), 1, "", "", "") <> sMergeCriteria Then
                        ' får vi igjen for samme batch, bruk samme krav for å samle ihop
                        sMergeCriteria = xDelim(oPayment.MergeCriteria, Chr(34), 1, "", "", "")
                    End If
                    iBatchIndex = oBatch.Index
                    ' The index is saved before the cover calls, which receive the whole batch, so
                    ' the payment can be read back afterwards.
                    iPayIndex = oPayment.Index
                    If (oPayment.MON_InvoiceAmount < 0) And Not oPayment.Exported Then

                        ' With MATCH_DifferenceExact set, no cover method is tried for this
                        ' payment.
                        If oPayment.MATCH_DifferenceExact Then

                        Else
                            ' Changed order 05.03.2020, since looping several times in Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount
                            ' did cut in all already matched payments
                            ' Exact equals with date difference
                            If Not oMergeBabelFile.Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(oBatch, oPayment, sMergeCriteria, "ED") Then
                                ' None, try higher amount with date difference
                                If Not oMergeBabelFile.Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(oBatch, oPayment, sMergeCriteria, "HD") Then

                                    ' Exact equals
                                    If Not oMergeBabelFile.Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(oBatch, oPayment, sMergeCriteria, "E") Then
                                        ' None, try higher amount
                                        If Not oMergeBabelFile.Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(oBatch, oPayment, sMergeCriteria, "H") Then
                                            ' New 02.03.2020:
                                            If Not oMergeBabelFile.Visma_TryToCoverCreditAgainstSeveralAmountsNew(oBatch, oPayment, sMergeCriteria, "D", False) Then
                                                ' The older several-amounts method with an empty
                                                ' mode is the last attempt; its failure is the only
                                                ' way this loop throws.
                                                If Not oMergeBabelFile.Visma_TryToCoverCreditAgainstSeveralAmounts(oBatch, oPayment, sMergeCriteria, "") Then

                                                    sErrorString = CreateStandardErrorText(oPayment, Nothing)
                                                    ' - Find possible treatment and error-handling
                                                    Throw New Exception(LRS(36021, Nothing, Nothing, Nothing) & vbCrLf & sErrorString)
                                                End If ' Visma_TryToCoverCreditAgainstSeveralAmounts
                                            End If ' Visma_TryToCoverCreditAgainstSeveralAmountsNew
                                        End If ' Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount("H") 
                                    End If ' Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount("E") 
                                End If ' Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount("HD") 
                            End If ' Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount("ED") 
                        End If

                    End If
                    ' Reassigning the loop variable does not change which payment For Each visits
                    ' next; it only refreshes oPayment from the saved index.
                    oPayment = oBatch.Payments.Item(iPayIndex)
                Next oPayment
                ' Runs once per batch, after its payments have been enumerated, so the collection
                ' is not changed while the loop walks it.
                oBatch.DeleteExported()

            Next oBatch


        Catch ex As Exception
            ' Rethrows as a plain Exception with only the message, so callers see neither the
            ' original exception type nor its stack trace.
            Throw New Exception(ex.Message)
        End Try

    End Function

#End Region

End Module
