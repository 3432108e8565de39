' Normalises imported payments in place, walking each BabelFile, its batches and their payments.
' Each function marks the payer account domestic when an 11-character account with an accepted
' first digit passes a modulus-11 check. Each then rewrites the receiver account, branch data, pay
' type and invoice references from markers found in the account or in free text. TreatEvtafen also
' fills missing SWIFT, country and exchange-rate fields, TreatEvtafenTreasury passes the flagged
' files to a dialog, and TreatEvtafenTBI handles country-specific domestic markers. Each returns
' True once its loops finish, and TreatEvtafenTBI re-raises any error.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports valdeNia

Partial Module TreatSpecial

''' <summary>
''' Works in two passes. The first sets payer-account flags, SWIFT data, receiver branch splits and
''' exchange rates for every payment. The second runs only when sSpecial is "PRILEREX" and fills a
''' blank receiver country from data the first pass has already cleaned. With the default empty
''' sSpecial, the non-PRILEREX rules apply.
''' </summary>
Public Function TreatEvtafen(ByRef oBabelFiles As valdeNia.BabelFiles, Optional ByRef sSpecial As String = "") As Boolean
        ' Holds the last payer account looked up, so a run of payments with the same trimmed
        ' account reuses sSWIFT and sCountry instead of calling the lookup again. This cache is
        ' kept across batches and files.
        Dim sLastIAccount As String
        Dim sSWIFT As String
        Dim sCountry As String
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim sInAccount As String
        Dim bOK As Boolean
        Dim iPos As Integer
        Dim Counter As Long
        Dim CharValue As Long
        
        
        For Each oBabelFile In oBabelFiles
            ' Sets the shared oProfile to each file's profile in turn, so after the loop it holds
            ' the last file's profile.
            oProfile = oBabelFile.VB_Profile
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Reset first, so any payment that fails the checks below stays non-domestic,
                    ' including every account whose length is not 11.
                    oPayment.BANK_I_Domestic = False
                    If Len(oPayment.I_Account) = 11 Then
                        ' Under PRILEREX the accepted first digits are 5, 1 and 7, and no SWIFT
                        ' lookup is made. Otherwise 5, 6, 7 and 9 are accepted. For example, an
                        ' 11-character account starting with 6 is domestic only outside PRILEREX,
                        ' and only if IsModulus11 accepts it.
                        If sSpecial = "PRILEREX" Then
                            If Left(oPayment.I_Account, 1) = "5" Or Left(oPayment.I_Account, 1) = "1" Or Left(oPayment.I_Account, 1) = "7" Then
                                If vb_Utils.IsModulus11(oPayment.I_Account) Then
                                    oPayment.BANK_I_Domestic = True
                                End If
                            End If
                        Else
                            If Left(oPayment.I_Account, 1) = "5" Or Left(oPayment.I_Account, 1) = "6" Or Left(oPayment.I_Account, 1) = "7" Or Left(oPayment.I_Account, 1) = "9" Then
                                If vb_Utils.IsModulus11(oPayment.I_Account) Then
                                    oPayment.BANK_I_Domestic = True
                                Else
                                    oPayment.BANK_I_Domestic = False
                                End If
                            Else
                                oPayment.BANK_I_Domestic = False
                            End If
                            'Get the SWIFT-address and country
                            If oPayment.BANK_I_Domestic = False Then
                                ' Only a changed account triggers the lookup. sSWIFT and sCountry
                                ' are blanked first so a lookup that finds nothing cannot leave
                                ' the previous account's values, and whatever the call leaves in
                                ' them is copied to the payment below.
                                If sLastIAccount <> Trim(oPayment.I_Account) Then
                                    sLastIAccount = Trim(oPayment.I_Account)
                                    sSWIFT = ""
                                    sCountry = ""
                                    ' Use SWIFT-address from Account.SWIFTAddress
                                    bb_utils.FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFT, True, sCountry, "")
                                End If
                                oPayment.BANK_AccountCountryCode = sCountry
                                oPayment.BANK_I_SWIFTCode = sSWIFT
                            End If
                        End If
                    End If
                    ' For pay type "I" the receiver account may carry a branch code: characters
                    ' 8-9 name the type, the branch number starts at character 10, and the account
                    ' follows it.
                    If oPayment.PayType = "I" Then
                        sInAccount = oPayment.E_Account
                        ' Length is judged on the account as received, before the branch split
                        ' shortens it. Only exactly 35 characters enables moving leading digits
                        ' from the name into the account.
                        If Len(sInAccount) = 35 Then
                            bOK = True
                        Else
                            bOK = False
                        End If
                        If Len(sInAccount) > 8 Then
                            'Check if we have SC, FW or BL
                            Select Case Mid$(sInAccount, 8, 2)
                                ' Worked split for "SC": in "1234567SC123456ACC" the branch is
                                ' "123456" (characters 10-15) and the account is "ACC" from
                                ' character 16. "FW" takes 9 branch characters with the account
                                ' from 19, and "BL" takes 8 with the account from 18. Any other
                                ' code keeps everything from character 7.
                                Case "SC"
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                    oPayment.BANK_BranchNo = Mid$(sInAccount, 10, 6)
                                    oPayment.E_Account = Mid$(sInAccount, 16)

                                Case "FW"
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
                                    oPayment.BANK_BranchNo = Mid$(sInAccount, 10, 9)
                                    oPayment.E_Account = Mid$(sInAccount, 19)

                                Case "BL"
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.IBAN
                                    oPayment.BANK_BranchNo = Mid$(sInAccount, 10, 8)
                                    oPayment.E_Account = Mid$(sInAccount, 18)

                                Case Else
                                    'Unknown
                                    oPayment.E_Account = Mid$(sInAccount, 7)
                            End Select
                        End If

                        If bOK Then
                            'Remove account from name, useful when handling BC-files
                            ' XNET 19.05.2011 - can't work, don´t know how many digits cointains account
                            iPos = 0
                            ' Counts leading ASCII digits (codes 48-57) and stops at the first
                            ' other character. For example, name "4711ACME" with account "ACC"
                            ' gives account "ACC4711" and name "ACME". A name with no leading
                            ' digit is left alone.
                            For Counter = 1 To Len(oPayment.E_Name)
                                CharValue = Asc(Mid$(oPayment.E_Name, Counter, 1))
                                If CharValue > 47 And CharValue < 58 Then
                                    iPos = iPos + 1
                                Else
                                    Exit For
                                End If
                            Next Counter
                            If iPos > 0 Then
                                oPayment.E_Account = oPayment.E_Account & Left(oPayment.E_Name, iPos)
                                oPayment.E_Name = Mid$(oPayment.E_Name, iPos + 1)
                            End If
                        End If

                    End If
                    ' An account exchange rate of 0 is treated as unset and replaced by the local
                    ' rate, but only when that rate is nonzero. A payment with both rates at 0
                    ' keeps 0.
                    If oPayment.MON_AccountExchRate = 0 And oPayment.MON_LocalExchRate <> 0 Then
                        oPayment.MON_AccountExchRate = oPayment.MON_LocalExchRate
                    End If


                Next oPayment
            Next oBatch
        Next oBabelFile
        
        ' PRILEREX only: a missing receiver country is taken from characters 5-6 of an 8- or
        ' 11-character BIC, e.g. "ABCDGB2L" gives "GB". Failing that, it comes from the first two
        ' characters of a valid IBAN.
        If sSpecial = "PRILEREX" Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only blank receiver countries are filled in this pass, so an existing
                        ' E_CountryCode stays as it is.
                        If vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                            bOK = False
                            If Not vb_Utils.EmptyString(oPayment.BANK_SWIFTCode) Then
                                ' The trimmed BIC is written back even when its length is neither
                                ' 8 nor 11. Such lengths fall through to the IBAN check.
                                oPayment.BANK_SWIFTCode = Trim(oPayment.BANK_SWIFTCode)
                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                    oPayment.E_CountryCode = Mid(oPayment.BANK_SWIFTCode, 5, 2)
                                    bOK = True
                                End If
                            End If
                            If bOK = False Then
                                ' The IBAN test runs on E_Account after the first pass may already
                                ' have cut a branch prefix from it.
                                If vb_Utils.IsIBANNumber(oPayment.E_Account, False, False, "") Then
                                    oPayment.E_CountryCode = Left$(Trim(oPayment.E_Account), 2)
                                End If
                            End If
                        Else
                            bOK = True
                        End If
                    Next
                Next
            Next
        End If

        TreatEvtafen = True

    End Function
	''' <summary>
	''' Marks payer accounts domestic by the same modulus-11 rule, accepting only first digits 5 and
	''' 7, then shows frmEvtafenTreasury modally with the files. The dialog sees these flags because
	''' SetBabelFiles is called after the loop and before ShowDialog. Returns True once the dialog
	''' has closed.
	''' </summary>
	Public Function TreatEvtafenTreasury(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
		Dim oBabelFile As valdeNia.BabelFile
		Dim oBatch As valdeNia.Batch
		Dim oPayment As valdeNia.Payment
		
		For Each oBabelFile In oBabelFiles
			oProfile = oBabelFile.VB_Profile
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					oPayment.BANK_I_Domestic = False
					If Len(oPayment.I_Account) = 11 Then
						If Left(oPayment.I_Account, 1) = "5" Or Left(oPayment.I_Account, 1) = "7" Then
							If vb_Utils.IsModulus11(oPayment.I_Account) Then
								oPayment.BANK_I_Domestic = True
							End If
						End If
					End If
				Next oPayment
			Next oBatch
		Next oBabelFile
		
		
		' Show
        frmEvtafenTreasury.SetBabelFiles(oBabelFiles)
		frmEvtafenTreasury.ShowDialog()
		frmEvtafenTreasury.Close()
		frmEvtafenTreasury = Nothing
		
		TreatEvtafenTreasury = True
		
	End Function
    ''' <summary>
    ''' Rewrites each payment from its receiver account text. Swedish, Finnish and Danish domestic
    ''' markers are stripped and set the branch type, and an "ACTAVIFI" account becomes a Finnish
    ''' domestic payment. Other non-"D" payments get the same branch-code split as TreatEvtafen,
    ''' with extra pay-type settings for sort codes. Finally, free texts of the form "*...#..." are
    ''' cut at the "#".
    ''' </summary>
    Public Function TreatEvtafenTBI(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Any runtime error jumps to the handler at the end, which re-raises it with source
        ' "ErrorTreatEvtafenTBI", so callers see an exception rather than a False return.
        On Error GoTo ErrorTreatEvtafenTBI

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim sAccount As String
        Dim bOK As Boolean
        Dim Counter As Integer
        Dim CharValue As Integer
        Dim iPos As Short
        Dim sIBAN As String
        Dim sInvoiceText As String
        Dim sBIC As String
        Dim sErrorText As String
        Dim bAllOCR As Boolean

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' SWEDEN
                    sAccount = oPayment.E_Account

                    ' The slashed marker must be tested before the plain one, because "INNLAND
                    ' SVERIGE" also matches "/INNLAND SVERIGE" and would leave the slash in the
                    ' account. The Finnish pair below follows the same order.
                    If InStr(1, sAccount, "/INNLAND SVERIGE") > 0 Then
                        sAccount = Replace(sAccount, "/INNLAND SVERIGE", "")
                        oPayment.E_Account = sAccount
                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType

                    ElseIf InStr(1, sAccount, "INNLAND SVERIGE") > 0 Then
                        sAccount = Replace(sAccount, "INNLAND SVERIGE", vbNullString)
                        oPayment.E_Account = sAccount
                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType
                        ' A payment counts as OCR only if every invoice has exactly one free text
                        ' whose trimmed value is 2-25 characters, numeric and accepted by
                        ' IsModulus10. One failing invoice keeps all texts as they are. A payment
                        ' with no invoices leaves bAllOCR True.
                        bAllOCR = True
                        Dim oInvoice As valdeNia.Invoice
                        For Each oInvoice In oPayment.Invoices
                            sInvoiceText = ""
                            If oInvoice.Freetexts.Count > 0 Then sInvoiceText = Trim(oInvoice.Freetexts.Item(1).Text)
                            If Len(sInvoiceText) > 1 And Len(sInvoiceText) < 26 And oInvoice.Freetexts.Count = 1 Then
                                If IsNumeric(sInvoiceText) Then
                                    If vb_Utils.IsModulus10(sInvoiceText) Then

                                    Else
                                        bAllOCR = False
                                    End If

                                Else
                                    bAllOCR = False
                                End If
                            Else
                                bAllOCR = False
                            End If

                        Next oInvoice
                        ' Each OCR number moves from the free text into Unique_Id, stored trimmed,
                        ' and the free text itself is removed. PayCode "301" and Structured mark
                        ' the payment as structured.
                        If bAllOCR Then
                            oPayment.PayCode = "301"
                            oPayment.Structured = True
                            For Each oInvoice In oPayment.Invoices
                                sInvoiceText = Trim(oInvoice.Freetexts.Item(1).Text)
                                oInvoice.Unique_Id = sInvoiceText
                                oInvoice.Freetexts.Remove(1)
                            Next oInvoice
                        End If

                    ElseIf InStr(1, sAccount, "/INNLAND FINLAND") > 0 Then
                        ' Hyphens are removed along with the marker, unlike the Swedish branches.
                        ' For example, "123-456/INNLAND FINLAND" becomes "123456".
                        sAccount = Replace$(Replace$(sAccount, "/INNLAND FINLAND", ""), "-", "")
                        oPayment.E_Account = sAccount
                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType

                    ElseIf InStr(1, sAccount, "INNLAND FINLAND") > 0 Then
                        sAccount = Replace$(Replace$(sAccount, "INNLAND FINLAND", ""), "-", "")
                        oPayment.E_Account = sAccount
                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType

                    ElseIf InStr(1, sAccount, "ACTAVIFI") > 0 Then
                        ' FINLAND
                        sAccount = Replace(Replace$(sAccount, "PELTEVEX", vbNullString), "-", vbNullString)
                        oPayment.E_Account = sAccount
                        ' The payment is forced to a Finnish domestic EUR payment with domestic
                        ' charges only. The account has "PELTEVEX" and hyphens removed.
                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.FinnishDomestic
                        oPayment.MON_ChargeMeDomestic = True
                        oPayment.MON_ChargeMeAbroad = False
                        oPayment.BANK_CountryCode = "FI"
                        oPayment.E_CountryCode = "FI"
                        oPayment.PayType = "D"
                        oPayment.MON_InvoiceCurrency = "EUR"
                        For Each oInvoice In oPayment.Invoices
                            For Each oFreeText In oInvoice.Freetexts
                                ' A free text starting with "*" is taken as the payment reference.
                                ' For example, "*  98765" gives Unique_Id "98765", the text is
                                ' emptied and PayCode becomes 301. Texts without the star are left
                                ' unchanged.
                                If Left$(oFreeText.Text, 1) = "*" Then
                                    oFreeText.Text = Mid$(oFreeText.Text, 2)
                                    oPayment.PayCode = 301
                                    oInvoice.Unique_Id = Trim$(oFreeText.Text)
                                    oFreeText.Text = ""
                                End If
                            Next
                        Next

                    ElseIf InStr(1, sAccount, "INDLAND DANMARK") > 0 Then
                        ' DENMARK
                        sAccount = Replace$(Replace$(sAccount, "INDLAND DANMARK", ""), "-", "")
                        oPayment.E_Account = sAccount
                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType
                        ' Denmark: the first free text of each invoice is then checked for a
                        ' FUK-style reference.
                        oPayment.PayType = "D"
                        ' XNET 22.09.2014
                        ' Treat strange use of FUK in free text
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.Freetexts.Count > 0 Then
                                ' A text that starts with "71", has trimmed length 25 and is
                                ' accepted by ValidateFI is split with SplitFI. Part 2, without
                                ' hyphens, becomes Unique_Id and part 1 replaces the receiver
                                ' account; then all of the invoice's free texts are emptied.
                                If Left$(oInvoice.Freetexts.Item(1).Text, 2) = "71" And Len(Trim$(oInvoice.Freetexts.Item(1).Text)) = 25 Then
                                    If bb_utils.ValidateFI(Trim$(oInvoice.Freetexts.Item(1).Text), sInvoiceText, sBIC, sIBAN, valdeNia.BabelFiles.FileType.Finnish_FUK, sErrorText, False) Then
                                        oInvoice.Unique_Id = Replace(bb_utils.SplitFI(Trim$(oInvoice.Freetexts.Item(1).Text), 2), "-", "")
                                        oPayment.E_Account = Replace(bb_utils.SplitFI(Trim$(oInvoice.Freetexts.Item(1).Text), 1), "-", "")
                                        oPayment.PayCode = "301"
                                        'Remove freetext
                                        For Each oFreeText In oInvoice.Freetexts
                                            oFreeText.Text = ""
                                        Next
                                    End If

                                ElseIf Left$(oInvoice.Freetexts.Item(1).Text, 1) = "*" Then
                                    ' With a leading "*", only the text after the star is
                                    ' validated. Unique_Id, however, receives the whole first free
                                    ' text including the star, and that text is kept.
                                    If bb_utils.ValidateFI(Mid(Trim$(oInvoice.Freetexts.Item(1).Text), 2), sInvoiceText, sBIC, sIBAN, valdeNia.BabelFiles.FileType.Finnish_FUK, sErrorText, False) Then
                                        oInvoice.Unique_Id = oInvoice.Freetexts.Item(1).Text
                                        oPayment.PayCode = "301"
                                    End If
                                End If
                            End If
                        Next
                        
                    Else ' Do not treat paytype D here as it will treat dnbnor accounts as IBAN
                        ' Cleared first so that a "D" payment, which skips the block below, also
                        ' skips the name scan.
                        bOK = False
                        If oPayment.PayType <> "D" Then

                            ' IBAN
                            If Len(sAccount) = 35 Then
                                bOK = True
                            Else
                                bOK = False
                            End If

                            ' Same split as in TreatEvtafen. A sort code additionally marks the
                            ' payment domestic with pay type "M", DnBNORTBIPayType "ACH" and
                            ' account country "GB".
                            If Len(sAccount) > 8 Then
                                'Check if we have SC, FW or BL
                                Select Case Mid$(sAccount, 8, 2)
                                    Case "SC"
                                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                        oPayment.BANK_BranchNo = Mid$(sAccount, 10, 6)
                                        oPayment.E_Account = Mid$(sAccount, 16)
                                        oPayment.BANK_I_Domestic = True
                                        oPayment.PayType = "M"
                                        oPayment.DnBNORTBIPayType = "ACH"
                                        oPayment.BANK_AccountCountryCode = "GB"

                                    Case "FW"
                                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
                                        oPayment.BANK_BranchNo = Mid$(sAccount, 10, 9)
                                        oPayment.E_Account = Mid$(sAccount, 19)
                                        ' PayType is set in Clearing-routine
                                        ' 04.03.2019 - don't change, as we have no country code

                                    Case "BL"
                                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.IBAN
                                        oPayment.BANK_BranchNo = Mid$(sAccount, 10, 8)
                                        oPayment.E_Account = Mid$(sAccount, 18)
                                        ' PayType is set in Clearing-routine

                                    Case Else
                                        'Unknown
                                        If Mid$(sAccount, 7, 2) <> "//" Then
                                            ' In the fallback, a "//" at characters 7-8 is skipped
                                            ' as well, so "ABCDEF//12345" and "ABCDEF12345" both
                                            ' give "12345".
                                            oPayment.E_Account = Mid$(sAccount, 7)
                                        Else
                                            oPayment.E_Account = Mid$(sAccount, 9)
                                        End If
                                End Select
                            End If
                        End If
                        ' As in TreatEvtafen, only a received account of exactly 35 characters
                        ' lets leading name digits move into the account.
                        If bOK Then
                            'Remove account from name, useful when handling BC-files
                            iPos = 0
                            For Counter = 1 To Len((oPayment.E_Name))
                                CharValue = Asc(Mid$(oPayment.E_Name, Counter, 1))
                                If CharValue > 47 And CharValue < 58 Then
                                    iPos = iPos + 1
                                Else
                                    Exit For
                                End If
                            Next Counter
                            If iPos > 0 Then
                                oPayment.E_Account = oPayment.E_Account & Left(oPayment.E_Name, iPos)
                                oPayment.E_Name = Mid$(oPayment.E_Name, iPos + 1)
                            End If
                        End If
                    End If

                    ' DELETE *-marks from Invoice
                    For Each oInvoice In oPayment.Invoices
                        For Each oFreeText In oInvoice.Freetexts
                            ' Applies to every payment whichever branch was taken. For example,
                            ' "*1234#note" becomes "*1234": the text is cut before the first "#"
                            ' and the star stays.
                            If Left(oFreeText.Text, 1) = "*" And InStr(oFreeText.Text, "#") > 0 Then
                                oFreeText.Text = Left(oFreeText.Text, InStr(oFreeText.Text, "#") - 1)
                            End If
                        Next
                    Next
                Next oPayment
            Next oBatch

        Next oBabelFile

        Return True

' Reached only through On Error; normal completion leaves at Return True above.
ErrorTreatEvtafenTBI:

        Err.Raise(Err.Number, "ErrorTreatEvtafenTBI", Err.Description)
        Return False
    End Function


End Module
