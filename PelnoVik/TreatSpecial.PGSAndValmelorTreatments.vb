' Rewrites imported payments in place before export, with one routine per customer setup. Each
' routine walks every file, batch and payment in the collection and resets account, routing, name,
' address, currency, charge and reference fields. Four routines touch only payments whose
' StatusCode is 0. The UK salary routine also splits each batch in two, one part holding the
' payments it marked "S" and a copy holding the rest, and then reindexes the collection. Two
' private writers emit quoted, space-separated voucher lines to a text stream: the header writer
' runs first, then the line writer once per voucher line.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports valdeNia

Partial Module TreatSpecial


#Region "VALMELOR UK projects"
    ''' <summary>
    ''' Open D-type payments are cut down to a short domestic form in GBP, with no address and
    ''' cleaned free text. Any other open payment whose beneficiary SWIFT code is usable is routed
    ''' by SWIFT instead of branch number. Always returns True.
    ''' </summary>
    Public Function TreatPGSUK(ByRef oBabelFiles As BabelFiles) As Boolean

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.StatusCode = 0 Then

                        ' Only one leading slash is removed, so "/12345678" becomes "12345678" and
                        ' "//1" becomes "/1". An empty account fails the test and is left as it
                        ' is.
                        If VB.Left$(oPayment.E_Account, 1) = "/" Then
                            oPayment.E_Account = VB.Right(oPayment.E_Account, Len(oPayment.E_Account) - 1)
                        End If

                        If oPayment.PayType = "D" Then
                            ' Max 18 char of C-name (D-type);
                            oPayment.E_Name = VB.Left(oPayment.E_Name, 18)
                            ' All three address lines are blanked, so the D-type payment carries
                            ' only the 18-character name.
                            oPayment.E_Adr1 = ""
                            oPayment.E_Adr2 = ""
                            oPayment.E_Adr3 = ""
                            'Remove FAKT.NR: in freetext
                            For Each oInvoice In oPayment.Invoices
                                ' Each invoice takes the payment's own reference, overwriting
                                ' whatever reference it had.
                                oInvoice.REF_Own = oPayment.REF_Own
                                For Each oFreeText In oInvoice.Freetexts
                                    ' Every occurrence of the marker is removed, not just a
                                    ' leading one, and the result is trimmed, so "FAKT.NR: 1234"
                                    ' becomes "1234".
                                    oFreeText.Text = Trim(Replace(oFreeText.Text, "FAKT.NR:", ""))
                                Next
                            Next
                            'Set as GBP
                            oPayment.MON_TransferCurrency = "GBP"
                            ' Both currencies are overwritten with GBP whatever they were, and no
                            ' amount is converted.
                            oPayment.MON_InvoiceCurrency = "GBP"

                        Else
                            ' A SWIFT code longer than five characters replaces branch routing.
                            ' Shorter or empty codes leave the existing branch number and type
                            ' untouched.
                            If Len(oPayment.BANK_SWIFTCode) > 5 Then
                                oPayment.BANK_BranchNo = ""
                                oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatPGSUK = True

    End Function
    
#End Region

#Region "VALMELOR Norway projects"

    Public Function TreatPGSNO_UK_Salary(ByRef oBabelFiles As BabelFiles) As Boolean
        Dim sMyIBAN As String
        Dim sCountry As String
        Dim lPayCounter As Integer = 0
        ' new UK-batch for local payments
        Dim oNewBatchIN As Batch, oNewBatch As Batch
        Dim lNewBatchCounter As Integer
        Dim lBatchCounter As Integer
        Dim lPaymentCounter As Integer
        Dim i As Integer, lCounter As Integer

        'Check UK local payments.
        For Each oBabelFile In oBabelFiles
            lCounter = oBabelFile.Batches.Count
            For i = 1 To lCounter
                oBatch = oBabelFile.Batches.Item(i)
                lBatchCounter = i
                For Each oPayment In oBatch.Payments
                    If oPayment.StatusCode = 0 Then
                        If oPayment.BANK_CountryCode = "UK" Then
                            oPayment.BANK_CountryCode = "GB"
                            oPayment.E_CountryCode = "GB"
                        End If

                        If VB.Left$(oPayment.E_Account, 1) = "/" Then
                            oPayment.E_Account = VB.Right(oPayment.E_Account, Len(oPayment.E_Account) - 1)
                        End If
                        ' ExtraD3 keeps the account after slash removal but before a GB IBAN is
                        ' cut down to its last 8 characters.
                        oPayment.ExtraD3 = oPayment.E_Account

                        sMyIBAN = ""
                        ' The ordering account's SWIFT code comes back in sMyIBAN. Characters 5-6
                        ' of a BIC are its country, so "ABCDNOKK" gives "NO". An empty result
                        ' leaves the country empty.
                        FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sMyIBAN, True, "", "")
                        sCountry = VB.Mid$(sMyIBAN, 5, 2)
                        oPayment.I_CountryCode = sCountry
                        oPayment.BANK_I_SWIFTCode = sMyIBAN
                        oPayment.BANK_I_BranchType = BabelFiles.BankBranchType.SWIFT


                        ' The counter runs across all files and batches and is never reset per
                        ' batch.
                        lPayCounter = lPayCounter + 1

                        'Replace REF_Own = 0000000000 with date and counter
                        If Trim(oPayment.REF_Own) = "0000000000" Then
                            ' An all-zero reference is replaced by the date string plus the
                            ' counter padded to five digits, so the 7th open payment gets the date
                            ' followed by "00007".
                            oPayment.REF_Own = DateToString(System.DateTime.Today) & PadLeft(Trim(Str(lPayCounter)), 5, "0")
                        End If

                        ' Find out if the payment is a UK local
                        ' GB-accounts in GBP which are not valid IBANs are rejected
                        If (Left$(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP") _
                            And Not IsIBANNumber(oPayment.E_Account, True, False, "") Then
                            ' A GB account in GBP that fails the IBAN check is rejected: it is
                            ' marked exported, given status 20, and the file is flagged. Its
                            ' PayType is left as it was, so the split below places it by that
                            ' value.
                            oPayment.Exported = True
                            oPayment.StatusCode = "20"
                            oBabelFile.RejectsExists = True

                        ElseIf (Left$(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP") _
                            And IsIBANNumber(oPayment.E_Account, True, False, "") Then
                            ' A valid GB IBAN is split into its parts. For
                            ' "GB00XXXX11223312345678", characters 9-14 give sort code "112233"
                            ' and the last 8 give account "12345678".
                            oPayment.PayType = "S"
                            oPayment.DnBNORTBIPayType = "SAL"
                            oPayment.BANK_BranchNo = VB.Mid$(oPayment.E_Account, 9, 6)
                            oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                            oPayment.E_Account = VB.Right$(oPayment.E_Account, 8)
                            oPayment.BANK_AccountCountryCode = "GB"
                            ' Max 18 char of Name on salary payments
                            oPayment.E_Name = VB.Left(oPayment.E_Name, 18)
                            oPayment.E_Adr1 = ""
                            oPayment.E_Adr2 = ""
                            oPayment.E_Adr3 = ""
                            ' Invoices take the trimmed payment reference. An invoice without any
                            ' free text gets a single "WAGES" line so the salary line is never
                            ' blank.
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.REF_Own = Trim(oPayment.REF_Own)
                                If oInvoice.Freetexts.Count = 0 Then
                                    oFreeText = oInvoice.Freetexts.Add("")
                                    oFreeText.Text = "WAGES"
                                End If
                            Next

                            oPayment.BANK_I_Domestic = True
                            ' global payments
                        Else
                            ' Everything that is not a GB account in GBP goes out as an
                            ' international GEN payment with domestic-side charges only. The
                            ' account country is taken from characters 5-6 of the beneficiary
                            ' SWIFT code.
                            oPayment.PayType = "I"
                            oPayment.DnBNORTBIPayType = "GEN"
                            oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT
                            ' 17.03.2015 - NO to UK - use Domestic
                            oPayment.MON_ChargeMeDomestic = True
                            oPayment.MON_ChargeMeAbroad = False
                            oPayment.BANK_AccountCountryCode = VB.Mid$(oPayment.BANK_SWIFTCode, 5, 2)
                            oPayment.BANK_BranchNo = ""
                            oPayment.BANK_I_Domestic = False
                        End If
                    End If

                Next oPayment
                ' Every batch is copied and the copy is appended, even when it holds no "S"
                ' payments. The loops below leave only "S" payments in the original and only
                ' non-"S" payments in the copy, so either part can end up empty.
                oNewBatchIN = oBabelFile.Batches.Item(lBatchCounter)
                ' copy the object to begin with
                oNewBatch = New Batch
                CopyBatchObject(oNewBatchIN, oNewBatch)
                oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)
                lNewBatchCounter = oNewBatch.Index
                'delete everything but UK's;
                For lPaymentCounter = oBabelFile.Batches.Item(lBatchCounter).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches.Item(lBatchCounter).Payments.Item(lPaymentCounter)
                    ' remove all except UK's
                    If oPayment.PayType <> "S" Then
                        oBabelFile.Batches.Item(lBatchCounter).Payments.Remove(lPaymentCounter)
                    End If
                Next lPaymentCounter
                ' remove all UK's
                For lPaymentCounter = oBabelFile.Batches.Item(lNewBatchCounter).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches.Item(lNewBatchCounter).Payments.Item(lPaymentCounter)
                    If oPayment.PayType = "S" Then
                        oBabelFile.Batches.Item(lNewBatchCounter).Payments.Remove(lPaymentCounter)
                    End If
                Next lPaymentCounter
            Next i
        Next
        ' The collection is reindexed because batches were added and payments removed above.
        oBabelFiles.MATCH_ReindexCollection(True)
        TreatPGSNO_UK_Salary = True

    End Function

    ''' <summary>
    ''' Open payments with a SWIFT code longer than five characters are routed by SWIFT. Charges
    ''' default to both sides, except for banks in SEPA countries, where only domestic charges are
    ''' taken. Always returns True.
    ''' </summary>
    Public Function TreatPGSNO_Other_Salary(ByRef oBabelFiles As BabelFiles) As Boolean

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.StatusCode = 0 Then

                        If Len(oPayment.BANK_SWIFTCode) > 5 Then
                            oPayment.BANK_BranchNo = ""
                            oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT
                        End If

                        oPayment.MON_ChargeMeAbroad = True
                        oPayment.MON_ChargeMeDomestic = True

                        ' IsSEPACountry overrides the default set just above, so the order of
                        ' these two steps matters.
                        If IsSEPACountry(oPayment.BANK_CountryCode) Then
                            oPayment.MON_ChargeMeAbroad = False
                            oPayment.MON_ChargeMeDomestic = True
                        End If

                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatPGSNO_Other_Salary = True

    End Function
