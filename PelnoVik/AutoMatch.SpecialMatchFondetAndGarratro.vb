Partial Module AutoMatch

    ''' <summary>
    ''' SpecialMatch_Fondet picks its behaviour from sNameOfRule. "FONDET_KID" marks OCR payments as
    ''' matched from each invoice's Unique_Id without any lookup. "FONDET_KONTO" matches through
    ''' MatchOnCustomer with sMySQL. Every other rule name extracts invoice numbers from the free
    ''' text and matches through MatchOnInvoiceID. The last two paths share the same address check
    ''' and the same final status decision. Any exception resets the payment and returns False.
    ''' </summary>
    Private Function SpecialMatch_Fondet(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, _
        ByRef sMySQL As String, ByRef iDescriptionType As Short, ByRef sNameOfRule As String, ByRef bMatchOnSplittedFreetext As Boolean, ByRef lRounding As Integer, ByRef iIterations As Short, _
        ByRef bFreetextSplitted As Boolean, ByRef bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByRef sDiscountAccount As String, ByRef lDiscountAccountType As Integer, ByRef sDiscountText As String, ByRef sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        ' Defaults to False, so a "FONDET_KID" payment whose PayCode is not OCR returns False and
        ' is left untouched.
        Dim bReturnValue As Boolean
        Dim iNumberOfLeadingZeros As Short
        Dim oInvoice As valdeNia.Invoice
        Dim a As Integer
        Dim bMatched As Boolean
        Dim bAllInvoicesAreMatched As Boolean
        Dim bAllInvoicesAreFinal As Boolean
        Dim bSomeMatched As Boolean
        Dim bOK As Boolean
        Dim sSplitError As String
        Dim sName As String

        Try

            If sNameOfRule = "FONDET_KID" Then
                '1.
                ' Use OCR when number, else KID
                If vb_Utils.IsOCR(oPayment.PayCode) Then
                    ' No database lookup is made here; the payment and every invoice are set to
                    ' matched on KID purely because the pay code is OCR.
                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                    For Each oInvoice In oPayment.Invoices
                        oInvoice.MATCH_Matched = True
                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID
                        ' MATCH_ID is Unique_Id without its last character, so "123456789" gives
                        ' "12345678". The length comes from the trimmed value. An empty Unique_Id
                        ' gives Left a length of -1, which raises an exception; the Catch then
                        ' resets the payment and returns False.
                        oInvoice.MATCH_ID = Left(oInvoice.Unique_Id, Len(Trim(oInvoice.Unique_Id)) - 1)
                        ' Splits Unique_Id at position 4: "123456789" gives MyField "1234" and
                        ' CustomerNo and InvoiceNo both "56789". Unlike MATCH_ID, these keep the
                        ' last character.
                        oInvoice.CustomerNo = Mid(oInvoice.Unique_Id, 5)
                        oInvoice.InvoiceNo = Mid(oInvoice.Unique_Id, 5)
                        oInvoice.MyField = Left(oInvoice.Unique_Id, 4)
                    Next oInvoice
                    bReturnValue = True

                End If

            ElseIf sNameOfRule = "FONDET_KONTO" Then
                '2. Match on account

                bReturnValue = MatchOnCustomer(oPayment, oClient, sMySQL, 0, False, False, aAdjustments, sSpecial, "", False, iArrayIndex, False)

                ' bMatched starts True. Each final, matched invoice has MATCH_ERPName split on "-"
                ' into three parts (for "A-B-C": "A", "B", "C"), which are passed to
                ' AddressControl. A True result clears bMatched and the loop goes on. The first
                ' False result sets it back to True and stops the loop. If no invoice is final and
                ' matched, bMatched stays True.
                If bReturnValue Then
                    bMatched = True
                    For Each oInvoice In oPayment.Invoices
                        ' Find first Invoice that is final
                        If oInvoice.MATCH_Final Then
                            If oInvoice.MATCH_Matched Then
                                If AddressControl(oPayment, vb_Utils.xDelim(oInvoice.MATCH_ERPName, "-", 1, "", "", ""), vb_Utils.xDelim(oInvoice.MATCH_ERPName, "-", 2, "", "", ""), vb_Utils.xDelim(oInvoice.MATCH_ERPName, "-", 3, "", "", ""), True, True, True, False) Then
                                    bMatched = False
                                Else
                                    ' just found one difference
                                    bMatched = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next oInvoice

                End If

                ' The status below is read from the invoice flags as they stand after this
                ' MATCH_Reset call.
                oPayment.MATCH_Reset()

                ' Despite its name, bAllInvoicesAreFinal only turns False when a final invoice is
                ' unmatched; non-final invoices are ignored. With no invoices at all it stays
                ' True.
                bAllInvoicesAreFinal = True
                bSomeMatched = False
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            bSomeMatched = True
                        Else
                            bAllInvoicesAreFinal = False
                        End If
                    End If
                Next oInvoice
                ' If no final invoice is unmatched, bMatched decides between a suggestion
                ' ("Forslag: ") and posted ("Postert: "). If only some final invoices are matched,
                ' the result is Part_Matched ("Delpostert: "). With no final matched invoice, the
                ' payment is reset and the function returns False. When MatchOnCustomer failed,
                ' bMatched keeps its default of False.
                If bAllInvoicesAreFinal Then
                    If bMatched Then
                        ' 30.12.2016 - set matchstatus to Suggestion
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                        oPayment.MATCH_HowMatched = "Forslag: " & sNameOfRule
                        bReturnValue = True
                    Else
                        ' Set match-status to "Ja" if already posted
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Postert: " & sNameOfRule
                        bReturnValue = True
                    End If
                ElseIf bSomeMatched Then
                    'Setting new variable to show that Some of the invoices in the payment is matched upon rule
                    'This is done to avoid having to remove invoices after last message from BB after manual check
                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Part_Matched
                    oPayment.MATCH_HowMatched = "Delpostert: " & sNameOfRule
                    bReturnValue = True

                Else
                    oPayment.MATCH_Reset()
                    bReturnValue = False

                End If
            Else

                bOK = False

                ' The emptiness check guards the UBound call. Column 0 is skipped, and only row
                ' iDescriptionType is read. Each non-empty description is stored on the payment
                ' with zero leading zeros and then passed to MATCH_ExtractInvoiceNo. The count
                ' tested below is whatever these calls leave on the payment.
                If Not vb_Utils.Array_IsEmpty(aInvDesc) Then
                    For a = 1 To UBound(aInvDesc, 2)
                        If Len(aInvDesc(iDescriptionType, a)) > 0 Then
                            oPayment.MATCH_NoOfLeadingZeros = 0
                            oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, a)
                            oPayment.MATCH_ExtractInvoiceNo("")
                        End If
                    Next

                    ' 29.01.2018 - needs to have this set to run for the different types of rounding differences there actually are
                    If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then

                        oPayment.MATCH_Reset()
                        'run matching for number of invoices found in freetext
                        bReturnValue = MatchOnInvoiceID(oPayment, oClient, aInvDesc, aKIDDesc, sMySQL, iDescriptionType, lRounding, bUseAdjustments, aAdjustments, "", "", False, iArrayIndex, False, Nothing, False, False, "", 0, "")
                        ' This is the same address check as in the "FONDET_KONTO" branch: any
                        ' final matched invoice that fails AddressControl leaves bMatched True.
                        If bReturnValue Then
                            bMatched = True

                            For Each oInvoice In oPayment.Invoices
                                ' Find first Invoice that is final
                                If oInvoice.MATCH_Final Then
                                    If oInvoice.MATCH_Matched Then
                                        If AddressControl(oPayment, vb_Utils.xDelim(oInvoice.MATCH_ERPName, "-", 1, "", "", ""), vb_Utils.xDelim(oInvoice.MATCH_ERPName, "-", 2, "", "", ""), vb_Utils.xDelim(oInvoice.MATCH_ERPName, "-", 3, "", "", ""), True, True, True, False) Then
                                            bMatched = False
                                        Else
                                            ' just found one difference
                                            bMatched = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next oInvoice

                        End If

                    End If
                    oPayment.MATCH_Reset()

                    ' This status decision repeats the "FONDET_KONTO" one: suggestion, posted,
                    ' part-posted, or reset and False.
                    bAllInvoicesAreFinal = True
                    bSomeMatched = False
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MATCH_Final Then
                            If oInvoice.MATCH_Matched Then
                                bSomeMatched = True
                            Else
                                bAllInvoicesAreFinal = False
                            End If
                        End If
                    Next oInvoice
                    If bAllInvoicesAreFinal Then
                        If bMatched Then
                            ' 30.12.2016 - set matchstatus to Suggestion
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                            oPayment.MATCH_HowMatched = "Forslag: " & sNameOfRule
                            bReturnValue = True
                        Else
                            ' Set match-status to "Ja" if already posted
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            oPayment.MATCH_HowMatched = "Postert: " & sNameOfRule
                            bReturnValue = True
                        End If
                    ElseIf bSomeMatched Then
                        'Setting new variable to show that Some of the invoices in the payment is matched upon rule
                        'This is done to avoid having to remove invoices after last message from BB after manual check
                        oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Part_Matched
                        oPayment.MATCH_HowMatched = "Delpostert: " & sNameOfRule
                        bReturnValue = True

                    Else
                        oPayment.MATCH_Reset()
                        bReturnValue = False

                    End If
                End If
            End If

        Catch ex As Exception
            ' Every failure in any branch ends here, so the caller only ever sees False together
            ' with a reset payment.
            oPayment.MATCH_Reset()
            bReturnValue = False
        End Try

        SpecialMatch_Fondet = bReturnValue

    End Function
    ''' <summary>
    ''' SpecialMatch_OCRPredator takes its arguments ByVal with one-dimensional arrays and acts only
    ''' for the rule "GARDAVEXKID". An OCR pay code marks the payment and every invoice as matched
    ''' on KID, with MATCH_ID set to Unique_Id minus its last character. Any other rule, or a
    ''' non-OCR code, returns False with nothing changed.
    ''' </summary>
    Private Function SpecialMatch_OCRPredator(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc() As String, ByVal aKIDDesc() As String, _
        ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, _
        ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, _
        ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments() As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String) As Boolean

        Dim bReturnValue As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim sTmpArray As String

        Try

            If sNameOfRule = "GARDAVEXKID" Then
                ' Use OCR when number, else KID
                If vb_Utils.IsOCR(oPayment.PayCode) Then
                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                    For Each oInvoice In oPayment.Invoices
                        oInvoice.MATCH_Matched = True
                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID
                        sTmpArray = oInvoice.Unique_Id
                        ' The length here is taken without Trim, so trailing spaces count: "1234 "
                        ' gives "1234". An empty Unique_Id makes Left throw, and the Catch resets
                        ' the payment.
                        oInvoice.MATCH_ID = Left(oInvoice.Unique_Id, Len(oInvoice.Unique_Id) - 1)
                    Next oInvoice
                    bReturnValue = True

                End If
            End If

        Catch ex As Exception

            oPayment.MATCH_Reset()
            bReturnValue = False

        Finally

        End Try

        SpecialMatch_OCRPredator = bReturnValue

    End Function
    ''' <summary>
    ''' SpecialMatch_Garratro acts only for "GARRATRO_SAMLE", in two database steps. First, sMySQL
    ''' is filled with the payment's account and value date, and the first ERP row with the same
    ''' amount supplies a client number, a customer number and a date. Second, a stored SQL named
    ''' "SAMLEINNBETALING GARRATRO2" is filled with those three values and passed to
    ''' MatchOnCustomer.
    ''' </summary>
    Private Function SpecialMatch_Garratro(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, _
        ByRef sMySQL As String, ByRef iDescriptionType As Short, ByRef sNameOfRule As String, ByRef bMatchOnSplittedFreetext As Boolean, ByRef lRounding As Integer, ByRef iIterations As Short, _
        ByRef bFreetextSplitted As Boolean, ByRef bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByRef sDiscountAccount As String, ByRef lDiscountAccountType As Integer, ByRef sDiscountText As String, ByRef sSpecial As String, ByRef iArrayIndex As Integer) As Boolean

        Dim bReturnValue As Boolean
        Dim bContinue As Boolean
        Dim sClientNo As String
        Dim sCustomerNo As String
        Dim sGarratroDate As String
        Dim sTmp As String
        Dim i As Integer
        Dim bFoundArray As Boolean

        bReturnValue = False

        Try

            If sNameOfRule = "GARRATRO_SAMLE" Then
                bReturnValue = False
                ' Replace starts at character 1, replaces every occurrence (count -1) and ignores
                ' case (CompareMethod.Text), so "bb_accountno" is substituted as well.
                sTmp = Replace(sMySQL, "BB_AccountNo", oPayment.E_Account, 1, -1, CompareMethod.Text)
                sTmp = Replace(sTmp, "BB_ValueDate", oPayment.DATE_Value, 1, -1, CompareMethod.Text)
                ' Must get to ERP database and look for customerno and date in a payment with
                ' same amount as this, BUT within the same paymentno, clientno and datecreated
                '-------------------------------------------------------------------------------
                oMyERPDal.SQL = sTmp
                If oMyERPDal.Reader_Execute(iArrayIndex) Then
                    bContinue = False
                    If oMyERPDal.Reader_HasRows Then
                        Do While oMyERPDal.Reader_ReadERPRecord
                            ' Only the first row whose amount equals MON_InvoiceAmount is used;
                            ' later rows, even equal ones, are never read.
                            If vb_Utils.IsEqualAmount(oMyERPDal.Amount, oPayment.MON_InvoiceAmount) Then
                                sClientNo = Trim$(oMyERPDal.ClientNo)
                                sCustomerNo = Trim$(oMyERPDal.CustomerNo)
                                sGarratroDate = Trim$(oMyERPDal.String1)
                                ' Reorders the string assuming a day-month-year layout with
                                ' one-character separators. Characters 1-2 become the day, 4-5 the
                                ' month and the last four the year, giving "YYYY-MM-DD". Other
                                ' layouts produce a wrong date string without raising an error.
                                sGarratroDate = Right$(sGarratroDate, 4) & "-" & Mid$(sGarratroDate, 4, 2) & "-" & Left$(sGarratroDate, 2)
                                bContinue = True
                                Exit Do
                            End If
                        Loop
                    Else
                        ' do nothing - No records found
                    End If
                    ' Nothing more is done when no row had an equal amount; the function returns
                    ' False with the payment unchanged.
                    If bContinue Then
                        ' Must find SQL in PelnoViks database to handle Garratro
                        '------------------------------------------------------
                        Dim aRecord(,,) As String
                        ' Rows are scanned along the third dimension. Only first index 0 is used:
                        ' element 4 holds the name, compared in upper case, and element 0 holds
                        ' the SQL text.
                        aRecord = bb_utils.GetERPDBInfo(oPayment.VB_Profile.Company_ID, 5, -1)
                        For i = 0 To UBound(aRecord, 3)
                            If UCase(aRecord(0, 4, i)) = "SAMLEINNBETALING GARRATRO2" Then
                                sTmp = aRecord(0, 0, i)
                                sTmp = Replace(sTmp, "BB_ClientNo", sClientNo, 1, -1, CompareMethod.Text)
                                sTmp = Replace(sTmp, "BB_CustomerNo", sCustomerNo, 1, -1, CompareMethod.Text)
                                sTmp = Replace(sTmp, "BB_GarratroDate", sGarratroDate, 1, -1, CompareMethod.Text)
                                bFoundArray = True
                                Exit For
                            End If
                        Next i
                        ' If no stored SQL carries that name, bFoundArray keeps its default of
                        ' False and no match is attempted.
                        If bFoundArray Then
                            bReturnValue = MatchOnCustomer(oPayment, oClient, sTmp, 2, False, bUseAdjustments, aAdjustments, "VELVIREL_GARRATRO", "", False, iArrayIndex, False)
                        End If
                    End If

                    ' MATCH_HowMatched is overwritten only when MatchOnCustomer succeeded,
                    ' replacing whatever that call set.
                    If bReturnValue Then
                        oPayment.MATCH_HowMatched = "Avstemt samleinnbetaling"
                    End If
                Else
                    ' This exception is caught by the function's own Catch, so the message is
                    ' dropped. The caller gets False and a reset payment.
                    Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)

                End If

            End If

        Catch ex As Exception

            oPayment.MATCH_Reset()
            bReturnValue = False

        End Try

        SpecialMatch_Garratro = bReturnValue

    End Function

End Module
