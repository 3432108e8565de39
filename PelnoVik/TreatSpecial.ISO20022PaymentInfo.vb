' Looks up a stored payment through its own reference and checks that its invoice rows add up to
' the payment's invoice amount. For the returned rows it splits the transferred and account
' amounts across them, or it reloads the payment and its batch data into live objects. Both
' functions search by Ref_Own and by Ref_Own_PelnoVikGenerated, with the flags deciding which
' column is tried first. Both sum the Invoice rows and compare the total with the payment, raising
' an error or asking the user on a mismatch. Both read the bank code, import format and Special
' from the module's oBabelFile, and reuse one OleDb command, closing each reader before the next
' query.
Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module TreatSpecial

    ''' <summary>
    ''' Returns a 6-by-n Double array with one column per matching Payment row: indexes 0 to 2 hold
    ''' the BabelFile, Batch and Payment IDs, 3 holds that payment's invoice amount, 4 its share of
    ''' the transferred amount and 5 its share of the account amount. For the listed bank and format
    ''' cases it may also overwrite oLocalPayment's invoice and transferred amounts with the summed
    ''' invoice rows.
    ''' </summary>
    Private Function ISO20022_RetrievePaymentInfoPreProcess(ByVal bSQLServer As Boolean, ByVal iCompanyNo As Integer, ByVal my_AccessConnection As System.Data.OleDb.OleDbConnection, ByVal sRef_Own_PelnoVikGenerated As String, ByVal bCalledFromBatchOrBabel As Boolean, ByVal bEndToEndRefFromBabel As Boolean, ByRef oLocalPayment As Payment, ByVal bSilent As Boolean) As Double(,)
        Dim sSQL As String
        Dim sSQL2 As String
        Dim oAccPayREADER As System.Data.OleDb.OleDbDataReader = Nothing
        Dim oAccPayCommand As System.Data.OleDb.OleDbCommand = Nothing
        Dim aPayIDArray(,) As Double
        Dim nPayCounter As Double
        Dim nSumAccountAmount, nFactor As Double
        Dim nCounter As Double

        'SELECT the Payments

        If Not bCalledFromBatchOrBabel And Not bEndToEndRefFromBabel Then
            ' When neither flag is set, Ref_Own is searched first and Ref_Own_PelnoVikGenerated is
            ' the fallback. Otherwise the order is reversed. Single quotes are doubled so that the
            ' trimmed reference stays inside the SQL string literal.
            sSQL = "SELECT BabelFile_Id, Batch_Id, Payment_Id, MON_InvoiceAmount FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
            sSQL2 = "SELECT BabelFile_Id, Batch_Id, Payment_Id, MON_InvoiceAmount FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own_PelnoVikGenerated = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
        Else
            sSQL = "SELECT BabelFile_Id, Batch_Id, Payment_Id, MON_InvoiceAmount FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own_PelnoVikGenerated = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
            sSQL2 = "SELECT BabelFile_Id, Batch_Id, Payment_Id, MON_InvoiceAmount FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
        End If

        oAccPayCommand = my_AccessConnection.CreateCommand
        oAccPayCommand.CommandType = CommandType.Text
        oAccPayCommand.Connection = my_AccessConnection
        oAccPayCommand.CommandText = sSQL
        oAccPayREADER = oAccPayCommand.ExecuteReader

        ' Every row of the first query that returns rows is collected. The second query runs only
        ' when the first query finds nothing.
        If oAccPayREADER.HasRows Then
            nPayCounter = 0
            Do While oAccPayREADER.Read
                ' ReDim Preserve can only grow the last dimension, so the array grows one payment
                ' column per row. Indexes 4 and 5 start at zero until the allocation below fills
                ' them.
                ReDim Preserve aPayIDArray(5, nPayCounter)
                aPayIDArray(0, nPayCounter) = oAccPayREADER.GetInt32(0)
                aPayIDArray(1, nPayCounter) = oAccPayREADER.GetInt32(1)
                aPayIDArray(2, nPayCounter) = oAccPayREADER.GetInt32(2)
                aPayIDArray(3, nPayCounter) = oAccPayREADER.GetDouble(3)
                nPayCounter = nPayCounter + 1
                If nPayCounter > 1 Then
                    nPayCounter = nPayCounter
                End If
            Loop
        Else
            ' The first reader is closed before the fallback query is run on the same connection.
            oAccPayREADER.Close()
            oAccPayCommand = my_AccessConnection.CreateCommand
            oAccPayCommand.CommandType = CommandType.Text
            oAccPayCommand.Connection = my_AccessConnection
            oAccPayCommand.CommandText = sSQL2
            oAccPayREADER = oAccPayCommand.ExecuteReader

            If oAccPayREADER.HasRows Then
                Do While oAccPayREADER.Read
                    ' nPayCounter is still 0 here because the first query returned no rows, so
                    ' filling starts at column 0.
                    ReDim Preserve aPayIDArray(5, nPayCounter)
                    aPayIDArray(0, nPayCounter) = oAccPayREADER.GetInt32(0)
                    aPayIDArray(1, nPayCounter) = oAccPayREADER.GetInt32(1)
                    aPayIDArray(2, nPayCounter) = oAccPayREADER.GetInt32(2)
                    aPayIDArray(3, nPayCounter) = oAccPayREADER.GetDouble(3)
                    nPayCounter = nPayCounter + 1
                    If nPayCounter > 1 Then
                        nPayCounter = nPayCounter
                    End If
                Loop
            Else
                ' OBS Vi kan ha recalc payment
            End If
        End If

        ' The reader is closed before the per-payment invoice queries reuse the command.
        If Not oAccPayREADER Is Nothing Then
            If Not oAccPayREADER.IsClosed Then
                oAccPayREADER.Close()
            End If
        End If

        ' Adjust invoice amount
        ' 23.09.2020 Need to sum each batch individually. For normal ISO20022 we take total of invoice and transferred per payment
        ' In Zenmetro BGMax, each batch may be with different currency

        Dim nSumAmount, nSumTransAmount As Double
        Dim nOBFIndex As Double

        ' These totals cover the Invoice rows of every payment found above, not only the first
        ' one.
        nSumAmount = 0
        nSumTransAmount = 0

        For nCounter = 0 To nPayCounter - 1
            sSQL = "SELECT Invoice_ID, StatusCode, Cancel, MON_DiscountAmount, MON_InvoiceAmount, MON_TransferredAmount, MON_AccountAmount, MON_LocalAmount, "
            sSQL = sSQL & "AmountSetTransferred, AmountSetInvoice, REF_Own, REF_Bank, InvoiceNo, CustomerNo, Unique_Id, STATEBANK_Code, "
            sSQL = sSQL & "STATEBANK_Text, STATEBANK_DATE, Extra1, MATCH_Original, MATCH_Final, MATCH_Matched, MyField, MATCH_Type, "
            sSQL = sSQL & "MATCH_ID, MATCH_ClientNo, MATCH_VATCode, MATCH_ERPName, MATCH_PartlyPaid "
            ' Each iteration selects the invoices of one found payment, using the three IDs stored
            ' in its column.
            sSQL = sSQL & "FROM Invoice WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & aPayIDArray(0, nCounter).ToString & " AND Batch_ID = " & aPayIDArray(1, nCounter).ToString & " AND Payment_ID = " & aPayIDArray(2, nCounter).ToString & " ORDER BY Invoice_ID"
            ' The command from the lookup above is normally still set. It is only created here if
            ' it is missing.
            If oAccPayCommand Is Nothing Then
                oAccPayCommand = my_AccessConnection.CreateCommand
                oAccPayCommand.CommandType = CommandType.Text
                oAccPayCommand.Connection = my_AccessConnection
            End If

            oAccPayCommand.CommandText = sSQL
            oAccPayREADER = oAccPayCommand.ExecuteReader

            ' Index 4 is Invoice.MON_InvoiceAmount and index 5 is Invoice.MON_TransferredAmount,
            ' following the column order of the SELECT.
            If oAccPayREADER.HasRows Then
                Do While oAccPayREADER.Read
                    nSumAmount = nSumAmount + oAccPayREADER.GetDouble(4)
                    nSumTransAmount = nSumTransAmount + oAccPayREADER.GetDouble(5)
                Loop
            End If

            If Not oAccPayREADER Is Nothing Then
                If Not oAccPayREADER.IsClosed Then
                    oAccPayREADER.Close()
                End If
            End If
        Next nCounter

        ' For these bank codes with BGMax import, the payment's amounts become the sums over all
        ' found payments. Because the assignments sit inside the invoice loop, they take effect
        ' only when oLocalPayment has at least one invoice.
        If (IsDanskeBank(oBabelFile.BankByCode) Or oBabelFile.BankByCode = BabelFiles.Bank.ZenmeTro_BGMAX) And oBabelFile.ImportFormat = BabelFiles.FileType.BGMax Then
            For Each oInvoice In oLocalPayment.Invoices
                oLocalPayment.MON_InvoiceAmount = nSumAmount
                oLocalPayment.MON_TransferredAmount = nSumTransAmount
            Next oInvoice
        End If

        ' The same replacement applies to these bank codes when the import format is
        ' ISO20022_NDEAcrLevel or BGMax.
        If (IsMiderel(oBabelFile.BankByCode) Or oBabelFile.BankByCode = BabelFiles.Bank.Miderel_FI Or oBabelFile.BankByCode = BabelFiles.Bank.Miderel_SE) And (oBabelFile.ImportFormat = BabelFiles.FileType.ISO20022_NDEAcrLevel Or oBabelFile.ImportFormat = BabelFiles.FileType.BGMax) Then
            For Each oInvoice In oLocalPayment.Invoices
                oLocalPayment.MON_InvoiceAmount = nSumAmount
                oLocalPayment.MON_TransferredAmount = nSumTransAmount
            Next oInvoice
        End If

        ' The check and the allocation run only when not called from batch or Babel. In that case
        ' indexes 4 and 5 of the result remain zero.
        If Not bCalledFromBatchOrBabel Then
            ' For SYVOVEL the sum is replaced by the payment's own amount, so the comparison
            ' below always matches.
            If oBabelFile.Special = "SYVOVEL" Then
                nSumAmount = oLocalPayment.MON_InvoiceAmount
            End If
            ' A mismatch means the stored invoice rows do not match the payment. If the user
            ' answers No, no exception is raised, but the allocation in the Else branch is skipped
            ' and indexes 4 and 5 stay zero.
            If Not IsEqualAmount(oLocalPayment.MON_InvoiceAmount, nSumAmount) Then
                ' One of the ID's is wrong !!!!!
                If Not bSilent Then
                    If MsgBox(LRSCommon(64084, ConvertFromAmountToString(oLocalPayment.MON_InvoiceAmount, " ", ","), ConvertFromAmountToString(nSumAmount, ".", ",")) & vbCrLf & vbCrLf & LRSCommon(64085), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Pelnovik") = MsgBoxResult.Yes Then
                        Throw New Exception("Function: ISO20022_RetrievePaymentInfoPreProcess: " & LRSCommon(64084, ConvertFromAmountToString(oLocalPayment.MON_InvoiceAmount, " ", ","), ConvertFromAmountToString(nSumAmount, ".", ",")))
                    End If
                Else
                    ' In silent mode a mismatch always raises an exception, with no prompt.
                    Throw New Exception("Function: ISO20022_RetrievePaymentInfoPreProcess: " & LRSCommon(64084, ConvertFromAmountToString(oLocalPayment.MON_InvoiceAmount, " ", ","), ConvertFromAmountToString(nSumAmount, ".", ",")))
                End If
            Else

                ' Set Factored amount for each invoice

                If aPayIDArray.GetUpperBound(1) = 0 Then
                    aPayIDArray(4, 0) = oLocalPayment.MON_TransferredAmount
                    aPayIDArray(5, 0) = oLocalPayment.MON_AccountAmount
                    ' For SYVOVEL both the invoice amount and the transferred share are set to
                    ' the account amount.
                    If oBabelFile.Special = "SYVOVEL" Then
                        aPayIDArray(3, 0) = oLocalPayment.MON_AccountAmount
                        aPayIDArray(4, 0) = oLocalPayment.MON_AccountAmount
                    End If
                Else

                    ' With several columns, each column gets its invoice amount scaled by
                    ' transferred/invoice and rounded to a whole number. For example, with invoice
                    ' total 100, transferred 50 and columns 33, 33 and 34, Math.Round rounds 16.5
                    ' to the even 16, giving 16, 16 and 17 (sum 49). The first column is then
                    ' raised to 17, so the parts add up to exactly 50.
                    If oLocalPayment.MON_TransferredAmount = 0 Then
                        ' Only column 0 is set explicitly. The other columns already hold zero
                        ' from ReDim.
                        aPayIDArray(4, 0) = 0
                    ElseIf oLocalPayment.MON_InvoiceAmount = oLocalPayment.MON_TransferredAmount Then
                        ' When the invoice and transferred amounts are equal, no scaling is
                        ' needed, and each column's invoice amount is copied as is.
                        For nCounter = 0 To aPayIDArray.GetUpperBound(1)
                            aPayIDArray(4, nCounter) = aPayIDArray(3, nCounter)
                        Next nCounter
                    Else
                        nSumTransAmount = 0
                        nFactor = CDbl(oLocalPayment.MON_TransferredAmount / oLocalPayment.MON_InvoiceAmount)
                        For nCounter = 0 To aPayIDArray.GetUpperBound(1)
                            aPayIDArray(4, nCounter) = System.Math.Round(aPayIDArray(3, nCounter) * (nFactor), 0)
                            nSumTransAmount = nSumTransAmount + aPayIDArray(4, nCounter)
                        Next nCounter
                        ' The rounding remainder, the difference between the payment's transferred
                        ' amount and the sum of the rounded parts, is put on the first column.
                        aPayIDArray(4, 0) = aPayIDArray(4, 0) + oLocalPayment.MON_TransferredAmount - nSumTransAmount
                    End If

                    'Adjust Account amount
                    If oLocalPayment.MON_AccountAmount = 0 Then
                        aPayIDArray(5, 0) = 0
                    ElseIf oLocalPayment.MON_InvoiceAmount = oLocalPayment.MON_AccountAmount Then
                        For nCounter = 0 To aPayIDArray.GetUpperBound(1)
                            aPayIDArray(5, nCounter) = aPayIDArray(3, nCounter)
                        Next nCounter
                    Else
                        nSumAccountAmount = 0
                        nFactor = oLocalPayment.MON_AccountAmount / oLocalPayment.MON_InvoiceAmount
                        For nCounter = 0 To aPayIDArray.GetUpperBound(1)
                            aPayIDArray(5, nCounter) = System.Math.Round(aPayIDArray(3, nCounter) * (nFactor), 0)
                            nSumAccountAmount = nSumAccountAmount + aPayIDArray(5, nCounter)
                        Next nCounter
                        aPayIDArray(5, 0) = aPayIDArray(5, 0) + oLocalPayment.MON_AccountAmount - nSumAccountAmount
                    End If

                End If
            End If
        End If

        If Not oAccPayREADER Is Nothing Then
            If Not oAccPayREADER.IsClosed Then
                oAccPayREADER.Close()
            End If
        End If

        ' If neither query found a payment, aPayIDArray was never dimensioned and the function
        ' returns Nothing.
        ISO20022_RetrievePaymentInfoPreProcess = aPayIDArray

    End Function

    ''' <summary>
    ''' Reloads a payment identified by reference into oPayment and refreshes some of oBatch's
    ''' fields from the Batch row. Caller-side fields are restored afterwards, so the database
    ''' values do not replace what the caller had set. Failures are reported as exceptions carrying
    ''' codes 1001 (no payment) or 1002 (mismatch, or batch or payment row missing).
    ''' </summary>
    Private Function ISO20022_RetrievePaymentInfo(ByVal bSQLServer As Boolean, ByVal oPayment As Payment, ByVal oBatch As Batch, ByVal iCompanyNo As Integer, ByVal my_AccessConnection As System.Data.OleDb.OleDbConnection, ByVal sRef_Own_PelnoVikGenerated As String, ByVal bCalledFromBatchOrBabel As Boolean, ByVal bEndToEndRefFromBabel As Boolean) As Payment
        ' New 06.06.2016
        ' As for ZENMETRO TBIO, we are checking invoice amounts in babelfile/batch vs total amount on invoices

        Dim sErrorString As String = ""
        Dim nBabelFile_ID As Long = 0
        Dim nBatch_ID As Long = 0
        Dim nPayment_ID As Long = 0
        Dim oInvoices As Invoices
        Dim nPayCounter As Integer = 0
        Dim bReturnValue As Boolean = True
        Dim nSumAmount, nSumTransAmount As Double
        Dim sPaymentSelect As String = String.Empty
        Dim sSQL As String
        Dim sSQL2 As String

        '07.02.2023 Store original values, so that we may reset old amounts if "Recalc" fails
        Dim nOldIndex As Long = 0
        Dim sOldREF_Bank1 As String = String.Empty
        Dim nOldInvoiceAmount As Double = 0
        Dim sOldInvoiceCurrency As String = String.Empty
        Dim nOldLocalExchRate As Double = 0
        Dim nOldAccountExchRate As Double = 0
        Dim nOldVB_FilenameOut_ID As Integer = 0
        Dim nOldImportFormat As Integer = 0
        Dim bOldProfileInUse As Boolean = False
        Dim oOldVB_Profile As Profile = Nothing
        Dim oOldCargo As Cargo = Nothing
        Dim sOldClientNo As String = String.Empty
        Dim sOldStatus As String
        Dim sOldTransferred As Double = 0
        Dim sOldTransferredCurrency As String = String.Empty
        Dim sOldAccounted As Double = 0
        Dim sOldAccountedCurrency As String = String.Empty
        Dim sOldDateSettlement As String = String.Empty
        Dim sOldDateValue As String = String.Empty
        Dim sOldI_Account As String = String.Empty

        Dim oPayREADER As System.Data.OleDb.OleDbDataReader = Nothing
        Dim oPayCommand As System.Data.OleDb.OleDbCommand = Nothing
        Dim oPayTransaction As System.Data.OleDb.OleDbTransaction = Nothing

        ' Every failure, including those thrown inside this block, is rethrown by the Catch below
        ' with this function's name prefixed to the message.
        Try

            'SELECT the Payment
            If Not bCalledFromBatchOrBabel And Not bEndToEndRefFromBabel Then
                ' The lookup order matches the preprocess function: Ref_Own first when neither
                ' flag is set, and Ref_Own_PelnoVikGenerated first otherwise.
                sSQL = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own, VB_ClientNo, MON_TransferCurrency, MON_InvoiceCurrency FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
                sSQL2 = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own, VB_ClientNo, MON_TransferCurrency, MON_InvoiceCurrency FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own_PelnoVikGenerated = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
            Else
                sSQL = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own, VB_ClientNo, MON_TransferCurrency, MON_InvoiceCurrency FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own_PelnoVikGenerated = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
                sSQL2 = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own, VB_ClientNo, MON_TransferCurrency, MON_InvoiceCurrency FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
            End If

            oPayCommand = my_AccessConnection.CreateCommand
            oPayCommand.CommandType = CommandType.Text
            oPayCommand.Connection = my_AccessConnection
            oPayCommand.CommandText = sSQL
            oPayREADER = oPayCommand.ExecuteReader

            ' Only the first matching row is used, so if a reference matches several payments, the
            ' later ones are ignored.
            If oPayREADER.HasRows Then
                oPayREADER.Read()
                nBabelFile_ID = oPayREADER.GetInt32(0)
                nBatch_ID = oPayREADER.GetInt32(1)
                nPayment_ID = oPayREADER.GetInt32(2)

                ' REF_Own is always taken from the database. Client number and currencies are
                ' copied only when the caller's object has them empty.
                oPayment.REF_Own = oPayREADER.GetString(3).Trim
                If EmptyString(oPayment.VB_ClientNo) Then
                    ' 20.10.2021 - find the original one !!
                    oPayment.VB_ClientNo = oPayREADER.GetString(4).Trim
                End If
                If EmptyString(oPayment.MON_TransferCurrency) Then
                    oPayment.MON_TransferCurrency = oPayREADER.GetString(5).Trim
                End If
                If EmptyString(oPayment.MON_InvoiceCurrency) Then
                    oPayment.MON_InvoiceCurrency = oPayREADER.GetString(6).Trim
                End If

            Else

                ' Added 12.06.2018
                ' Should check also against REF_Own instead og REF_Own_PelnoVikGenerated
                ' may have reimport of unmatched, and then use related REF_own
                ' It will be correct that we use REF_Own for a reimport, and REF_Own_PelnoVikGenerated for a full import
                oPayREADER.Close()

                ' The first reader is closed before the command is replaced and the fallback query
                ' is run.
                oPayCommand = my_AccessConnection.CreateCommand
                oPayCommand.CommandType = CommandType.Text
                oPayCommand.Connection = my_AccessConnection
                oPayCommand.CommandText = sSQL2
                oPayREADER = oPayCommand.ExecuteReader

                If oPayREADER.HasRows Then
                    oPayREADER.Read()
                    nBabelFile_ID = oPayREADER.GetInt32(0)
                    nBatch_ID = oPayREADER.GetInt32(1)
                    nPayment_ID = oPayREADER.GetInt32(2)

                    oPayment.REF_Own = oPayREADER.GetString(3).Trim
                    If EmptyString(oPayment.VB_ClientNo) Then
                        ' 20.10.2021 - find the original one !!
                        oPayment.VB_ClientNo = oPayREADER.GetString(4).Trim
                    End If
                    If EmptyString(oPayment.MON_TransferCurrency) Then
                        oPayment.MON_TransferCurrency = oPayREADER.GetString(5).Trim
                    End If
                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                        oPayment.MON_InvoiceCurrency = oPayREADER.GetString(6).Trim
                    End If

                Else
                    'No payment found
                    sErrorString = "1001"
                    ' Code 1001 is used when neither reference column matches any payment.
                    Throw New Exception(sErrorString & " " & LRS(60408, "Payment ID " & Trim(sRef_Own_PelnoVikGenerated)))
                End If
            End If

            If Not oPayREADER Is Nothing Then
                If Not oPayREADER.IsClosed Then
                    oPayREADER.Close()
                End If
            End If

            'SELECT the Invoice(s)
            ' 10.07.2020 added column Cancel
            sSQL = "SELECT Invoice_ID, StatusCode, Cancel, MON_DiscountAmount, MON_InvoiceAmount, MON_TransferredAmount, MON_AccountAmount, MON_LocalAmount, "
            sSQL = sSQL & "AmountSetTransferred, AmountSetInvoice, REF_Own, REF_Bank, InvoiceNo, CustomerNo, Unique_Id, STATEBANK_Code, "
            sSQL = sSQL & "STATEBANK_Text, STATEBANK_DATE, Extra1, MATCH_Original, MATCH_Final, MATCH_Matched, MyField, MATCH_Type, "
            sSQL = sSQL & "MATCH_ID, MATCH_ClientNo, MATCH_VATCode, MATCH_ERPName, MATCH_PartlyPaid "

            ' These are the invoices of the single payment found above, ordered by Invoice_ID.
            sSQL = sSQL & "FROM Invoice WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & nBabelFile_ID.ToString & " AND Batch_ID = " & nBatch_ID.ToString & " AND Payment_ID = " & nPayment_ID.ToString & " ORDER BY Invoice_ID"
            If oPayCommand Is Nothing Then
                oPayCommand = my_AccessConnection.CreateCommand
                oPayCommand.CommandType = CommandType.Text
                oPayCommand.Connection = my_AccessConnection
            End If

            oPayCommand.CommandText = sSQL
            oPayREADER = oPayCommand.ExecuteReader

            ' If the payment has no invoice rows, neither the amount replacement nor the mismatch
            ' check below runs.
            If oPayREADER.HasRows Then
                ' Sum payments
                nSumAmount = 0
                nSumTransAmount = 0
                Do While oPayREADER.Read
                    nSumAmount = nSumAmount + oPayREADER.GetDouble(4)
                    nSumTransAmount = nSumTransAmount + oPayREADER.GetDouble(5)
                Loop

                ' 23.09.2020 Need to sum each batch individually. For normal ISO20022 we take total of invoice and transferred per payment
                ' In Zenmetro BGMax, each batch may be with different currency

                If (IsDanskeBank(oBabelFile.BankByCode) Or oBabelFile.BankByCode = BabelFiles.Bank.ZenmeTro_BGMAX) And oBatch.ImportFormat = BabelFiles.FileType.BGMax Then
                    ' This is the same bank and format replacement as in the preprocess function,
                    ' but the format is taken from oBatch instead of the file. As there, it only
                    ' takes effect when oPayment has invoices.
                    For Each oInvoice In oPayment.Invoices
                        oPayment.MON_InvoiceAmount = nSumAmount
                        oPayment.MON_TransferredAmount = nSumTransAmount
                    Next oInvoice
                End If

                ' Unlike the preprocess function, only IsMiderel is tested here, without the
                ' separate _FI and _SE bank codes.
                If IsMiderel(oBabelFile.BankByCode) And (oBatch.ImportFormat = BabelFiles.FileType.ISO20022_NDEAcrLevel Or oBatch.ImportFormat = BabelFiles.FileType.BGMax) Then
                    For Each oInvoice In oPayment.Invoices
                        oPayment.MON_InvoiceAmount = nSumAmount
                        oPayment.MON_TransferredAmount = nSumTransAmount
                    Next oInvoice
                End If

                If Not bCalledFromBatchOrBabel Then
                    If oBabelFile.Special = "SYVOVEL" Then
                        nSumAmount = oPayment.MON_InvoiceAmount
                    End If
                    ' The user is always asked here, because there is no silent option. Yes aborts
                    ' with code 1002, and No continues with the reload.
                    If Not IsEqualAmount(oPayment.MON_InvoiceAmount, nSumAmount) Then
                        ' One of the ID's is wrong !!!!!'
                        If MsgBox(LRSCommon(64084, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ","), ConvertFromAmountToString(nSumAmount, ".", ",")) & vbCrLf & vbCrLf & LRSCommon(64085), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "Pelnovik") = MsgBoxResult.Yes Then
                            bReturnValue = False
                            ' 02.07.2018
                            sErrorString = "1002"
                            Throw New Exception("Function: ISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString & ": " & LRSCommon(64084, ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ","), ConvertFromAmountToString(nSumAmount, ".", ",")))
                        End If
                    End If
                End If
            End If

            ' These fields are captured before RetrieveData overwrites the payment, and they are
            ' written back after the reload when not called from batch or Babel.
            If Not bCalledFromBatchOrBabel Then
                ' 20.10.2021 - save some payment info before we reread, and check if change !!
                sOldREF_Bank1 = oPayment.REF_Bank1
                nOldInvoiceAmount = oPayment.MON_InvoiceAmount
                sOldInvoiceCurrency = oPayment.MON_InvoiceCurrency
                nOldLocalExchRate = oPayment.MON_LocalExchRate
                nOldAccountExchRate = oPayment.MON_AccountExchRate
                nOldIndex = oPayment.Index
                nOldVB_FilenameOut_ID = oPayment.VB_FilenameOut_ID
                nOldImportFormat = oPayment.ImportFormat
                bOldProfileInUse = oPayment.VB_ProfileInUse
                If bOldProfileInUse Then
                    oOldVB_Profile = oPayment.VB_Profile
                End If
                oOldCargo = oPayment.Cargo
                sOldClientNo = oPayment.VB_ClientNo
            End If

            ' The status is always kept. Amounts, currencies and dates are only saved for status
            ' 02 payments, so that they can be restored after the reload.
            sOldStatus = oPayment.StatusCode
            If oPayment.StatusCode = "02" Then
                ' Recalc payment
                sOldTransferred = oPayment.MON_TransferredAmount
                sOldTransferredCurrency = oPayment.MON_TransferCurrency
                sOldAccounted = oPayment.MON_AccountAmount
                sOldAccountedCurrency = oPayment.MON_AccountCurrency
                sOldDateSettlement = oPayment.DATE_Payment
                sOldDateValue = oPayment.DATE_Value
            End If

            ' The existing invoices are dropped, so an empty collection is in place before the
            ' payment is reloaded.
            oPayment.Invoices = Nothing

            oPayment.Invoices = New valdeNia.Invoices

            'SELECT the Batch
            sSQL = "SELECT I_EnterpriseNo, ThisIsTBIO, I_Branch, REF_Own FROM Batch WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & nBabelFile_ID.ToString & " AND Batch_ID = " & nBatch_ID.ToString
            ' The Batch row supplies I_EnterpriseNo, ThisIsTBIO, I_Branch and REF_Own for oBatch.
            ' A missing row aborts with code 1002.
            If oPayCommand Is Nothing Then
                oPayCommand = my_AccessConnection.CreateCommand
                oPayCommand.CommandType = CommandType.Text
                oPayCommand.Connection = my_AccessConnection
            End If

            If Not oPayREADER Is Nothing Then
                If Not oPayREADER.IsClosed Then
                    oPayREADER.Close()
                End If
            End If
            oPayCommand.CommandText = sSQL
            oPayREADER = oPayCommand.ExecuteReader

            If oPayREADER.HasRows Then
                If oPayREADER.Read Then
                    ' I_EnterpriseNo is held in sOldI_Account and only assigned to oBatch at the
                    ' end, after the payment reload.
                    sOldI_Account = oPayREADER.GetString(0).Trim
                    oBatch.ThisIsTBIO = oPayREADER.GetBoolean(1)
                    oBatch.I_Branch = oPayREADER.GetString(2).Trim
                    If Not oPayREADER.IsDBNull(3) Then
                        ' A NULL REF_Own in the Batch row becomes an empty string rather than
                        ' raising an error.
                        oBatch.REF_Own = oPayREADER.GetString(3).Trim
                    Else
                        oBatch.REF_Own = ""
                    End If
                End If
            Else
                'No batch found
                bReturnValue = False
                ' 02.07.2018
                sErrorString = "1002"
                Throw New Exception("Function: ISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString)
            End If

            ' The column list comes from SQLToRetrievePaymentFromDatabase and is combined with
            ' this FROM/WHERE clause, so that it matches what RetrieveData reads.
            sPaymentSelect = SQLToRetrievePaymentFromDatabase()

            sSQL = sPaymentSelect & "FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & nBabelFile_ID.ToString & " AND Batch_ID = " & nBatch_ID.ToString
            sSQL = sSQL & " AND Payment_ID = " & nPayment_ID.ToString
            If oPayCommand Is Nothing Then
                oPayCommand = my_AccessConnection.CreateCommand
                oPayCommand.CommandType = CommandType.Text
                oPayCommand.Connection = my_AccessConnection
            End If

            If Not oPayREADER Is Nothing Then
                If Not oPayREADER.IsClosed Then
                    oPayREADER.Close()
                End If
            End If
            oPayCommand.CommandText = sSQL
            oPayREADER = oPayCommand.ExecuteReader

            If oPayREADER.HasRows Then
                ' RetrieveData fills oPayment from the open reader. A False result, or a missing
                ' Payment row, aborts with code 1002.
                If oPayREADER.Read Then

                    'Fill the payment object
                    If oPayment.RetrieveData(bSQLServer, oPayREADER.Link, my_AccessConnection.Link, False, iCompanyNo, nBabelFile_ID, nBatch_ID, nPayment_ID, True) Then
                        bReturnValue = True
                    Else
                        'No such Payment found
                        bReturnValue = False
                        sErrorString = "1002"
                        Throw New Exception("Function: ISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString)
                    End If
                End If
            Else
                bReturnValue = False
                sErrorString = "1002"
                Throw New Exception("Function: ISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString)
            End If

            ' 20.10.2021 - reset in payment object
            If Not bCalledFromBatchOrBabel Then
                ' The reload leaves the database values in place. These lines put back the
                ' caller's reference, invoice amount and currency, index, output file, import
                ' format, profile, cargo and client number.
                oPayment.REF_Bank1 = sOldREF_Bank1
                oPayment.MON_InvoiceAmount = nOldInvoiceAmount
                oPayment.MON_InvoiceCurrency = sOldInvoiceCurrency
                oPayment.Index = nOldIndex
                oPayment.VB_FilenameOut_ID = nOldVB_FilenameOut_ID
                oPayment.ImportFormat = nOldImportFormat
                oPayment.VB_ProfileInUse = bOldProfileInUse
                If bOldProfileInUse Then
                    oPayment.VB_Profile = oOldVB_Profile
                End If
                oPayment.Cargo = oOldCargo
                oPayment.VB_ClientNo = sOldClientNo
            End If

            ' The status saved before the reload is put back and copied to every reloaded invoice.
            oPayment.StatusCode = sOldStatus
            For Each oInvoice In oPayment.Invoices
                oInvoice.StatusCode = oPayment.StatusCode
            Next oInvoice

            ' Status "02" payments get back their amounts, currencies and dates from before the
            ' reload, and their exchange rates when not called from batch or Babel.
            If oPayment.StatusCode = "02" Then
                oPayment.MON_TransferredAmount = sOldTransferred
                oPayment.MON_TransferCurrency = sOldTransferredCurrency
                oPayment.MON_AccountAmount = sOldAccounted
                oPayment.MON_AccountCurrency = sOldAccountedCurrency
                ' REF_Bank1 here is the restored caller value when not called from batch or Babel.
                ' Otherwise it is whatever the reload set.
                oPayment.Payment_ID = oPayment.REF_Bank1 'Will be REF_In
                oPayment.DATE_Payment = sOldDateSettlement
                oPayment.DATE_Value = sOldDateValue
                If Not bCalledFromBatchOrBabel Then
                    oPayment.MON_LocalExchRate = nOldLocalExchRate
                    oPayment.MON_AccountExchRate = nOldAccountExchRate
                End If
                ' For SYVOVEL the transferred amount equals the invoice amount, and the first
                ' invoice, at index 1, gets both. At least one invoice must exist here.
                If oBabelFile.Special = "SYVOVEL" Then
                    oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                    oPayment.Invoices.Item(1).MON_InvoiceAmount = oPayment.MON_TransferredAmount
                    oPayment.Invoices.Item(1).MON_TransferredAmount = oPayment.MON_TransferredAmount
                    oPayment.PayType = "I"
                End If
            End If

            ' For the ISO20022_DB_POBSreimport format, a status 02 payment whose restored
            ' transferred amount is zero falls back to its invoice amount.
            If oPayment.StatusCode = "02" And oBatch.ImportFormat = BabelFiles.FileType.ISO20022_DB_POBSreimport Then
                If oPayment.MON_TransferredAmount = 0 Then
                    oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                End If
            End If

            ' The batch's I_EnterpriseNo is set only after the payment reload has succeeded.
            oBatch.I_EnterpriseNo = sOldI_Account

            ' The reader and command are released before the updated payment is returned.
            If Not oPayREADER Is Nothing Then
                If Not oPayREADER.IsClosed Then
                    oPayREADER.Close()
                End If
                oPayREADER = Nothing
            End If
            If Not oPayCommand Is Nothing Then
                oPayCommand.Dispose()
                oPayCommand = Nothing
            End If

            Return oPayment

        Catch ex As Exception
            If sErrorString = "1001" Then
            ElseIf sErrorString = "1002" Then
            ElseIf sErrorString = "1003" Then
            End If

            ' The same cleanup runs on failure. The new exception carries only the original
            ' message, not the original exception object.
            If Not oPayREADER Is Nothing Then
                If Not oPayREADER.IsClosed Then
                    oPayREADER.Close()
                End If
                oPayREADER = Nothing
            End If
            If Not oPayCommand Is Nothing Then
                oPayCommand.Dispose()
                oPayCommand = Nothing
            End If
            bReturnValue = False
            ' 02.07.2018
            Throw New Exception("Function: ISO20022_RetrievePaymentInfo" & vbCrLf & ex.Message)
        End Try

    End Function
End Module