#End Region

#Region "VALMELOR Norways Arrow projects"
    ''' <summary>
    ''' Open D-type payments in GBP, or with no currency, become UK ACH payments with sort-code
    ''' routing. Every other open payment, including D-types in other currencies, becomes an
    ''' international GEN payment.
    ''' </summary>
    Public Function TreatVALMELOR_Arrow(ByRef oBabelFiles As BabelFiles) As Boolean
        Dim sMyIBAN As String
        Dim sCountry As String

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.StatusCode = 0 Then

                        If VB.Left$(oPayment.E_Account, 1) = "/" Then
                            oPayment.E_Account = VB.Right(oPayment.E_Account, Len(oPayment.E_Account) - 1)
                        End If

                        If oPayment.PayType = "D" _
                            And (oPayment.MON_InvoiceCurrency = "GBP" _
                            Or EmptyString(oPayment.MON_InvoiceCurrency)) Then

                            oPayment.PayType = "M"
                            oPayment.DnBNORTBIPayType = "ACH"

                            ' changed 30.04.2012 - IsIBANNumber returns -1 for True instead of 1
                            If IsIBANNumber(oPayment.E_Account, True, True, "") = -1 Then
                                oPayment.BANK_BranchNo = VB.Mid$(oPayment.E_Account, 9, 6)
                                oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                                oPayment.E_Account = VB.Right$(oPayment.E_Account, 8)
                                oPayment.E_CountryCode = "GB"
                            Else
                                oPayment.E_CountryCode = "GB"
                                oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                                ' A non-IBAN account shorter than 8 characters is left-padded with
                                ' zeros, so "123456" becomes "00123456". Longer accounts are kept
                                ' unchanged.
                                If Len(Trim$(oPayment.E_Account)) < 8 Then
                                    oPayment.E_Account = PadLeft(Trim$(oPayment.E_Account), 8, "0")
                                End If

                            End If

                            ' The ordering bank's SWIFT code and country are looked up only for
                            ' ACH payments, in the same way as in the salary routine.
                            sMyIBAN = ""
                            FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sMyIBAN, True, "", "")
                            sCountry = VB.Mid$(sMyIBAN, 5, 2)
                            oPayment.I_CountryCode = sCountry
                            oPayment.BANK_I_SWIFTCode = sMyIBAN
                            oPayment.BANK_I_BranchType = BabelFiles.BankBranchType.SWIFT
                            ' Max 18 char of C-name (D-type);
                            oPayment.E_Name = Left(oPayment.E_Name, 18)
                            oPayment.E_Adr1 = ""
                            oPayment.E_Adr2 = ""
                            oPayment.E_Adr3 = ""
                            'Remove FAKT.NR: in freetext
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.REF_Own = Trim(oPayment.REF_Own)
                                For Each oFreeText In oInvoice.Freetexts
                                    oFreeText.Text = Trim(Replace(oFreeText.Text, "FAKT.NR:", ""))
                                Next
                            Next
                            'Set as GBP
                            oPayment.MON_TransferCurrency = "GBP"
                            oPayment.MON_InvoiceCurrency = "GBP"
                        Else
                            oPayment.PayType = "I"
                            oPayment.DnBNORTBIPayType = "GEN"
                        End If

                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatVALMELOR_Arrow = True

    End Function

#End Region

#Region "VALMELOR Norway Treasury projects"
    ''' <summary>
    ''' Every payment is processed, whatever its status. Any runtime error jumps to errCreateFile,
    ''' which returns False and leaves the payments already changed as they are.
    ''' </summary>
    Public Function TreatVALMELORTreasury(ByRef oBabelFiles As BabelFiles) As Boolean

        On Error GoTo errCreateFile


        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' An account of exactly 8 characters after trimming that starts with "628" is
                    ' marked non-domestic. Leading spaces make the prefix test fail. All other
                    ' payments are domestic, and each of their invoices gets state bank code 79
                    ' and its text.
                    If Left$(oPayment.I_Account, 3) = "628" And Len(Trim$(oPayment.I_Account)) = 8 Then
                        oPayment.BANK_I_Domestic = False
                    Else
                        oPayment.BANK_I_Domestic = True
                        ' 02.05.2016
                        ' Add STATEBANK_Code for domestic payments as well
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.STATEBANK_Code = "79"
                            oInvoice.STATEBANK_Text = "Andre finansinvesteringer"
                        Next oInvoice
                    End If
                    ' Must always be "Something". Set as high priority
                    oPayment.Priority = True
                    ' if NOK - PayCode could lead to PG-account. Remove.
                    If oPayment.MON_InvoiceCurrency <> "NOK" Then
                        ' Only non-NOK payments get PayCode 406. NOK payments keep the code they
                        ' came with.
                        oPayment.PayCode = "406"
                    End If
                    oPayment.DnBNORTBIPayType = "GEN"
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatVALMELORTreasury = True

        Exit Function

errCreateFile:

        TreatVALMELORTreasury = False

    End Function
#End Region

#Region "XOR-files"
    ''' <summary>
    ''' Only I-type payments are converted to domestic D-type. For example, Adr2 "0150 OSLO" gives
    ''' zip "0150", the city is copied from Adr3, Adr2 is cleared and Adr3 is kept. Always returns
    ''' True.
    ''' </summary>
    Public Function TreatXOR(ByRef oBabelFiles As BabelFiles) As Boolean

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.PayType = "I" Then
                        ' set all as a D-type domestic norwegian payment
                        oPayment.PayType = "D"

                        oPayment.E_Zip = Left(oPayment.E_Adr2, 4)
                        oPayment.E_City = oPayment.E_Adr3
                        oPayment.E_Adr2 = ""
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatXOR = True

    End Function
