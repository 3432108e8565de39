Option Explicit On
Imports System.Configuration.ConfigurationManager
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia
Imports PelnoVik.My.Resources
Imports System.Windows.Forms
Imports vbLog
Partial Module AutoMatch

    'Boolean-function for use in PelnoVik, which will be called at a certain place in AutoMatching
    'Parameters IN: Current Payment-object
    ' Client-object
    ' Array with Invoice-descriptions
    ' A MySQL-statement, where the important parameters are
    '   predefined with BB_xxx, and will be replaced in
    '   Function along with values specific to each payment/invoice
    ' Parameters INOUT:
    ' string containing Text (for export) how the payment is matched
    'Will return a True or False
    Private Function SpecialMatch_Gardavex_AF(ByRef oPayment As valdeNia.Payment, ByRef oClient As valdeNia.Client, ByRef aInvDesc(,) As String, ByRef aKIDDesc(,) As String, ByRef sMySQL As String, ByRef iDescriptionType As Short, ByRef sNameOfRule As String, ByRef bMatchOnSplittedFreetext As Boolean, ByRef lRounding As Integer, ByRef iIterations As Short, ByRef bFreetextSplitted As Boolean, ByRef bUseAdjustments As Boolean, ByRef aAdjustments(,) As String, ByRef sDiscountAccount As String, ByRef lDiscountAccountType As Integer, ByRef sDiscountText As String, ByRef sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim sInvoice As String
        Dim sMySQLErp As String
        Dim bResult As Boolean
        Dim bAllMatchedOnCustomer As Boolean
        Dim bAllMatchOK As Boolean
        Dim bInvoiceOK As Boolean
        Dim lCounter As Long
        Dim lNoOfTransactions As Integer

        ' Runs one of four rules, chosen by sNameOfRule. Any other name leaves the payment
        ' untouched and returns False. All rules except GARDAVEX_OP_KID_BELLEVEL act only on OCR
        ' payments; that one can also take a single number from the free text. Any exception,
        ' including a failed query, resets the payment's match state and returns False.
        Try
            bResult = False

            '04.03.2013 - Added Conditions
            If sNameOfRule = "GARDAVEX_AF_KID" Then
                ' Non-OCR payments skip this rule and return False.
                If IsOCR(oPayment.PayCode) Then
                    bAllMatchedOnCustomer = True ' We haven't tested, so by default this is true
                    bAllMatchOK = False
                    For Each oInvoice In oPayment.Invoices
                        If Left$(oInvoice.Unique_Id, 1) = "3" Then
                            ' KIDs starting with 3 are looked up on k.kid instead of t.kid. The
                            ' swap needs this exact text in the SQL, spaces included, though
                            ' letter case is ignored. If the text differs, nothing is replaced and
                            ' t.kid stays.
                            sMySQLErp = Replace(sMySQL, "AND t.kid = 'BB_InvoiceIdentifier'", "AND k.kid = 'BB_InvoiceIdentifier'", 1, -1, CompareMethod.Text)
                        Else
                            sMySQLErp = sMySQL
                        End If
                        ' Placeholders are replaced in every occurrence and without regard to
                        ' letter case.
                        sMySQLErp = Replace(sMySQLErp, "BB_ClientNo", oClient.ClientNo, 1, -1, CompareMethod.Text)
                        ' Single quotes in the KID are doubled so the value stays inside its SQL
                        ' string literal.
                        sMySQLErp = Replace(sMySQLErp, "BB_InvoiceIdentifier", Replace(oInvoice.Unique_Id, "'", "''"), 1, -1, CompareMethod.Text)
                        'Set up the code to test the special condition
                        oMyERPDal.SQL = sMySQLErp
                        If oMyERPDal.Reader_Execute(iArrayIndex) Then
                            If oMyERPDal.Reader_HasRows = True Then
                                ' Every returned row writes the same fields, so with several rows
                                ' the last row's values remain on the invoice.
                                Do While oMyERPDal.Reader_ReadERPRecord()
                                    bAllMatchOK = True ' vi har funnet minst èn match
                                    oInvoice.CustomerNo = oMyERPDal.CustomerNo
                                    oInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                    oInvoice.MATCH_Matched = True
                                    ' Here MATCH_ID is the KID itself, not a value from the ERP
                                    ' row.
                                    oInvoice.MATCH_ID = oInvoice.Unique_Id
                                    ' ClientNo is only read back when the SQL names a
                                    ' BBRET_ClientNo return field.
                                    If InStr(1, sMySQLErp, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
                                        oInvoice.MATCH_ClientNo = oMyERPDal.ClientNo
                                    End If
                                Loop
                            Else
                                ' One invoice without an ERP row does not stop the rule, but the
                                ' payment can then reach only ProposedMatched.
                                bAllMatchedOnCustomer = False
                            End If
                        Else
                            ' A failed query aborts the whole rule, and the catch below resets the
                            ' payment.
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                        End If
                        oMyERPDal.Reader_Close()
                    Next oInvoice
                    ' Returns True as soon as one invoice found a row, and sets Matched only if
                    ' every invoice did. Example: three KIDs with rows for two give
                    ' ProposedMatched. A payment with no invoices gives False.
                    If bAllMatchOK = True Then
                        bResult = True
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                        If bAllMatchedOnCustomer Then
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                        Else
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
                        End If
                    Else
                        bResult = False
                    End If

                End If
            ElseIf sNameOfRule = "GARDAVEX_OP_KID" Then
                ' Added following IF, 22.03.2012
                If IsOCR(oPayment.PayCode) Then
                    bAllMatchedOnCustomer = True ' We haven't tested, so by default this is true
                    bAllMatchOK = False
                    For Each oInvoice In oPayment.Invoices
                        'NOTE: To avoid the MATCHING module to change the invoice-record
                        '      to final with no match, we MUST set MATCH_Original to True
                        If oInvoice.MATCH_Original = True Then
                            sMySQLErp = Replace(sMySQL, "BB_ClientNo", oClient.ClientNo, 1, -1, CompareMethod.Text)
                            sMySQLErp = Replace(sMySQLErp, "BB_InvoiceIdentifier", Replace(oInvoice.Unique_Id, "'", "''"), 1, -1, CompareMethod.Text)
                            'If Special condition to test a specific invoiceNo
                            If Left$(oInvoice.Unique_Id, 5) = "09900" Then
                                ' PAYMULT. Only one PAYMULT-number
                                ' IF only 1 payment AND IF payamount = invoiceamount then
                                If oPayment.Invoices.Count = 1 Then
                                    ' PAYMULT KIDs go to MatchOnCustomer, and only when the
                                    ' payment carries exactly one invoice. Its result decides this
                                    ' invoice.
                                    bResult = MatchOnCustomer(oPayment, oClient, sMySQLErp, 2, bFreetextSplitted, bUseAdjustments, aAdjustments, sSpecial, "", False, iArrayIndex, False)
                                    If bResult Then
                                        bAllMatchOK = True
                                    Else
                                        bAllMatchedOnCustomer = False
                                    End If
                                Else
                                    ' AllMatchedOnCustomer should be false - to set status to 3
                                    bAllMatchedOnCustomer = False
                                End If
                            Else
                                ' Standard treatment, will only work if we have only 1 customer
                                '17.02.2010 Changed because Unique number for each customer, any number of invoices
                                oMyERPDal.SQL = sMySQLErp

                                If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                    If oMyERPDal.Reader_HasRows = True Then
                                        Do While oMyERPDal.Reader_ReadERPRecord()
                                            ' Only a Reader_Count of 1 is used. Any other count
                                            ' means the payment is not fully matched.
                                            If oMyERPDal.Reader_Count = 1 Then
                                                bInvoiceOK = False
                                                ' Accepts an ERP amount equal to the invoice amount
                                                ' or at least 100 above it. Lower amounts, or
                                                ' amounts above by less than 100, are rejected.
                                                ' Example: invoice 500 accepts ERP 500 and 650 and
                                                ' rejects 450 and 550.
                                                If oMyERPDal.Amount >= oInvoice.MON_InvoiceAmount Then
                                                    If oMyERPDal.Amount = oInvoice.MON_InvoiceAmount Then
                                                        bInvoiceOK = True
                                                    ElseIf oMyERPDal.Amount - oInvoice.MON_InvoiceAmount < 100 Then
                                                        bInvoiceOK = False
                                                    Else
                                                        bInvoiceOK = True
                                                    End If
                                                End If
                                                If bInvoiceOK Then
                                                    bAllMatchOK = True ' vi har funnet minst èn match
                                                    oInvoice.CustomerNo = oMyERPDal.CustomerNo
                                                    oInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                                    oInvoice.MATCH_Matched = True
                                                    ' Unlike GARDAVEX_AF_KID, MATCH_ID comes from the ERP
                                                    ' row, and MyField is copied whether or not the SQL
                                                    ' names it.
                                                    oInvoice.MATCH_ID = oMyERPDal.MatchID
                                                    'Used for telecom (MATCH_ERPName will be TeleSystemNo)
                                                    oInvoice.MyField = oMyERPDal.MyField
                                                    If InStr(1, sMySQLErp, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
                                                        oInvoice.MATCH_ClientNo = oMyERPDal.ClientNo
                                                    End If
                                                Else
                                                    bAllMatchedOnCustomer = False
                                                End If
                                            Else
                                                bAllMatchedOnCustomer = False
                                                ' Leaves the For Each, so later invoices on the
                                                ' payment are not looked up.
                                                oMyERPDal.Reader_Close()
                                                Exit For
                                            End If
                                        Loop
                                    Else
                                        bAllMatchedOnCustomer = False
                                    End If
                                Else
                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                End If
                                oMyERPDal.Reader_Close()

                            End If
                        End If
                    Next oInvoice
                    If bAllMatchOK = True Then
                        bResult = True
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                        If bAllMatchedOnCustomer Then
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                        Else
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
                        End If
                    Else
                        bResult = False
                    End If
                End If

            ElseIf sNameOfRule = "GARDAVEX_OP_KID_BELLEVEL" Then
                Dim sOCRString As String
                Dim dTotalAmount As Double
                Dim oNewInvoice As valdeNia.Invoice
                bInvoiceOK = False
                ' OCR payments take the KID from each invoice. Any other payment must yield
                ' exactly one number from the free text.
                If IsOCR(oPayment.PayCode) Then
                    bInvoiceOK = True
                Else

                    ' 03.03.2021 - Grab KID from betfor
                    ' -------------------------------

                    For lCounter = 1 To UBound(aInvDesc, 2)
                        ' The loop starts at 1, so column 0 of aInvDesc is never read. Empty
                        ' description lines are skipped.
                        If Len(aInvDesc(iDescriptionType, lCounter)) > 0 Then
                            ' 28.12.2012 - Bellevel opplyser id-nr i freetext og i KID.
                            oPayment.MATCH_NoOfLeadingZeros = 0
                            oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, lCounter)
                            oPayment.MATCH_ExtractInvoiceNo("")
                        End If
                    Next lCounter
                    ' Checked once, after all lines were passed in. Only exactly one possible
                    ' number is accepted, and it is stored in sOCRString before MATCH_Reset.
                    If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                        sOCRString = oPayment.MATCH_InvoiceNumber
                        bInvoiceOK = True
                        oPayment.MATCH_Reset()
                    Else
                        bInvoiceOK = False
                    End If
                End If

                ' From here on bInvoiceOK no longer means a KID was found. It is reused for each
                ' invoice's amount check.
                If bInvoiceOK = True Then
                    bAllMatchedOnCustomer = True ' We haven't tested, so by default this is true
                    bAllMatchOK = False
                    For Each oInvoice In oPayment.Invoices
                        'NOTE: To avoid the MATCHING module to change the invoice-record
                        '      to final with no match, we MUST set MATCH_Original to True
                        If oInvoice.MATCH_Original = True Then
                            ' New code, afraid of what we see below !
                            If IsOCR(oPayment.PayCode) Then
                                ' An OCR payment uses each invoice's own KID. Otherwise the one
                                ' number from the free text is used for every original invoice.
                                sOCRString = oInvoice.Unique_Id
                            End If

                            sMySQLErp = Replace(sMySQL, "BB_ClientNo", oClient.ClientNo, 1, -1, CompareMethod.Text)
                            ' 03.03.2021 added if below, repalce sOCR below with sOCRString
                            sMySQLErp = Replace(sMySQLErp, "BB_InvoiceIdentifier", Replace(sOCRString, "'", "''"), 1, -1, CompareMethod.Text)

                            'If Special condition to test a specific invoiceNo
                            If Left$(oInvoice.Unique_Id, 5) = "09900" And Len(Trim$(oInvoice.Unique_Id)) = 15 Then
                                ' PAYMULT for Bellevel
                                ' IF only 1 payment AND IF payamount = invoiceamount then
                                If oPayment.Invoices.Count = 1 Then
                                    ' For this rule, PAYMULT also needs a trimmed length of 15 and
                                    ' exactly one invoice on the payment.
                                    bResult = MatchOnCustomer(oPayment, oClient, sMySQLErp, 2, bFreetextSplitted, bUseAdjustments, aAdjustments, sSpecial, "", False, iArrayIndex, False)
                                    If bResult Then
                                        bAllMatchOK = True
                                    Else
                                        bAllMatchedOnCustomer = False
                                    End If
                                Else
                                    ' AllMatchedOnCustomer should be false - to set status to 3
                                    bAllMatchedOnCustomer = False
                                End If
                            Else
                                ' Standard treatment, will only work if we have only 1 customer
                                '17.02.2010 Changed because Unique number for each customer, any number of invoices
                                oMyERPDal.SQL = sMySQLErp

                                ' 20160404
                                'New with Bellevel
                                dTotalAmount = 0
                                ' dTotalAmount starts again at 0 for each original invoice.
                                If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                    If oMyERPDal.Reader_HasRows = True Then
                                        lNoOfTransactions = 0
                                        Do While oMyERPDal.Reader_ReadERPRecord()
                                            lNoOfTransactions = lNoOfTransactions + 1
                                            ' Only the first row takes the original invoice out of
                                            ' the final set. Every row, first or later, then adds
                                            ' its own final, matched item with status 02 and the
                                            ' ERP row's amount.
                                            If lNoOfTransactions = 1 Then
                                                ' 19.10.2018 - Dropped to overwrite current invoice, some other colums where also not converted
                                                ' like iSourceNo. 
                                                ' Hence they do not fill in UniqueID on export
                                                ' This logic sets UniqueID correct overwriting the virtual invoice with statuscode 99,
                                                ' doing just the same to other important fields bypassed the other logic
                                                oInvoice.MATCH_Final = False
                                                ' 28.08.2020 - The original invoice is set to not final only once
                                                oNewInvoice = oPayment.Invoices.Add("")
                                                ' Added items have MATCH_Original False, so the
                                                ' check above keeps them out of this loop.
                                                oNewInvoice.MATCH_Original = False
                                                oNewInvoice.MATCH_Final = True
                                                oNewInvoice.MATCH_Matched = True
                                                oNewInvoice.StatusCode = "02"
                                                oNewInvoice.VB_Profile = oPayment.VB_Profile
                                                oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                                oNewInvoice.MON_InvoiceAmount = oMyERPDal.Amount
                                                oNewInvoice.MON_TransferredAmount = oMyERPDal.Amount
                                                oNewInvoice.MON_AccountAmount = oMyERPDal.Amount
                                                oNewInvoice.CustomerNo = oMyERPDal.CustomerNo
                                                oNewInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                                                oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                                oNewInvoice.MATCH_Matched = True
                                                oNewInvoice.MATCH_ID = oMyERPDal.MatchID
                                                'Used for Bellevel (MyField will contain invoice amount)
                                                If InStr(1, sMySQLErp, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                    oNewInvoice.MyField = oMyERPDal.MyField
                                                End If
                                                If InStr(1, sMySQLErp, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
                                                    oNewInvoice.MATCH_ClientNo = oMyERPDal.ClientNo
                                                End If
                                                If InStr(1, sMySQLErp, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                    oNewInvoice.MATCH_ERPName = oMyERPDal.Name
                                                End If


                                            Else
                                                ' 28.08.2020 - Add a new invoice for each further record
                                                oNewInvoice = oPayment.Invoices.Add("")
                                                oNewInvoice.MATCH_Original = False
                                                oNewInvoice.MATCH_Final = True
                                                oNewInvoice.MATCH_Matched = True
                                                oNewInvoice.StatusCode = "02"
                                                oNewInvoice.VB_Profile = oPayment.VB_Profile
                                                oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                                oNewInvoice.MON_InvoiceAmount = oMyERPDal.Amount
                                                oNewInvoice.MON_TransferredAmount = oMyERPDal.Amount
                                                oNewInvoice.MON_AccountAmount = oMyERPDal.Amount
                                                oNewInvoice.CustomerNo = oMyERPDal.CustomerNo
                                                oNewInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                                                ' Add 28.08.2020
                                                oNewInvoice.MATCH_Matched = True
                                                oNewInvoice.MATCH_ID = oMyERPDal.MatchID
                                                'Used for Bellevel (MyField will contain invoice amount)
                                                If InStr(1, sMySQLErp, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                    oNewInvoice.MyField = oMyERPDal.MyField
                                                End If
                                                If InStr(1, sMySQLErp, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
                                                    oNewInvoice.MATCH_ClientNo = oMyERPDal.ClientNo
                                                End If
                                                If InStr(1, sMySQLErp, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                    oNewInvoice.MATCH_ERPName = oMyERPDal.Name
                                                End If
                                            End If
                                            ' Running sum of the added items, compared with the
                                            ' original amount below.
                                            dTotalAmount = dTotalAmount + oNewInvoice.MON_InvoiceAmount
                                        Loop
                                    Else
                                        bAllMatchedOnCustomer = False
                                    End If
                                Else
                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                End If
                                oMyERPDal.Reader_Close()

                                ' The rows must add up exactly to the original amount. Example:
                                ' original 1000 with rows 600 and 400 matches. Rows 600 and 300
                                ' give 900, so MATCH_Reset is called on the payment.
                                If dTotalAmount = oInvoice.MON_InvoiceAmount Then
                                    bInvoiceOK = True
                                Else
                                    bInvoiceOK = False
                                    oPayment.MATCH_Reset()
                                End If
                                If bInvoiceOK = True Then
                                    bAllMatchOK = True ' vi har funnet minst èn match
                                Else
                                    bAllMatchedOnCustomer = False
                                End If
                            End If
                        End If
                    Next oInvoice
                    If bAllMatchOK = True Then
                        bResult = True
                        oPayment.MATCH_HowMatched = "Avstemt på KID"
                        If bAllMatchedOnCustomer Then
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                        Else
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
                        End If
                    Else
                        bResult = False
                    End If
                End If

            ElseIf sNameOfRule = "GARDAVEX_AF_KRYSSKID" Then
                If IsOCR(oPayment.PayCode) Then
                    ' Only payments whose status is below Matched are changed.
                    If oPayment.MATCH_Matched < BabelFiles.MatchStatus.Matched Then
                        For Each oInvoice In oPayment.Invoices
                            ' Only final invoices are marked. All others keep their state.
                            If oInvoice.MATCH_Final = True Then
                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                oInvoice.MATCH_Matched = True
                                oInvoice.MATCH_ID = oInvoice.Unique_Id
                            End If
                        Next oInvoice
                        ' The payment is set to Matched even when no invoice was final. bResult is
                        ' not set in this branch, so the function returns False here.
                        oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Postert uten match"
                    End If
                End If
            ElseIf sNameOfRule = "GARDAVEX_AF_KRYSSKID_SYSAZA" Then
                If IsOCR(oPayment.PayCode) Then
                    If oPayment.MATCH_Matched < BabelFiles.MatchStatus.Matched Then
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final = True Then
                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                oInvoice.MATCH_Matched = True
                                ' 21.03.2013 - It is a "must" to fill field with TeleSystemNo
                                ' Must do this because we mixed KID osv.
                                sInvoice = Trim$(oInvoice.Unique_Id)
                                ' A trimmed KID gets prefix 030 when it has 14 characters starting
                                ' 0317, 0318 or 0319, or 15 characters starting 317, 318 or 319.
                                ' Every other KID gets 021. Example: 03171234567890 becomes
                                ' 03003171234567890.
                                If Left$(sInvoice, 4) = "0317" And Len(sInvoice) = 14 Then
                                    oInvoice.MATCH_ID = "030" & sInvoice
                                ElseIf Left$(sInvoice, 4) = "0318" And Len(sInvoice) = 14 Then
                                    oInvoice.MATCH_ID = "030" & sInvoice
                                ElseIf Left$(sInvoice, 4) = "0319" And Len(sInvoice) = 14 Then
                                    oInvoice.MATCH_ID = "030" & sInvoice
                                ElseIf Left$(sInvoice, 3) = "317" And Len(sInvoice) = 15 Then
                                    oInvoice.MATCH_ID = "030" & sInvoice
                                ElseIf Left$(sInvoice, 3) = "318" And Len(sInvoice) = 15 Then
                                    oInvoice.MATCH_ID = "030" & sInvoice
                                ElseIf Left$(sInvoice, 3) = "319" And Len(sInvoice) = 15 Then
                                    oInvoice.MATCH_ID = "030" & sInvoice
                                Else
                                    oInvoice.MATCH_ID = "021" & sInvoice
                                End If
                            End If
                        Next oInvoice
                        oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                        oPayment.MATCH_HowMatched = "Postert uten match"
                    End If
                End If
            End If

        Catch exep As System.Exception
            ' The payment is reset with MATCH_Reset, and the exception message is not kept.
            oPayment.MATCH_Reset()
            bResult = False
        End Try
        Return bResult

    End Function

    'Boolean-function for use in PelnoVik, which will be called at a certain place in AutoMatching
    'Parameters IN: Current Payment-object
    ' Client-object
    ' Array with Invoice-descriptions
    ' A MySQL-statement, where the important parameters are
    '   predefined with BB_xxx, and will be replaced in
    '   Function along with values specific to each payment/invoice
    ' Parameters INOUT:
    ' string containing Text (for export) how the payment is matched
    'Will return a True or False
    Private Function SpecialMatch_Velvirel(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, ByVal aAdjustments(,) As String, ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean
        ' Added 10.03.2008 for Velvirel
        Dim i As Integer
        Dim sKID As String
        Dim sMySQLErp As String
        Dim bResult As Boolean
        Dim j As Integer
        Dim bOKERP As Boolean
        Dim bAllOK As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oNewInvoice As valdeNia.Invoice
        Dim sKIDClaim As String
        Dim dKIDClaimAmount As Double
        Dim sKIDInterest As String
        Dim dInterest As Double
        Dim aQuickPostingAccounts As String(,)

        ' Handles only VELVIREL_PURRE. The rule takes an OCR payment with exactly one invoice,
        ' whose amount must cover an open ERP item plus a reminder fee; any rest is booked as
        ' interest. The object parameters are ByVal, but changes to the payment and its invoices
        ' still reach the caller.
        Try

            bResult = False

            If sNameOfRule = "VELVIREL_PURRE" Then

                If IsOCR(oPayment.PayCode) Then
                    'Could handle more than 1 payment, but for now only 1
                    If oPayment.Invoices.Count = 1 Then
                        bOKERP = False
                        bAllOK = True
                        For Each oInvoice In oPayment.Invoices
                            ' We have kid only:
                            ' Try to find the formats set by the user
                            sKID = Trim$(oInvoice.Unique_Id)
                            ' Each column of aKIDDesc is one KID format. Row 0 holds the length.
                            ' Rows 1 and 2 give the start and length of the client number, rows 3
                            ' and 4 of the customer number, and rows 5 and 6 of the invoice
                            ' number. Row 7 holds the modulus, 10 or 11; any other value skips the
                            ' check. Formats are tried in order.
                            For i = 0 To UBound(aKIDDesc, 2) Step 1
                                bOKERP = True
                                ' Test if KID has correct length
                                If Len(sKID) <> Val(aKIDDesc(0, i)) Then bOKERP = False
                                ' Test if KID has fixed value somewhere
                                If Val(aKIDDesc(1, i)) > 0 Then
                                    ' Skipped when the client-number start is 0. Example: with
                                    ' start 3 and length 4, KID 123456789012 must carry ClientNo
                                    ' 3456.
                                    If oClient.ClientNo <> Mid$(sKID, CInt(Val(aKIDDesc(1, i))), CInt(Val(aKIDDesc(2, i)))) Then
                                        bOKERP = False
                                    End If
                                End If

                                ' Test if KID passes modulus-control
                                If Val(aKIDDesc(7, i)) = 10 Then
                                    If Not IsModulus10(sKID) Then bOKERP = False
                                ElseIf Val(aKIDDesc(7, i)) = 11 Then
                                    If Not IsModulus11(sKID) Then bOKERP = False
                                End If

                                ' The invoice number is the slice given by rows 5 and 6 (a start or
                                ' count of -1 keeps the whole KID). Unlike
                                ' SpecialMatch_Gardavex_AF, this rule does not fill in BB_ClientNo.
                                If bOKERP Then
                                    ' sMySQLErp is used to search for OpenItem (in ERP-Table)
                                    sMySQLErp = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(RemoveLeadingCharacters(If(aKIDDesc(5, i) = "-1" Or aKIDDesc(6, i) = "-1", sKID, Mid$(sKID, CInt(Val(aKIDDesc(5, i))), CInt(Val(aKIDDesc(6, i))))), "0"), "'", "''"), 1, -1, CompareMethod.Text)
                                    ' The customer number is filled in only if the SQL uses
                                    ' BB_CustomerNo.
                                    If InStr(1, sMySQLErp, "BB_CustomerNo", CompareMethod.Text) > 0 Then
                                        sMySQLErp = Replace(sMySQLErp, "BB_CustomerNo", Replace(Mid$(sKID, CInt(Val(aKIDDesc(3, i))), CInt(Val(aKIDDesc(4, i)))), "'", "''"), 1, -1, CompareMethod.Text)
                                    End If
                                    ' Test if we have an OpenItem with correct Amounts
                                    oMyERPDal.SQL = sMySQLErp

                                    If oMyERPDal.Reader_Execute(iArrayIndex) Then

                                        If oMyERPDal.Reader_HasRows Then
                                            Do While oMyERPDal.Reader_ReadERPRecord

                                                ' Only a Reader_Count of 1 is used. Anything else
                                                ' stops reading rows for this format, and the next
                                                ' format is tried.
                                                If oMyERPDal.Reader_Count = 1 Then
                                                    ' finally, test if the quickpostingaccounts for E-rente is configured
                                                    ' find amounts and accounts needed in quickposting
                                                    ' ClaimRemit, ClaimAmount
                                                    ' Find purring parameters in Adjustmens array
                                                    For j = 0 To UBound(aAdjustments, 2) Step 1
                                                        ' The fee amount and its MATCH_ID come from the
                                                        ' adjustment whose column 8 is exactly Purregebyr.
                                                        ' If there are several, the last one wins. A
                                                        ' non-numeric column 0 makes CDbl throw, and the
                                                        ' payment is reset.
                                                        If aAdjustments(8, j) = "Purregebyr" Then
                                                            sKIDClaim = aAdjustments(3, j)
                                                            dKIDClaimAmount = CDbl(aAdjustments(0, j))
                                                        End If
                                                    Next
                                                    ' In order to test for quickposting-account of E-Rente
                                                    ' set up two arrays of objects, one containing account names from codefile,
                                                    ' another containing ->accounts<- from Quickposting
                                                    ' The arrays should have the same number of entry, just different info in each entry !
                                                    aQuickPostingAccounts = bb_utils.GetQuickPostingAccounts(oPayment.VB_Profile.Company_ID, oClient.Client_ID, False)
                                                    ' The interest MATCH_ID comes from column 1 of the
                                                    ' quick-posting entry named exactly Renteinntekter.
                                                    For j = 0 To UBound(aQuickPostingAccounts, 2) Step 1
                                                        If aQuickPostingAccounts(0, j) = "Renteinntekter" Then
                                                            sKIDInterest = aQuickPostingAccounts(1, j)
                                                        End If
                                                    Next

                                                    ' Find difference in Amount and packamount; should be Interest or Claim;
                                                    bOKERP = True
                                                    dInterest = 0

                                                    ' The fee amount, the fee ID and the interest ID
                                                    ' must all be present, or the ERP row is not used.
                                                    If dKIDClaimAmount = 0 Then
                                                        bOKERP = False
                                                    End If
                                                    If EmptyString(sKIDClaim) Then
                                                        bOKERP = False
                                                    End If
                                                    If EmptyString(sKIDInterest) Then
                                                        bOKERP = False
                                                    End If

                                                    ' The paid amount minus the fee must cover the open
                                                    ' item, and the rest becomes interest. Example: paid
                                                    ' 1250, fee 65 and open 1100 give interest 85. Paid
                                                    ' 1150 leaves 1085, which is below 1100, so it is
                                                    ' rejected.
                                                    If oInvoice.MON_InvoiceAmount - dKIDClaimAmount >= oMyERPDal.Amount Then
                                                        dInterest = oInvoice.MON_InvoiceAmount - dKIDClaimAmount - oMyERPDal.Amount
                                                    Else
                                                        bOKERP = False
                                                    End If

                                                    ' The original invoice is replaced by up to three
                                                    ' final items that add up to the paid amount: the
                                                    ' ERP item, the fee and, if above 0, the interest.
                                                    If bOKERP Then

                                                        ' We are ok if allready here
                                                        ' Remove original invoice
                                                        oInvoice.MATCH_Final = False

                                                        ' Add two new invoices
                                                        ' To let PelnoVik create the payment-status-invoice, we MUST delete
                                                        '  UniqueID and leave it vbNullString
                                                        ' New : Somehow deleted MATCH_ID above; needed, so set it again
                                                        oNewInvoice = oPayment.Invoices.Add("")
                                                        ' Should not be "final", otherwise we dont get the statusvoucher
                                                        oNewInvoice.MATCH_Original = False
                                                        oNewInvoice.MATCH_Final = True
                                                        oNewInvoice.MATCH_Matched = True
                                                        oNewInvoice.StatusCode = "02"
                                                        oNewInvoice.VB_Profile = oPayment.VB_Profile
                                                        oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                                        ' The ERP item carries the open amount from the row,
                                                        ' not the paid amount.
                                                        oNewInvoice.MON_InvoiceAmount = oMyERPDal.Amount
                                                        oNewInvoice.MON_TransferredAmount = oMyERPDal.Amount
                                                        oNewInvoice.MON_AccountAmount = oMyERPDal.Amount
                                                        oNewInvoice.CustomerNo = oMyERPDal.CustomerNo
                                                        oNewInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                                                        oNewInvoice.MATCH_ID = oMyERPDal.MatchID
                                                        If InStr(1, sMySQLErp, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                            oNewInvoice.MyField = oMyERPDal.MyField
                                                        End If
                                                        If InStr(1, sMySQLErp, "BBRET_ClientNo", CompareMethod.Text) > 0 Then
                                                            oNewInvoice.MATCH_ClientNo = oMyERPDal.ClientNo
                                                        End If
                                                        If InStr(1, sMySQLErp, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                            oNewInvoice.MATCH_ERPName = oMyERPDal.Name
                                                        End If

                                                        oNewInvoice = oPayment.Invoices.Add("")

                                                        oNewInvoice.MATCH_Final = True
                                                        ' Match = False will give statusvoucher;
                                                        oNewInvoice.MATCH_Matched = True
                                                        oNewInvoice.MATCH_Original = False
                                                        'Don't remove the invoicenumbers, because these are
                                                        ' used both for creating BBRET_Claim, and for export for Velvirel
                                                        oNewInvoice.StatusCode = "02"
                                                        oNewInvoice.VB_Profile = oPayment.VB_Profile
                                                        ' The fee item is typed MatchedOnLevel2AndKID and
                                                        ' uses the fee adjustment's ID as MATCH_ID.
                                                        oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnLevel2AndKID
                                                        oNewInvoice.MON_InvoiceAmount = dKIDClaimAmount
                                                        oNewInvoice.MON_TransferredAmount = dKIDClaimAmount
                                                        oNewInvoice.MON_AccountAmount = dKIDClaimAmount
                                                        oNewInvoice.MATCH_ID = sKIDClaim
                                                        If InStr(1, sMySQLErp, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                            oNewInvoice.MyField = oMyERPDal.MyField
                                                        End If
                                                        ' moved VBProfile to top in 20091013
                                                        ' moved from below end if in 20080314
                                                        oNewInvoice.VB_Profile = oPayment.VB_Profile
                                                        If InStr(1, sMySQLErp, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                            oNewInvoice.MATCH_ERPName = oMyERPDal.Name
                                                        End If

                                                        ' If the payment equals fee plus open amount
                                                        ' exactly, no interest item is added.
                                                        If dInterest > 0 Then
                                                            oNewInvoice = oPayment.Invoices.Add("")
                                                            oNewInvoice.MATCH_Final = True
                                                            ' Match = False will give statusvoucher;
                                                            oNewInvoice.MATCH_Matched = True
                                                            oNewInvoice.MATCH_Original = False
                                                            'Don't remove the invoicenumbers, because these are
                                                            ' used both for creating BBRET_Claim, and for export for Velvirel
                                                            oNewInvoice.StatusCode = "02"
                                                            oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnLevel2AndKID
                                                            oNewInvoice.VB_Profile = oPayment.VB_Profile
                                                            oNewInvoice.MON_InvoiceAmount = dInterest
                                                            oNewInvoice.MON_TransferredAmount = dInterest
                                                            oNewInvoice.MON_AccountAmount = dInterest
                                                            oNewInvoice.MATCH_ID = sKIDInterest
                                                            If InStr(1, sMySQLErp, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                                oNewInvoice.MyField = oMyERPDal.MyField
                                                            End If
                                                            ' moved VBProfile to top in 20091013
                                                            ' moved from below end if in 20080314
                                                            oNewInvoice.VB_Profile = oPayment.VB_Profile
                                                            If InStr(1, sMySQLErp, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                                oNewInvoice.MATCH_ERPName = oMyERPDal.Name
                                                            End If

                                                        End If
                                                        bResult = True
                                                        ' Leaves the format loop, so the first format that
                                                        ' matched wins.
                                                        oMyERPDal.Reader_Close()
                                                        Exit For
                                                    End If
                                                Else
                                                    Exit Do
                                                End If

                                            Loop
                                        Else
                                            ' Kid on Payment, but not a match on both KID and amount on ERP
                                            bAllOK = False
                                        End If
                                    Else
                                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyERPDal.ErrorMessage)
                                    End If
                                    oMyERPDal.Reader_Close()
                                Else
                                    ' Invalid KID
                                End If
                            Next i
                        Next oInvoice
                        If bResult Then
                            oPayment.MATCH_HowMatched = "Avstemt KID med purring"
                            ' A fee match gives PartlyMatched, never Matched.
                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.PartlyMatched
                        Else
                            bResult = False
                        End If
                    End If
                End If


            End If
        Catch ex As System.Exception

            ' The payment is reset with MATCH_Reset, and the exception message is not kept.
            oPayment.MATCH_Reset()
            bResult = False

        End Try
        Return bResult

    End Function

End Module
