Option Compare Text
Option Strict Off
Option Explicit On
Partial Public Class Payment

  ''' <summary>
  ''' Spreads the payment's account amount over its invoices in proportion to each invoice amount,
  ''' in whole units, so that the invoice account amounts add up to the payment's account amount.
  ''' Always returns True.
  ''' </summary>
  Private Function AddAccountAmountOnInvoice() As Boolean
    Dim oInvoice As Invoice
    Dim nMON_AccountSum As Double
    Dim nMON_AccountSum2 As Double
    Dim nFactor As Double
    Dim nDifference As Double
    Dim nCounter As Integer
    Dim nCounter2 As Integer

    ' Full payment
    If nMON_AccountAmount = nMON_InvoiceAmount Then
      ' Reached only when the two totals are exactly equal as Doubles. Each invoice then takes its
      ' own invoice amount unchanged.
      For Each oInvoice In Me.Invoices
        oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
      Next oInvoice
    Else
      ' A zero total on either side leaves the invoice account amounts as they were. This also
      ' avoids dividing by a zero invoice total.
      If nMON_InvoiceAmount = 0 Then
        'Do not calculate
      ElseIf nMON_AccountAmount = 0 Then
        'Do not calculate
      Else
        ' Use the fraction of the reduction on each invoice, rounded to 0 decimals
        For Each oInvoice In Me.Invoices
          ' Example: three invoices of 100 give an invoice total of 300. With an account amount of
          ' 200, each share is 200 * 1/3 = 66.67, rounded to 67. The shares sum to 201, so the
          ' difference is -1. Math.Round rounds midpoints to even by default, so 0.5 becomes 0 and
          ' 1.5 becomes 2.
          nFactor = oInvoice.MON_InvoiceAmount / nMON_InvoiceAmount
          oInvoice.MON_AccountAmount = System.Math.Round(nMON_AccountAmount * nFactor, 0)
          nMON_AccountSum = oInvoice.MON_AccountAmount + nMON_AccountSum
        Next oInvoice
        nMON_AccountSum2 = nMON_AccountAmount - nMON_AccountSum
        nCounter = 0
        ' Spread the rounding difference on the final invoices
        nDifference = System.Math.Abs(nMON_AccountSum2)
        ' Each unit of difference goes to the next invoice, in collection order from item 1, whose
        ' MATCH_Final is set. Non-final invoices are passed over without using up a unit, and no
        ' invoice gets more than one unit. In the example above, the first final invoice drops to
        ' 66.
        For nCounter2 = 1 To CInt(nDifference)
          If nCounter >= Me.Invoices.Count Then Exit For
          nCounter = nCounter + 1
          If Me.Invoices.Item(nCounter).MATCH_Final Then
            If nMON_AccountSum2 < 0 Then
              Me.Invoices.Item(nCounter).MON_AccountAmount = Me.Invoices.Item(nCounter).MON_AccountAmount - 1
            Else
              Me.Invoices.Item(nCounter).MON_AccountAmount = Me.Invoices.Item(nCounter).MON_AccountAmount + 1
            End If
          Else
            ' Lowering the For counter repeats this unit on the next invoice. The upper bound of a
            ' VB For loop is evaluated only once, so it does not change.
            nCounter2 = nCounter2 - 1
          End If
        Next nCounter2
      End If
    End If

    oInvoice = Nothing
    AddAccountAmountOnInvoice = True

  End Function
  ''' <summary>
  ''' Copies each invoice's transferred amount into its local amount with no exchange rate applied.
  ''' </summary>
  Private Function AddLocalAmountOnInvoice() As Boolean
    Dim oInvoice As Invoice

    ' The local amount of the InvoiceClass in CURRENCY of THE CLIENT (pays if outgoing)
    ' The local amount of the PaymentClass in CURRENCY of THE BANK (reseives (incoming))
    For Each oInvoice In Me.Invoices
      oInvoice.MON_LocalAmount = oInvoice.MON_TransferredAmount
    Next oInvoice

  End Function

  ''' <summary>
  ''' Sets the local amount from the transferred amount and the local exchange rate, rounded to
  ''' whole units. A rate of zero or less keeps any local amount already set. Always returns True.
  ''' </summary>
  Private Function AddLocalAmountOnPayment() As Boolean
    ' The local amount of the PaymentClass in CURRENCY of THE BANK (reseives (incoming))

    If nMON_LocalExchRate > 0 Then
      ' The product is divided by the unit that FindValutaUnit gives for the transfer currency.
      ' Example: 1000 transferred at a rate of 850 with a unit of 100 gives 1000 * 850 / 100 =
      ' 8500.
      nMON_LocalAmount = System.Math.Round(nMON_TransferredAmount * nMON_LocalExchRate / bb_utils.FindValutaUnit(sMON_TransferCurrency, 1), 0)
    Else
      ' Do not recalculate
    End If

    AddLocalAmountOnPayment = True

  End Function

  ''' <summary>
  ''' Sets every field to its empty default. Most flags start False, but bMON_ChargeMeDomestic,
  ''' bBANK_I_Domestic and bProfileInUse start True. Dates start at 1 January 1990. The difference
  ''' and discount account types, nUnique_PaymentID and nPaymentCounter start at -1 rather than 0.
  ''' </summary>
  Private Sub Class_Initialize_Renamed()
    oInvoices = New Invoices
    sStatusCode = "00"
    sStatusText = ""
    bCancel = False
    sPayment_ID = ""
    dDate_Payment = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
    dDATE_Initiated = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
    nMON_TransferredAmount = 0
    bAmountSetInvoice = False
    bAmountSetTransferred = False
    sMON_TransferCurrency = ""
    sREF_Own = ""
    sPayment_ID = ""
    sREF_Bank1 = ""
    sREF_Bank2 = ""
    sREF_MessageID = ""
    sFormatType = ""
    sE_Account = ""
    sE_AccountPrefix = ""
    sE_AccountSuffix = ""
    eE_AccountType = BabelFiles.AccountType.NoAccountType
    sE_Name = ""
    sE_OrgNo = ""
    sE_Social_Security_Number = ""
    sE_Adr1 = ""
    sE_Adr2 = ""
    sE_Adr3 = ""
    sE_Zip = ""
    sE_City = ""
    sE_CountryCode = ""
    dDATE_Value = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
    bPriority = False
    sI_Client = ""
    sText_E_Statement = ""
    sText_I_Statement = ""
    eCheque = BabelFiles.ChequeType.noCheque
    bToOwnAccount = False
    sPayCode = ""
    sPayType = ""
    bPayTypeSetInImport = False
    sDnBNORTBIPayType = ""
    sI_Account = ""
    eI_AccountType = BabelFiles.AccountType.NoAccountType
    sI_Name = ""
    sI_Adr1 = ""
    sI_Adr2 = ""
    sI_Adr3 = ""
    sI_Zip = ""
    sI_City = ""
    sI_CountryCode = ""
    bStructured = False
    sVB_ClientNo = ""
    sExtraD1 = ""
    sExtraD2 = ""
    sExtraD3 = ""
    sExtraD4 = ""
    sExtraD5 = ""
    nMON_LocalAmount = 0
    sMON_LocalCurrency = ""
    nMON_AccountAmount = 0
    sMON_AccountCurrency = ""
    sMON_CreditAccountCurrency = ""
    nMON_InvoiceAmount = 0
    sMON_InvoiceCurrency = ""
    nMON_OriginallyPaidAmount = 0
    sMON_OriginallyPaidCurrency = ""
    nMON_EuroAmount = 0
    nMON_AccountExchRate = 0
    nMON_LocalExchRate = 0
    bMON_LocalExchRateSet = False
    nMON_EuroExchRate = 0
    nMON_ChargesAmount = 0
    nMON_ChargesAmountAbroad = 0
    sMON_ChargesCurrency = ""
    bMON_ChargeMeDomestic = True
    bMON_ChargeMeAbroad = False
    nERA_ExchRateAgreed = 0
    sERA_DealMadeWith = ""
    dERA_Date = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
    nFRW_ForwardContractRate = 0
    sFRW_ForwardContractNo = ""
    sNOTI_NotificationMessageToBank = ""
    sNOTI_NotificationType = ""
    iNOTI_NotificationParty = 0
    sNOTI_NotificationAttention = ""
    sNOTI_NotificationIdent = ""
    sBANK_SWIFTCode = ""
    eBANK_BranchType = BabelFiles.BankBranchType.NoBranchType
    sBANK_BranchNo = ""
    sBANK_Name = ""
    sBANK_Adr1 = ""
    sBANK_Adr2 = ""
    sBANK_Adr3 = ""
    sBANK_CountryCode = ""
    sBANK_AccountCountryCode = ""
    sBANK_SWIFTCodeCorrBank = ""
    eBANK_BranchTypeCorrBank = BabelFiles.BankBranchType.NoBranchType
    sBANK_BranchNoCorrBank = ""
    sBANK_NameAddressCorrBank1 = ""
    sBANK_NameAddressCorrBank2 = ""
    sBANK_NameAddressCorrBank3 = ""
    sBANK_NameAddressCorrBank4 = ""
    sBANK_CountryCodeCorrBank = ""
    sBANK_I_SWIFTCode = ""
    eBANK_I_BranchType = BabelFiles.BankBranchType.NoBranchType
    bBANK_I_Domestic = True
    sExtraI1 = ""
    sExtraI2 = ""
    sExtraI3 = ""
    bProfileInUse = True
    iImportFormat = 0
    ePaymentMethod = BabelFiles.PaymentMethod.Not_Specified
    bExported = False
    eMATCH_Matched = BabelFiles.MatchStatus.NotMatched
    sMATCH_ErrorText = ""
    sMATCH_HowMatched = ""
    bMATCH_ErrorInValuta = False
    nMATCH_DifferenceAllowed = 0
    bMATCH_DifferenceExact = False
    bMATCH_DifferenceFinalIfAdjustments = False
    sMATCH_DifferenceAccount = ""
    iMATCH_DifferenceAccountType = -1
    sMATCH_DifferenceText = ""
    nMATCH_DiscountAllowed = 0
    sMATCH_DiscountAccount = ""
    iMATCH_DiscountAccountType = -1
    sMATCH_DiscountText = ""
    bMATCH_UseOriginalAmountInMatching = False
    nUnique_PaymentID = -1
    nPaymentCounter = -1
    sUnique_ERPID = ""
    sVoucherNo = ""
    sVoucherType = ""
    bWritePaymentAmountIfOpen = False
    bOmitExport = False
    bSpecialMark = False
    bDoNotShow = False
    sVB_ObservationAccount = ""
    sMATCH_MatchingIDAgainstObservationAccount = ""
    sUserID = ""
    ' Candidates are stored as columns of the second dimension because ReDim Preserve can only
    ' resize the last dimension. Row 0 holds the candidate number, row 1 the position of its
    ' invoice in Invoices, and row 16 the KID flag. A "*" in row 1 of column 0 marks the array as
    ' empty, so the first candidate fills column 0 instead of adding a column.
    ReDim Me.aPossibleInvoiceNos(30, 0)
    Me.aPossibleInvoiceNos(1, 0) = "*"
    lInvoiceCounter = 0
    iStatusSplittedFreetext = 0
    bToSpecialReport = False
    sREF_EndToEnd = ""
    sPurposeCode = "" 'Norwegian report 601 - SG 179. ISO 20022-kode - skal ikke redigeres
    sUltimateE_Name = ""
    sUltimateE_Adr1 = ""
    sUltimateE_Adr2 = ""
    sUltimateE_Adr3 = ""
    sUltimateE_City = ""
    sUltimateE_Zip = ""
    sUltimateE_CountryCode = ""
    sUltimateI_Name = ""
    sUltimateI_Adr1 = ""
    sUltimateI_Adr2 = ""
    sUltimateI_Adr3 = ""
    sUltimateI_City = ""
    sUltimateI_Zip = ""
    sUltimateI_CountryCode = ""
    sCategoryPurposeCode = ""
    sMatch_Note = ""
    sRef_Own_PelnoVikGenerated = ""
    bIsSEPA = False
    sVisma_FrmNo = ""
    sVisma_DatabaseName = ""
    bMergeThis = False
    nMergeID = 0
    sMergeCriteria = "" ' Collection - One string for each criteria
    nodInfo = Nothing
  End Sub
  ''' <summary>
  ''' Runs the field defaults for every new payment, so a payment always starts with an Invoices
  ''' collection.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
  End Sub
  Private Sub Class_Terminate_Renamed()
    oInvoices = Nothing
  End Sub
  ''' <summary>
  ''' Scans the free text of each unmatched invoice for substrings that fit the pattern in
  ''' sInvoiceDescription, and appends each new one to aPossibleInvoiceNos. The pattern's markers
  ''' are removed from sInvoiceDescription itself, so a second call works on the already trimmed
  ''' pattern.
  ''' </summary>
  Public Overloads Sub MATCH_ExtractInvoiceNo(Optional ByRef sTextToSearch As String = "")
    Dim oInvoice As Invoice
    Dim sText As String
    Dim oFreetext As Freetext
    Dim iCounter As Integer
    Dim iCounter2 As Integer
    Dim iLengthOfInvoiceNo As Short
    Dim iActualDescrLength As Short
    Dim iPosInText As Integer
    Dim bAddToArray As Boolean
    Dim sTempInvoiceNo As String
    Dim iCounter3 As Integer
    Dim bSpcCharFound As Boolean
    Dim bSkipNumerics As Boolean
    Dim bContinue As Boolean
    Dim bGoOn As Boolean
    Dim bSearchTextGiven As Boolean = False
    Dim bKIDPayment As Boolean
    Dim iCounter4 As Integer
    Dim iCounter5 As Integer

    ' Information about KID-payment only
    If Left(Me.sInvoiceDescription, 3) = "KID" Then
      bKIDPayment = True
      Me.sInvoiceDescription = Mid(Me.sInvoiceDescription, 4)
    Else
      bKIDPayment = False
    End If

    ' With @ first we do not accept numbers directly before the invoiceno
    ' With @ last we do not accept numbers directly after
    If Left$(Me.sInvoiceDescription, 1) = "@" Then
      bContinue = False
      Me.sInvoiceDescription = Mid$(Me.sInvoiceDescription, 2)
    Else
      bContinue = True
    End If
    If Right$(Me.sInvoiceDescription, 1) = "@" Then
      bGoOn = False
      Me.sInvoiceDescription = Left$(Me.sInvoiceDescription, Len(Me.sInvoiceDescription) - 1)
    Else
      bGoOn = True
    End If

    'Get the actual length of the Description
    iLengthOfInvoiceNo = Len(Me.sInvoiceDescription) - iNoOfLeadingZeros 'Number of leading zeros

    'Check for spc.characters, and reduce "actual length" of invoicenumber with no of characters
    iActualDescrLength = Len(Replace(Replace(Me.sInvoiceDescription, "#", ""), "$", ""))

    bSpcCharFound = False
    bSkipNumerics = False

    ' Special matching, first character is blank
    If Left$(Me.sInvoiceDescription, 1) = "_" Then
      ' A leading or trailing "_" becomes a blank that must match a blank in the text, so the
      ' number has to start or end at a word boundary.
      Me.sInvoiceDescription = " " & Mid$(Me.sInvoiceDescription, 2)
      bSpcCharFound = True
    End If
    ' Special matching, last character is blank
    If Right$(Me.sInvoiceDescription, 1) = "_" Then
      Me.sInvoiceDescription = Left$(Me.sInvoiceDescription, Len(Me.sInvoiceDescription) - 1) & " "
      bSkipNumerics = True
    End If

    If Me.Invoices.Count = 1 Then
      iCounter3 = iCounter3 + 1
    Else
      iCounter4 = iCounter4 + 1
    End If

    ' Three passes over the qualifier 1 lines. Pass 1 joins them as they are. Pass 2 trims them
    ' and joins them with no separator, so a number split over two lines is rejoined. Pass 3 trims
    ' them and joins them with one blank. Passes 2 and 3 give empty text for an invoice with only
    ' one free text, which then falls back to the qualifier 2 lines.
    For iCounter5 = 1 To 3
      iCounter = 0
      For Each oInvoice In Me.Invoices
        iCounter = iCounter + 1

        If Not oInvoice.MATCH_Matched Then

          ' Only unmatched invoices are searched. When iStatusSplittedFreetext is 2, only those
          ' not marked MATCH_Original are searched; any value other than 0 or 2 searches nothing.
          If iStatusSplittedFreetext = 0 Or (iStatusSplittedFreetext = 2 And Not oInvoice.MATCH_Original) Then
            ' Need this in real VB.Net to be sure to make sText = ""
            sText = ""
            ' A given search text replaces the free text. Only the first eligible invoice is
            ' searched, and the method returns after the first pass.
            If Not EmptyString(sTextToSearch) Then
              sText = sTextToSearch
              bSearchTextGiven = True
            Else
              bSearchTextGiven = False
            End If

            ' fix to avoid prob with empty freetext lines
            If EmptyString(sText) Then
              ' Collect the freetextlines together, to treat it as one Freetext.
              For Each oFreetext In oInvoice.Freetexts
                If oFreetext.Qualifier = 1 Then
                  If iCounter5 = 3 Then
                    If oInvoice.Freetexts.Count = 1 Then
                      sText = ""
                    Else
                      If Not oFreetext.Text Is Nothing Then
                        If EmptyString(sText) Then
                          sText = oFreetext.Text.Trim
                        Else
                          sText = sText & " " & oFreetext.Text.Trim
                        End If
                      End If
                    End If
                  ElseIf iCounter5 = 2 Then
                    If oInvoice.Freetexts.Count = 1 Then
                      sText = ""
                    Else
                      If Not oFreetext.Text Is Nothing Then
                        sText = sText & oFreetext.Text.Trim
                      End If
                    End If
                  Else
                    sText = sText & oFreetext.Text
                  End If

                End If

              Next oFreetext
            End If
            If EmptyString(sText) Then
              For Each oFreetext In oInvoice.Freetexts
                If oFreetext.Qualifier = 2 Then
                  sText = sText & oFreetext.Text
                End If
              Next oFreetext
              ' Avoid texts starting with "FRA:"
              If UCase$(Left$(sText, 4)) = "FRA:" Then
                sText = ""
              End If
            End If
            ' The padding blanks let a pattern with a leading or trailing blank match at the very
            ' start or end of the text. Upper case makes the comparison ignore case.
            sText = " " & sText & " "
            sText = UCase$(sText)

            ' This is the number of windows of the pattern length. The loops run up to it, so
            ' the window ending on the trailing pad blank is also tested. Example: " AB123 " has
            ' length 7; with a pattern length of 5, iCounter2 is 3 and windows start at 1, 2
            ' and 3. Text shorter than the pattern runs no window at all.
            iCounter2 = Len(sText) - iLengthOfInvoiceNo + 1

            If iActualDescrLength > 0 Then 'If SpcChars are used

              For iPosInText = 1 To iCounter2

                sTempInvoiceNo = Mid$(sText, iPosInText, iLengthOfInvoiceNo)

                'Is there a substring of lengt = iLengthOfInvoiceNo?
                If Len(sTempInvoiceNo) = iLengthOfInvoiceNo Then

                  If TestFixedChars(sTempInvoiceNo, Me.sInvoiceDescription) Then
                    If TestNumerics(sTempInvoiceNo, Me.sInvoiceDescription) Then
                      bAddToArray = True
                      If bContinue = False Then
                        ' check to the left of the string found
                        If iPosInText > 1 Then
                          If vbIsNumeric(Mid$(sText, iPosInText - 1, 1), "0123456789") Then
                            ' numeric to the left, do not accept
                            bAddToArray = False
                          End If
                        End If
                      End If
                      If bAddToArray Then
                        If bGoOn = False Then
                          ' Check to the right of the string found
                          If iPosInText + iLengthOfInvoiceNo < Len(sText) Then
                            ' The right-hand check is skipped when the character after the window
                            ' is the trailing pad blank.
                            If vbIsNumeric(Mid$(sText, iPosInText + iLengthOfInvoiceNo, 1), "0123456789") Then
                              ' numeric to the right, do not accept
                              bAddToArray = False
                            End If
                          End If
                        End If
                      End If
                      If bAddToArray Then
                        ' In this branch every blank is removed from the candidate, including one
                        ' matched by a "_" marker.
                        sTempInvoiceNo = Replace(sTempInvoiceNo, " ", "")
                        ' Test that the number is not already added
                        If Not Me.InvoiceNoAlreadyFound(sTempInvoiceNo, iCounter) Then
                          'Else, resize, and add sTempInvoiceNo to the array
                          If aPossibleInvoiceNos(1, 0) <> "*" Then
                            ReDim Preserve aPossibleInvoiceNos(30, UBound(aPossibleInvoiceNos, 2) + 1)
                          End If

                          ' The candidate always goes in the last column. Writing row 1 replaces
                          ' the "*" marker, so the next candidate adds a column instead of
                          ' overwriting this one.
                          aPossibleInvoiceNos(0, UBound(aPossibleInvoiceNos, 2)) = sTempInvoiceNo
                          aPossibleInvoiceNos(1, UBound(aPossibleInvoiceNos, 2)) = ""
                          aPossibleInvoiceNos(1, UBound(aPossibleInvoiceNos, 2)) = Trim$(Str(iCounter))
                          ' The Boolean is stored in its string form, "True" or "False", since
                          ' Option Strict is off.
                          aPossibleInvoiceNos(16, UBound(aPossibleInvoiceNos, 2)) = bKIDPayment
                        End If
                      End If
                    End If
                  End If
                End If

              Next iPosInText
            Else 'If SpcChars are not used

              For iPosInText = 1 To iCounter2

                sTempInvoiceNo = Mid$(sText, iPosInText, iLengthOfInvoiceNo)
                If Len(sTempInvoiceNo) = iLengthOfInvoiceNo Then
                  If TestNumerics(sTempInvoiceNo, Me.sInvoiceDescription) Then
                    If TestCharacters(sTempInvoiceNo, Me.sInvoiceDescription) Then
                      bAddToArray = True
                      If bContinue = False Then
                        ' check to the left of the string found
                        If iPosInText > 1 Then
                          If vbIsNumeric(Mid$(sText, iPosInText - 1, 1), "0123456789") Then
                            ' numeric to the left, do not accept
                            bAddToArray = False
                          End If
                        End If
                      End If
                      If bAddToArray Then
                        If bGoOn = False Then
                          ' Check to the right of the string found
                          If iPosInText + iLengthOfInvoiceNo < Len(sText) Then
                            If vbIsNumeric(Mid$(sText, iPosInText + iLengthOfInvoiceNo, 1), "0123456789") Then
                              ' numeric to the right, do not accept
                              bAddToArray = False
                            End If
                          End If
                        End If
                      End If
                      If bAddToArray Then
                        'Check if the string is already added (with leadingzeros)
                        If Not Me.InvoiceNoAlreadyFound(sTempInvoiceNo, iCounter) Then
                          'Else, resize, and add sTempInvoiceNo to the array
                          If aPossibleInvoiceNos(1, 0) <> "*" Then
                            ReDim Preserve aPossibleInvoiceNos(30, UBound(aPossibleInvoiceNos, 2) + 1)
                          End If

                          ' Left trim the invoiceno if the description starts with "_"
                          If bSpcCharFound Then
                            'First char is "_"
                            sTempInvoiceNo = Mid$(sTempInvoiceNo, 2)
                          End If
                          ' Right trim the invoiceno if the description ends with "_"
                          If bSkipNumerics Then
                            'last character is "_"
                            sTempInvoiceNo = Left$(sTempInvoiceNo, Len(sTempInvoiceNo) - 1)
                          End If

                          aPossibleInvoiceNos(0, UBound(aPossibleInvoiceNos, 2)) = sTempInvoiceNo
                          aPossibleInvoiceNos(1, UBound(aPossibleInvoiceNos, 2)) = ""
                          aPossibleInvoiceNos(1, UBound(aPossibleInvoiceNos, 2)) = Trim$(Str(iCounter))
                          aPossibleInvoiceNos(16, UBound(aPossibleInvoiceNos, 2)) = bKIDPayment
                        End If
                      End If
                    End If
                  End If
                End If

              Next iPosInText
            End If

            'Search text given, jump out of loop
            If bSearchTextGiven Then Exit For

          End If
        End If

      Next oInvoice
      If bSearchTextGiven Then
        Exit Sub
      End If
    Next iCounter5

  End Sub
End Class