#End Region

#Region "GARRALIX-files"
    ''' <summary>
    ''' Every payment is processed, whatever its status. The routine replaces "@" with "Ø" and "$"
    ''' with "Å" in name, address and city, then repairs the zip code. For "KN", a birth number
    ''' differing from the account is copied to the organisation number. The result is always True.
    ''' </summary>
    Public Function TreatGARRALIX(ByRef oBabelFiles As BabelFiles, ByRef sSpecial As String) As Boolean

        Dim bReturnValue As Boolean = True
        Dim sTmp As String

        '27.05.2020 - Replace special letters
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    oPayment.E_Name = Replace(Replace(oPayment.E_Name, "@", "Ø", , , CompareMethod.Text), "$", "Å", , , CompareMethod.Text)
                    oPayment.E_Adr1 = Replace(Replace(oPayment.E_Adr1, "@", "Ø", , , CompareMethod.Text), "$", "Å", , , CompareMethod.Text)
                    oPayment.E_Adr2 = Replace(Replace(oPayment.E_Adr2, "@", "Ø", , , CompareMethod.Text), "$", "Å", , , CompareMethod.Text)
                    oPayment.E_Adr3 = Replace(Replace(oPayment.E_Adr3, "@", "Ø", , , CompareMethod.Text), "$", "Å", , , CompareMethod.Text)
                    oPayment.E_City = Replace(Replace(oPayment.E_City, "@", "Ø", , , CompareMethod.Text), "$", "Å", , , CompareMethod.Text)

                    'Only one of the NI files from GARRALIX has a bad Zipcode
                    If oPayment.E_Zip = "0000" And Not EmptyString(oPayment.E_City) And vbIsNumeric(Left(oPayment.E_City, 4), "") Then
                        oPayment.E_Zip = Left(oPayment.E_City, 4)
                        oPayment.E_City = Trim(Mid(oPayment.E_City, 5))
                    End If
                    ' With no zip and no city, a numeric start of Adr2 is moved to zip and city
                    ' and Adr2 is cleared. If a city already exists, nothing changes.
                    If oPayment.E_Zip = "" And Not EmptyString(oPayment.E_Adr2) And vbIsNumeric(Left(oPayment.E_Adr2, 4), "") Then
                        If oPayment.E_City = "" Then
                            oPayment.E_Zip = Left(oPayment.E_Adr2, 4)
                            oPayment.E_City = Trim(Mid(oPayment.E_Adr2, 5))
                            oPayment.E_Adr2 = ""
                        End If
                    End If
                    If oPayment.E_Zip = "0000" And Not EmptyString(oPayment.E_Adr2) And vbIsNumeric(Left(oPayment.E_Adr2, 4), "") Then
                        If oPayment.E_City = "" Then
                            oPayment.E_Zip = Left(oPayment.E_Adr2, 4)
                            oPayment.E_City = Trim(Mid(oPayment.E_Adr2, 5))
                            oPayment.E_Adr2 = ""
                        End If
                    End If

                    '27.05.2020 - end replace

                    If sSpecial = "KN" Then
                        ' 17.08.2016
                        ' Must check wether a GARRALIX supplier has birthnumber as Accountno
                        ' Will do so by exporting GARRALIX E_Account as marked, and let BB import it again.
                        ' Will have E_ACCOUNT exported = E:\"E_Account" (Marked) in PelnoVik
                        ' During reimport, it will fill the field OrgNo
                        sTmp = ExtractBirthNumber(oPayment)
                        ' The organisation number is set only when a non-empty value differs from
                        ' the account. An equal value leaves e_OrgNo as it was.
                        If Not EmptyString(sTmp) Then
                            If sTmp <> oPayment.E_Account Then
                                ' Fill orgNo also
                                oPayment.e_OrgNo = sTmp
                            Else
                                ' same accounts, ignore (if copy, new information may be in Excel)
                                sTmp = sTmp
                            End If
                        End If
                        ' 17.08.2016

                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile


        TreatGARRALIX = bReturnValue

    End Function

    ''' <summary>
    ''' This writes the batch line with the date and "CREMUL", followed by the debit voucher column
    ''' header. The credit header is written per line by WritePridaliaVismaString.
    ''' </summary>
    Private Function WritePridaliaVismaHeader(ByRef oFile As Scripting.TextStream, ByRef sDate As String) As Boolean
        Dim sText As String = ""

        ' Each value is wrapped in Chr(34) double quotes and separated by single spaces. sDate is
        ' written exactly as passed in.
        sText = "@WaBnd (ValDt,Descr)"
        oFile.WriteLine(sText)

        sText = Chr(34) & sDate & Chr(34) & " " & Chr(34) & "CREMUL" & Chr(34)
        oFile.WriteLine(sText)

        sText = "@WaVo (VoNo,VoDt,Txt,VoTp,Cur,ExRt,CurAm,Am,DbAcNo,DbTrnCL,DbTxCd,DbAcCL,R1,R8,R3)"
        oFile.WriteLine(sText)

    End Function

    Private Function WritePridaliaVismaString(ByRef oFile As Scripting.TextStream, ByRef aAcc(,) As String, ByRef sDate As String, ByRef sREF As String, ByRef lAmount As Integer, ByRef i As Short, ByRef sVoucherNo As String, ByRef iAccIndex As Short) As Boolean
        Dim sText As String
        Dim sAmount As String

        ' A negative amount first writes a credit column header. A positive line therefore falls
        ' under the latest header, either the debit header from WritePridaliaVismaHeader or an
        ' earlier credit header.
        If lAmount < 0 Then
            ' write a new credit header line
            sText = "@WaVo (VoNo,VoDt,Txt,VoTp,Cur,ExRt,CurAm,Am,CrAcNo,CrTrnCL,CrTxCd,CrAcCL,R1,R8,R3)"
            oFile.WriteLine(sText)
        End If

        ' The amount is in hundredths and its sign is dropped, so direction comes only from the
        ' header. 12300 gives "123.00", and 12350 gives "123.5", with any locale comma turned into
        ' a dot and no trailing zero added.
        If (lAmount / 100) = Int(lAmount / 100) Then
            sAmount = Trim(Str(Math.Abs(lAmount) / 100)) & ".00"
        Else
            sAmount = Replace(Math.Abs(lAmount) / 100, ",", ".")
        End If
        sText = ""
        sText = sText & Chr(34) & sVoucherNo & Chr(34) & " " ' VoNo
        sText = sText & Chr(34) & sDate & Chr(34) & " " ' VoDate
        sText = sText & Chr(34) & sREF & Chr(34) & " " 'Txt
        sText = sText & Chr(34) & "1" & Chr(34) & " " ' VoTp (Bilagstypekode - 1 = bilag med en konteringslinje')
        sText = sText & Chr(34) & Chr(34) & " " ' Cur
        sText = sText & Chr(34) & Chr(34) & " " ' ExRt
        sText = sText & Chr(34) & Chr(34) & " " ' CurAm
        sText = sText & Chr(34) & sAmount & Chr(34) & " " ' Am
        ' aAcc(iAccIndex, i) is sliced by position: characters 1-5 are the account number, 6-9 are
        ' R1, 10-14 are R8 and 15-17 are R3. Short strings give empty fields.
        sText = sText & Chr(34) & VB.Left(aAcc(iAccIndex, i), 5) & Chr(34) & " " ' CrAcNo
        ' The transaction class, tax code and account class are written as the fixed values "0",
        ' "0" and "3" on every line, under either header.
        sText = sText & Chr(34) & "0" & Chr(34) & " " ' CrTrnCL  
        sText = sText & Chr(34) & "0" & Chr(34) & " " ' CrTxCd
        sText = sText & Chr(34) & "3" & Chr(34) & " "  'CrAcCl, debet='3'   Kreditt='4' 
        sText = sText & Chr(34) & Mid(aAcc(iAccIndex, i), 6, 4) & Chr(34) & " " ' R1
        sText = sText & Chr(34) & Mid(aAcc(iAccIndex, i), 10, 5) & Chr(34) & " " 'R8
        sText = sText & Chr(34) & Mid(aAcc(iAccIndex, i), 15, 3) & Chr(34) & " " 'R3
        sText = sText & ""
        oFile.WriteLine(sText)

    End Function

#End Region

End Module
