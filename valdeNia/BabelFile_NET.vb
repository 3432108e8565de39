' Reconciles and stores the amounts of an imported file held as a tree of Batches, Payments and
' Invoices. CalculateTotals sums invoice amounts up into payments, payments into batches and
' batches into the file. At each level it either checks the sum against a total stated in the file
' or writes the sum in as the total. SaveData inserts one Babelfile row through the caller's
' command and passes each exportable Batch to Batch.SaveData. RetrieveData does the reverse: it
' reads the caller's current Babelfile row and rebuilds Batches from a Batch query. The file ID
' loaded by RetrieveData into lDBBabelFileIndex is what SaveData uses when only one payment is
' saved.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility


Partial Public Class BabelFile

    ''' <summary>
    ''' Sums from the bottom up. An amount whose AmountSet flag is on is compared with its sum
    ''' through IsEqualAmount, and a mismatch raises an error. An amount whose flag is off is
    ''' overwritten by the sum. The three flags are ByRef, so the format overrides below also change
    ''' the caller's variables. Returns False when a check fails or an error reaches the local
    ''' handler.
    ''' </summary>
    Public Function CalculateTotals(ByRef bCheckTotals As Boolean, ByRef bCheckNegative As Boolean, Optional ByRef bCheckInvoice As Boolean = True) As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        '
        Dim i As Short
        ' Source and copy while the Freetexts of CREMUL invoices are folded into the first invoice
        ' in the mismatch branch below.
        Dim oPreviousFreetext As Freetext ' XNET 02.02.2011
        Dim oDestinationFreetext As Freetext
        ' Running sums, held in hundredths like all amounts here. The batch sums are reset for
        ' each batch; the file sums collect each batch's final amount.
        Dim nTotalBatchTransferredAmount As Double
        Dim nTotalBatchInvoiceAmount As Double
        Dim nTotalFileTransferredAmount As Double
        Dim nTotalFileInvoiceAmount As Double
        Dim nPaymentTransferred As Double
        Dim nPaymentInvoice As Double
        'Don't test negativt amount if one invoice is connected to this payment
        Dim bOneInvoicePositive As Boolean

        ' XNET - 08.06.2012
        Dim bNotSameAmount As Boolean
        ' Starts True and is set False only by a failed check. The file-level comparison runs only
        ' while it is still True.
        Dim bOK As Boolean
        bOK = True
        ' With bERR_UseErrorObject on, no local handler is installed, so a raised error goes
        ' straight to the caller instead of becoming a False result.
        If Not bERR_UseErrorObject Then On Error GoTo ERR_CalculateTotals
        ' Some formats may carry negative amounts, so the negative check is switched off for them:
        ' CREMUL from the DnBNOR_SE bank, both QuaneRia formats and the SG saldo file.
        If iImportFormat = BabelFiles.FileType.CREMUL Then
            If eBank = BabelFiles.Bank.DnBNOR_SE Then
                bCheckNegative = False
            End If
        End If
        If iImportFormat = BabelFiles.FileType.QUANERIABOLS Then bCheckNegative = False
        If iImportFormat = BabelFiles.FileType.QuaneRia_Faktura Then bCheckNegative = False
        If iImportFormat = BabelFiles.FileType.SG_SaldoFil_Aq Then
            'Maybe a credit saldo
            bCheckNegative = False
        End If
        ' For the camt.053 and camt.054 variants, invoices are not summed. Payment amounts are
        ' used as read and go straight into the batch sums.
        If iImportFormat = BabelFiles.FileType.Camt053 Or iImportFormat = BabelFiles.FileType.Camt053_Incoming Or iImportFormat = BabelFiles.FileType.Camt053_Outgoing Then
            bCheckInvoice = False
        End If
        If iImportFormat = BabelFiles.FileType.Camt054 Or iImportFormat = BabelFiles.FileType.Camt054_Incoming Or iImportFormat = BabelFiles.FileType.Camt054_Outgoing Then
            bCheckInvoice = False
        End If
        ' For client reporting files no total is compared, so every payment, batch and file amount
        ' is set to its computed sum.
        If iImportFormat = BabelFiles.FileType.SG_ClientReporting Then
            bCheckTotals = False 'Merket for test av totalsummer i Client reporting
        End If

        nTotalFileTransferredAmount = 0
        nTotalFileInvoiceAmount = 0

        For Each oBatch In Batches
            ' XNET - 22.12.2011 - total batch-verdier
            nTotalBatchTransferredAmount = 0
            nTotalBatchInvoiceAmount = 0

            For Each oPayment In oBatch.Payments

                If bCheckInvoice Then
                    nPaymentTransferred = 0
                    nPaymentInvoice = 0
                    bOneInvoicePositive = False
                    ' Both invoice amounts are summed on their own. For Telepay and Telepay2 only,
                    ' an invoice whose StatusCode has a numeric value above 2 marks the payment so
                    ' the negative check skips it. Val("02") is 2, which does not count; "03"
                    ' does.
                    For Each oInvoice In oPayment.Invoices

                        nPaymentTransferred = nPaymentTransferred + oInvoice.MON_TransferredAmount
                        nPaymentInvoice = nPaymentInvoice + oInvoice.MON_InvoiceAmount
                        If Val(oInvoice.StatusCode) > 2 And (iImportFormat = BabelFiles.FileType.Telepay Or iImportFormat = BabelFiles.FileType.Telepay2) Then
                            'Telepay
                            bOneInvoicePositive = True
                        End If

                    Next oInvoice

                    If bCheckTotals Then

                        If oPayment.AmountSetTransferred Then
                            If Not IsEqualAmount(oPayment.MON_TransferredAmount, nPaymentTransferred) Then
                                bNotSameAmount = True
                                ' XNET - 08.06.2012 - For formatet lagrer kun en total for Transferred, og siste/totalposten er lagt ut først
                                If BabelFiles.FileType.CREMUL = iImportFormat Then
                                    If oPayment.Invoices.Count > 0 Then
                                        ' Flytt til toppen
                                        ' Modify last invoice as the total for all
                                        For i = oPayment.Invoices.Count To 2 Step -1
                                            If i = 1 Then
                                                'Do nothing
                                            Else
                                                oInvoice = oPayment.Invoices.Item(i)
                                                For Each oPreviousFreetext In oInvoice.Freetexts
                                                    oDestinationFreetext = oPayment.Invoices.Item(1).Freetexts.Add("")
                                                    With oDestinationFreetext
                                                        .Qualifier = oPreviousFreetext.Qualifier
                                                        .Text = oPreviousFreetext.Text
                                                    End With
                                                Next oPreviousFreetext
                                                oPayment.Invoices.Remove((oInvoice.Index))

                                            End If 'If i = 1 Then
                                        Next i
                                        ' The remaining invoice takes over the payment's amounts,
                                        ' with its transferred amount taken from the payment's
                                        ' account amount. Its invoice number, customer number and
                                        ' unique id are cleared, so it stands for the whole
                                        ' payment.
                                        oPayment.Invoices.Item(1).MON_AccountAmount = oPayment.MON_AccountAmount
                                        oPayment.Invoices.Item(1).MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                        oPayment.Invoices.Item(1).MON_LocalAmount = oPayment.MON_LocalAmount
                                        oPayment.Invoices.Item(1).MON_TransferredAmount = oPayment.MON_AccountAmount
                                        oPayment.Invoices.Item(1).InvoiceNo = ""
                                        oPayment.Invoices.Item(1).CustomerNo = ""
                                        oPayment.Invoices.Item(1).Unique_Id = ""
                                        ' Setting the invoice sum to the payment's stated invoice
                                        ' amount lets the invoice check below pass. Pay code 629
                                        ' is then replaced by 601.
                                        nPaymentInvoice = oPayment.MON_InvoiceAmount
                                        If oPayment.PayCode = "629" Then oPayment.PayCode = "601"
                                        bNotSameAmount = False
                                    End If
                                End If
                                If bNotSameAmount Then
                                    ' LRS fills message 35019 with the computed and stated amounts
                                    ' divided by 100 (12345 shows as 123.45) and the field name.
                                    ' %4 in the text is replaced by the input file name, and text
                                    ' 10017 is appended.
                                    Err.Raise(35019, , Replace(LRS(35019, CDbl(nPaymentTransferred) / 100, CDbl(oPayment.MON_TransferredAmount) / 100, "MON_TransferredAmount"), "%4", sFilenameIn) & vbCrLf & vbCrLf & LRS(10017))

                                    ' Exits with RETURN FALSE

                                    bOK = False
                                    Exit For
                                End If
                            End If
                        Else
                            ' When the payment states no transferred amount, the invoice sum
                            ' becomes that amount.
                            oPayment.MON_TransferredAmount = nPaymentTransferred
                        End If

                        ' Same rule for the invoice amount. After a CREMUL collapse,
                        ' nPaymentInvoice already equals the stated amount.
                        If oPayment.AmountSetInvoice Then
                            If Not IsEqualAmount(oPayment.MON_InvoiceAmount, nPaymentInvoice) Then
                                Err.Raise(35019, , Replace(LRS(35019, CDbl(nPaymentInvoice) / 100, CDbl(oPayment.MON_InvoiceAmount) / 100, "MON_InvoiceAmount"), "%4", sFilenameIn) & vbCrLf & vbCrLf & LRS(10017))

                                ' Exits with RETURN FALSE

                                bOK = False
                                Exit For
                            End If
                        Else
                            oPayment.MON_InvoiceAmount = nPaymentInvoice
                        End If


                    Else
                        'If no total is spesified we will set the totals at once
                        oPayment.MON_TransferredAmount = nPaymentTransferred
                        oPayment.MON_InvoiceAmount = nPaymentInvoice
                    End If

                    ' A negative transferred or invoice amount raises 35021 with the payer's
                    ' E_Name. Cancelled payments and payments marked by a Telepay invoice above
                    ' are let through.
                    If bCheckNegative Then
                        If oPayment.MON_TransferredAmount < 0 Then
                            If Not oPayment.Cancel Then
                                If Not bOneInvoicePositive Then
                                    Err.Raise(35021, , LRS(35021, CDbl(oPayment.MON_TransferredAmount) / 100, "MON_TransferredAmount") & vbCrLf & oPayment.E_Name & vbCrLf & LRS(10017))

                                    ' Exits with RETURN FALSE

                                    bOK = False
                                    Exit For
                                End If
                            End If
                        End If
                        If oPayment.MON_InvoiceAmount < 0 Then
                            If Not oPayment.Cancel Then
                                If Not bOneInvoicePositive Then
                                    Err.Raise(35021, , LRS(35021, CDbl(oPayment.MON_InvoiceAmount) / 100, "MON_InvoiceAmount") & vbCrLf & oPayment.E_Name & vbCrLf & LRS(10017))

                                    ' Exits with RETURN FALSE

                                    bOK = False
                                    Exit For
                                End If
                            End If
                        End If
                    End If

                    ' PAYMUL batches count only positive payment amounts. Payments of 500, -200
                    ' and 300 give a batch sum of 800 here, against 600 in the branch below.
                    If oBatch.ImportFormat = BabelFiles.FileType.PAYMUL Then
                        If oPayment.MON_InvoiceAmount > 0 Then
                            nTotalBatchInvoiceAmount = nTotalBatchInvoiceAmount + oPayment.MON_InvoiceAmount
                        End If
                        If oPayment.MON_TransferredAmount > 0 Then
                            nTotalBatchTransferredAmount = nTotalBatchTransferredAmount + oPayment.MON_TransferredAmount
                        End If
                    Else
                        nTotalBatchTransferredAmount = nTotalBatchTransferredAmount + oPayment.MON_TransferredAmount
                        nTotalBatchInvoiceAmount = nTotalBatchInvoiceAmount + oPayment.MON_InvoiceAmount
                    End If
                Else
                    ' Without invoice summing, payment amounts feed the batch sums as they are,
                    ' with no per-payment check.
                    nTotalBatchTransferredAmount = nTotalBatchTransferredAmount + oPayment.MON_TransferredAmount
                    nTotalBatchInvoiceAmount = nTotalBatchInvoiceAmount + oPayment.MON_InvoiceAmount
                End If
            Next oPayment

            ' XNET - 08.06.2012
            If Not bOK Then
                ' Stops at the first batch with a failed payment check, which also skips its batch
                ' check and the file check.
                Exit For
            End If

            ' Batch totals follow the payment rule: a stated amount is compared with the sum of
            ' its payments (message 35020), and an unstated one is replaced by the sum. Unlike the
            ' payment check, this runs whether or not invoices were summed.
            If bCheckTotals Then
                If oBatch.AmountSetTransferred Then
                    If Not IsEqualAmount(oBatch.MON_TransferredAmount, nTotalBatchTransferredAmount) Then
                        Err.Raise(35020, , Replace(LRS(35020, CDbl(nTotalBatchTransferredAmount) / 100, CDbl(oBatch.MON_TransferredAmount) / 100, "MON_TransferredAmount"), "%4", sFilenameIn) & vbCrLf & vbCrLf & LRS(10017))

                        ' Exits with RETURN FALSE

                        bOK = False
                        Exit For
                    End If
                Else
                    oBatch.MON_TransferredAmount = nTotalBatchTransferredAmount
                End If
                If oBatch.AmountSetInvoice Then
                    If Not IsEqualAmount(oBatch.MON_InvoiceAmount, nTotalBatchInvoiceAmount) Then
                        Err.Raise(35020, , Replace(LRS(35020, CDbl(nTotalBatchInvoiceAmount) / 100, CDbl(oBatch.MON_InvoiceAmount) / 100, "MON_InvoiceAmount"), "%4", sFilenameIn) & vbCrLf & vbCrLf & LRS(10017))

                        ' Exits with RETURN FALSE

                        bOK = False
                        Exit For
                    End If
                Else
                    oBatch.MON_InvoiceAmount = nTotalBatchInvoiceAmount
                End If
            Else
                oBatch.MON_TransferredAmount = nTotalBatchTransferredAmount
                oBatch.MON_InvoiceAmount = nTotalBatchInvoiceAmount
            End If

            ' Adds the batch amount after it was checked or assigned, so a stated batch total is
            ' what the file sum uses.
            nTotalFileTransferredAmount = nTotalFileTransferredAmount + oBatch.MON_TransferredAmount
            nTotalFileInvoiceAmount = nTotalFileInvoiceAmount + oBatch.MON_InvoiceAmount

        Next oBatch

        ' The file level uses the class's own AmountSet flags and amounts. A mismatch raises
        ' 35022, otherwise the amounts take the sums.
        If bOK Then ' XNET 08.06.2012
            If bCheckTotals Then

                If bAmountSetTransferred Then
                    If Not IsEqualAmount(nMON_TransferredAmount, nTotalFileTransferredAmount) Then
                        Err.Raise(35022, , LRS(35022, CDbl(nTotalFileTransferredAmount) / 100, CDbl(nMON_TransferredAmount) / 100, "MON_TransferredAmount") & vbCrLf & vbCrLf & LRS(10017))

                        ' Exits with RETURN FALSE

                        bOK = False
                    End If
                Else
                    nMON_TransferredAmount = nTotalFileTransferredAmount
                End If
                If bAmountSetInvoice Then
                    If Not IsEqualAmount(nMON_InvoiceAmount, nTotalFileInvoiceAmount) Then
                        Err.Raise(35022, , LRS(35022, CDbl(nTotalFileInvoiceAmount) / 100, CDbl(nMON_InvoiceAmount) / 100, "MON_InvoiceAmount") & vbCrLf & vbCrLf & LRS(10017))

                        ' Exits with RETURN FALSE

                        bOK = False
                    End If
                Else
                    nMON_InvoiceAmount = nTotalFileInvoiceAmount
                End If
            Else
                nMON_TransferredAmount = nTotalFileTransferredAmount
                nMON_InvoiceAmount = nTotalFileInvoiceAmount
            End If
        End If
        ' XNET - 08.06.2012 
        CalculateTotals = bOK

        ' Releases the loop references before the normal exit.
        oBatch = Nothing
        oPayment = Nothing
        oInvoice = Nothing

        Exit Function

ERR_CalculateTotals:
        ' A description that starts with five numeric characters is split into lERR_Number and
        ' sERR_Message. For "35019: text", the number is 35019; because the sixth character is a
        ' colon, the message starts at character 8, giving "text".
        If IsNumeric(Left(Err.Description, 5)) Then
            lERR_Number = CInt(Val(Left(Err.Description, 5)))
        End If

        If Mid$(Err.Description, 6, 1) = ":" Or Mid$(Err.Description, 6, 1) = "-" Then
            sERR_Message = Mid$(Err.Description, 8)
        Else
            sERR_Message = Err.Description
        End If

        ' Clears any EDI mapping objects held by the file, so a failed run does not leave them
        ' set.
        If Not oEDIMappingDocument Is Nothing Then
            oEDIMappingDocument = Nothing
        End If
        If Not oEDIMapping Is Nothing Then
            oEDIMapping = Nothing
        End If

        CalculateTotals = False
    End Function


    ' XNET 13.06.2011, added parameter bOnlyReporting
    Public Function SaveData(ByVal bSQLServer As Boolean, ByRef myBBDB_AccessConnection As System.Data.OleDb.OleDbConnection, ByRef myBBDB_AccessCommand As System.Data.OleDb.OleDbCommand, ByRef bMatchedItemsOnly As Boolean, ByRef lMyID As Integer, ByRef bSaveOnlyThisPayment As Boolean, ByRef bMATCH_MatchOCR As Boolean, ByRef bFileExportedMark As Boolean, ByRef bSaveOnlyNameAndAddress As Boolean, Optional ByRef bUseCommitAgainstBBDB As Boolean = True, Optional ByVal bOnlyReporting As Boolean = False) As Boolean
        ' Writes this file to the database through the caller's command, then saves its batches.
        ' Returns the result of the last Batch.SaveData that was called. Any error leaves through
        ' ERR_SaveData as error 999.
        Dim sErrorText As String
        Dim bReturnValue As Boolean
        Dim sSQL As String
        '
        '
        Dim oBatch As Batch
        '
        Dim bExportBatch As Boolean
        ' Receives the Index of each exported batch and is passed on to Batch.SaveData.
        Dim lPayCodeCounter As Integer

        On Error GoTo ERR_SaveData

        ' XNET 15.08.2012
        ' added section for saving only NameAndAdress from the payment table

        If Not bSaveOnlyThisPayment Then

            ' We can ignore all test if bSaveOnlyThisPayment, this is a special case

            sSQL = "INSERT INTO Babelfile(Company_ID, Babelfile_ID, FilenameIn, File_ID, "
            ' The order of this column list must match the VALUES built below, one value at a
            ' time.
            sSQL = sSQL & "Ident_Sender, Ident_Receiver, MON_TransferredAmount, MON_InvoiceAmount, "
            sSQL = sSQL & "AmountSetTransferred, AmountSetInvoice, No_Of_Transactions, No_Of_Records, "
            sSQL = sSQL & "DATE_Production, ImportFormat, RejectsExists, FilenameInNo, "
            sSQL = sSQL & "FileFromBank, Version, EDI_Format, EDI_MessageNo, "
            sSQL = sSQL & "FileSetup_ID, XLanguage, ERPSystem, "
            sSQL = sSQL & "Bank, StatusCode, Exported, Special, Reporting, "
            sSQL = sSQL & "ImportDate, ImportTime, ProfileInUse, ERR_UseErrorObject, EDI_CreateCONTRLMessage) "

            ' Values are written into the SQL text. Strings are cut with Right to their last 100
            ' or 35 characters, and single quotes are doubled so the literal stays closed. Numbers
            ' go through Str, which always uses a period as the decimal separator and puts a space
            ' before non-negative values; Trim removes that space.
            sSQL = sSQL & "VALUES(" & Trim(Str(oProfile.Company_ID))
            sSQL = sSQL & ", " & Trim(Str(lMyID))
            sSQL = sSQL & ", '" & Replace(Right(sFilenameIn, 100), "'", "''") & "'"
            sSQL = sSQL & ", '" & Replace(Right(sFile_ID, 35), "'", "''") & "'"
            sSQL = sSQL & ", '" & Replace(sIDENT_Sender, "'", "''")
            sSQL = sSQL & "', '" & Replace(sIDENT_Receiver, "'", "''") & "'"
            sSQL = sSQL & ", " & Trim(Str(nMON_TransferredAmount))
            '
            If bSQLServer Then
                sSQL = sSQL & ", " & Trim(Str(nMON_InvoiceAmount))
                ' The SQL Server branch writes Boolean flags as CInt values, which in Visual Basic
                ' are -1 for True and 0 for False. The other branch writes Str of the flag.
                sSQL = sSQL & ", " & CStr(CInt(bAmountSetTransferred))
                sSQL = sSQL & ", " & CStr(CInt(bAmountSetInvoice))
                sSQL = sSQL & ", " & Trim(Str(nNo_Of_Transactions))
            Else
                sSQL = sSQL & ", " & Trim(Str(nMON_InvoiceAmount))
                sSQL = sSQL & ", " & Str(bAmountSetTransferred)
                sSQL = sSQL & ", " & Str(bAmountSetInvoice)
                sSQL = sSQL & ", " & Trim(Str(nNo_Of_Transactions))
            End If
            sSQL = sSQL & ", " & Trim(Str(nNo_Of_Records))
            ' The production date is stored as text through DateToString; RetrieveData reads it
            ' back with StringToDate.
            sSQL = sSQL & ", '" & DateToString(dDATE_Production)
            sSQL = sSQL & "', " & Trim(Str(CDbl(iImportFormat)))
            '
            If bSQLServer Then
                sSQL = sSQL & ", " & CStr(CInt(bRejectsExists))
                sSQL = sSQL & ", " & Trim(Str(iFilenameInNo))
                sSQL = sSQL & ", " & CStr(CInt(bFileFromBank))
                sSQL = sSQL & ", '" & Replace(sVersion, "'", "''")
                sSQL = sSQL & "', " & CStr(CInt(bEDI_Format))
                sSQL = sSQL & ", '" & Replace(Right(sEDI_MessageNo, 35), "'", "''")
            Else
                sSQL = sSQL & ", " & Str(bRejectsExists)
                sSQL = sSQL & ", " & Trim(Str(iFilenameInNo))
                sSQL = sSQL & ", " & Str(bFileFromBank)
                sSQL = sSQL & ", '" & Replace(sVersion, "'", "''")
                sSQL = sSQL & "', " & Str(bEDI_Format)
                sSQL = sSQL & ", '" & Replace(Right(sEDI_MessageNo, 35), "'", "''")
            End If
            sSQL = sSQL & "', " & Trim(Str(iFileSetup_ID))
            sSQL = sSQL & ", " & Trim(Str(lLanguage))
            sSQL = sSQL & ", '" & Replace(sERPSystem, "'", "''")
            sSQL = sSQL & "', " & Trim(Str(CDbl(eBank)))
            sSQL = sSQL & ", '" & Replace(sStatusCode, "'", "''")

            If bSQLServer Then

                sSQL = sSQL & "', " & CStr(CInt(bFileExportedMark))
                sSQL = sSQL & ", '" & Replace(sSpecial, "'", "''")
                ' The Reporting column comes from bOnlyReporting, as 1/0 or True/False depending
                ' on the database kind.
                If bOnlyReporting Then
                    sSQL = sSQL & "', 1"
                Else
                    sSQL = sSQL & "', 0"
                End If

            Else
                sSQL = sSQL & "', " & Str(bFileExportedMark)
                sSQL = sSQL & ", '" & Replace(sSpecial, "'", "''")
                If bOnlyReporting Then
                    sSQL = sSQL & "', True"
                Else
                    sSQL = sSQL & "', False"
                End If

            End If
            'UPGRADE_WARNING: Format has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
            sSQL = sSQL & ", '" & DateToString(Now()) & "', '"
            'UPGRADE_WARNING: Format has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
            sSQL = sSQL & Format(Now(), "HHmmss")

            ' After the import date and the time as HHmmss (14:05:09 becomes 140509), ProfileInUse
            ' and EDI_CreateCONTRLMessage close the statement. ERR_UseErrorObject is always stored
            ' as 0 or False.
            If bSQLServer Then
                sSQL = sSQL & "', " & CStr(CInt(bProfileInUse))
                sSQL = sSQL & ", 0"
                sSQL = sSQL & ", " & CStr(CInt(bEDI_CreateCONTRLMessage)) & ")"
            Else
                sSQL = sSQL & "', " & Str(bProfileInUse)
                sSQL = sSQL & ", False"
                sSQL = sSQL & ", " & Str(bEDI_CreateCONTRLMessage) & ")"
            End If
            myBBDB_AccessCommand.CommandText = sSQL
            ' Only exactly one inserted row counts as success. Any other count raises 14000 with
            ' the SQL text attached.
            If myBBDB_AccessCommand.ExecuteNonQuery() = 1 Then
            Else
                Err.Raise(14000, "Babelfile", sErrorText & vbCrLf & vbCrLf & "SQL: " & sSQL)
            End If

        Else

        End If

        'Do the same for each Batch object in the Batches collection
        lPayCodeCounter = 0
        ' Batches are still saved when bSaveOnlyThisPayment skipped the Babelfile insert above.
        For Each oBatch In Batches

            ' XNET 20.09.2011
            ' Special test for OCR and Autogiro/BS-payments
            ' must find which PayCode(s) to use
            If bMATCH_MatchOCR Then
                bExportBatch = True
            Else
                If oBatch.Payments.Count > 0 Then
                    If IsOCR(oBatch.Payments.Item(1).PayCode) Or oBatch.Payments.Item(1).PayCode = "180" Or IsAutogiro(oBatch.Payments.Item(1).PayCode) Then
                        ' Exportable done elsewhere and by a LOT of tests
                        ' Ditto Autogiro/BS
                        bExportBatch = False
                    Else
                        bExportBatch = True
                    End If
                Else
                    bExportBatch = False
                End If
            End If
            ' To prevent error messages for "Skipped Payments"
            'Add the total amount of both "Cancel = False" and "Cancel=True"
            ' XokNET 30.03.2012 - must set bSaveOnlyThisPayment, in order to use both Payment.SaveData and Freetext.SaveData correct.

            If bExportBatch Then
                'XNET 28.01.2013 - Moved several items to Batch.SaveData (Language, PayCode
                'added However, for spesific situations we must move to those
                ' added : bSaveOnlyNameAndAddress
                lPayCodeCounter = oBatch.Index
                ' Normally batch rows refer to lMyID, the ID just inserted. When saving only one
                ' payment, the file ID that RetrieveData loaded into lDBBabelFileIndex is used
                ' instead.
                If Not bSaveOnlyThisPayment Then
                    ' XNET 12.04.2013
                    bReturnValue = oBatch.SaveData(bSQLServer, myBBDB_AccessConnection, myBBDB_AccessCommand, bMatchedItemsOnly, lMyID, lPayCodeCounter, bSaveOnlyThisPayment, bSaveOnlyNameAndAddress, bUseCommitAgainstBBDB)
                Else
                    bReturnValue = oBatch.SaveData(bSQLServer, myBBDB_AccessConnection, myBBDB_AccessCommand, bMatchedItemsOnly, lDBBabelFileIndex, lPayCodeCounter, bSaveOnlyThisPayment, bSaveOnlyNameAndAddress, bUseCommitAgainstBBDB)
                End If
            End If

        Next oBatch

        ' Holds the result of the last batch saved, and stays False when no batch was saved.
        SaveData = bReturnValue

        Exit Function
ERR_SaveData:
        ' Errors already numbered 999 pass through unchanged. Any other error is raised again as
        ' 999 with the SQL text appended, so callers see one number.
        If Err.Number = 999 Then
            Err.Raise(Err.Number, Err.Source, Err.Description)
        Else
            Err.Raise(999, "BabelFile", Err.Description & vbCrLf & vbCrLf & "SQL: " & sSQL)
        End If

    End Function

    ''' <summary>
    ''' Loads this file from the Babelfile row the caller's reader is on, then queries its Batch
    ''' rows and lets each new Batch load itself. Returns the result of the last Batch.RetrieveData,
    ''' or False when no batch row exists.
    ''' </summary>
    Public Function RetrieveData(ByVal bSQLServer As Boolean, ByRef myBBDB_AccessBabelFileReader As System.Data.OleDb.OleDbDataReader, ByRef myBBDB_AccessConnection As System.Data.OleDb.OleDbConnection, ByRef bOpenItemsOnly As Boolean, ByRef bMatchedItemsOnly As Boolean, ByRef iCompanyNo As Short, ByRef lBabelFile_ID As Integer, ByRef lBatch_ID As Integer, ByRef lPayment_ID As Integer, ByRef bUseProfile As Boolean, Optional ByRef bOmittedData As Boolean = False) As Boolean
        Dim oBatch As Batch
        Dim sSQL As String
        Dim bReturnValue As Boolean
        Dim sTableName As String = ""

        'Open two instances of the Batch table
        Dim oMyBatchReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim oMyBatchCommand As System.Data.OleDb.OleDbCommand = Nothing


        Try

            bReturnValue = False

            ' Columns are read by position, so this order must match the caller's SELECT. Column 0
            ' is the stored file ID; it is kept in lDBBabelFileIndex, which the batch query and
            ' SaveData use, and also in nIndex.
            lDBBabelFileIndex = myBBDB_AccessBabelFileReader.GetInt32(0)
            sFilenameIn = myBBDB_AccessBabelFileReader.GetString(1)
            sFile_ID = myBBDB_AccessBabelFileReader.GetString(2)
            sIDENT_Sender = myBBDB_AccessBabelFileReader.GetString(3)
            sIDENT_Receiver = myBBDB_AccessBabelFileReader.GetString(4)
            nMON_TransferredAmount = myBBDB_AccessBabelFileReader.GetDouble(5)
            nMON_InvoiceAmount = myBBDB_AccessBabelFileReader.GetDouble(6)
            bAmountSetTransferred = myBBDB_AccessBabelFileReader.GetBoolean(7)
            bAmountSetInvoice = myBBDB_AccessBabelFileReader.GetBoolean(8)
            nNo_Of_Transactions = myBBDB_AccessBabelFileReader.GetInt32(9)
            nNo_Of_Records = myBBDB_AccessBabelFileReader.GetInt32(10)
            dDATE_Production = StringToDate(myBBDB_AccessBabelFileReader.GetString(11))
            'Changed from VB6, MultiFiles is not a part of the babelfile-level anymore
            iImportFormat = CType(myBBDB_AccessBabelFileReader.GetInt32(12), BabelFiles.FileType)  'Changed: ImportType is renamed to ImportFormat
            bRejectsExists = myBBDB_AccessBabelFileReader.GetBoolean(13)
            iFilenameInNo = CShort(myBBDB_AccessBabelFileReader.GetInt32(14))
            bFileFromBank = myBBDB_AccessBabelFileReader.GetBoolean(15)
            sVersion = myBBDB_AccessBabelFileReader.GetString(16)
            bEDI_Format = myBBDB_AccessBabelFileReader.GetBoolean(17)
            sEDI_MessageNo = myBBDB_AccessBabelFileReader.GetString(18)
            iFileSetup_ID = CShort(myBBDB_AccessBabelFileReader.GetInt32(19))
            nIndex = myBBDB_AccessBabelFileReader.GetInt32(0) ' XokNET 18.02.2015 - added
            lLanguage = myBBDB_AccessBabelFileReader.GetInt32(20)
            sERPSystem = myBBDB_AccessBabelFileReader.GetString(21)
            eBank = CType(myBBDB_AccessBabelFileReader.GetInt32(22), BabelFiles.Bank)
            sStatusCode = myBBDB_AccessBabelFileReader.GetString(23)

            ' Special may be NULL, in which case sSpecial keeps its current value.
            If Not myBBDB_AccessBabelFileReader.IsDBNull(24) Then
                sSpecial = Trim(myBBDB_AccessBabelFileReader.GetString(24))
            End If

            ' Batch.RetrieveData reads these columns by position, so their order matters.
            sTableName = "SELECT Batch_ID, SequenceNoStart, SequenceNoEnd, StatusCode, Version, Operator, FormatType, I_EnterpriseNo, "
            sTableName = sTableName & "I_Branch, DATE_Production, REF_Own, REF_Bank, MON_TransferredAmount, MON_InvoiceAmount, "
            sTableName = sTableName & "AmountSetTransferred, AmountSetInvoice, No_Of_Transactions, No_Of_Records, ImportFormat, IsSEPAPaymentSet, ThisIsTBIO "

            ' Both branches build the same query: the batches of this company and file, narrowed
            ' to one batch when lBatch_ID is positive.
            If bOmittedData = False Then

                sSQL = sTableName & "FROM Batch WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & lDBBabelFileIndex.ToString
                If lBatch_ID > 0 Then
                    'Only wanted one object
                    sSQL = sSQL & " AND Batch_ID = " & lBatch_ID.ToString
                End If

            Else

                sSQL = sTableName & "FROM Batch WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & lDBBabelFileIndex.ToString
                If lBatch_ID > 0 Then
                    'Only wanted one object
                    sSQL = sSQL & " AND Batch_ID = " & lBatch_ID.ToString
                End If

            End If

            ' The command runs on the caller's connection with a 120-second timeout.
            If oMyBatchCommand Is Nothing Then
                oMyBatchCommand = myBBDB_AccessConnection.CreateCommand
                oMyBatchCommand.CommandType = System.Data.CommandType.Text
                oMyBatchCommand.CommandTimeout = 120
                oMyBatchCommand.Connection = myBBDB_AccessConnection
            End If
            If Not oMyBatchReader Is Nothing Then
                If Not oMyBatchReader.IsClosed Then
                    oMyBatchReader.Close()
                End If
            End If

            oMyBatchCommand.CommandText = sSQL
            oMyBatchReader = oMyBatchCommand.ExecuteReader()

            ' When bOmittedData is off, Batches is replaced. When it is on, an existing collection
            ' is kept and the new batches are added to it; one is created only if none exists.
            If oMyBatchReader.HasRows Then
                'Reset the Batches-collection
                ' XNET 06.07.2011 - changed strategy with new use of omitteddata
                If bOmittedData = False Then
                    oBatches = New Batches
                Else
                    If oBatches Is Nothing Then
                        oBatches = New Batches
                    Else
                        'DO NOT CREATE - WILL BE DONE AT SHELLLEVEL (BBWS.ASMX.VB) - Load
                    End If
                End If
                'Do while loop for each record in the resultset
                Do While oMyBatchReader.Read()
                    'Create a Batch diObject
                    oBatch = oBatches.Add((oMyBatchReader.GetInt32(0)).ToString)

                    'Use the Profile only if bExportoBjects is FALSE
                    If bUseProfile Then
                        ' Each batch is keyed by its Batch_ID text. bProfileInUse records whether
                        ' the profile was attached and is written out by SaveData.
                        oBatch.VB_Profile = oProfile
                        bProfileInUse = True
                    Else
                        bProfileInUse = False
                    End If

                    ' The batch reads its fields from the current row and is given
                    ' lDBBabelFileIndex. The return value is overwritten for each batch, so only
                    ' the last one counts.
                    If oBatch.RetrieveData(bSQLServer, oMyBatchReader, myBBDB_AccessConnection, bOpenItemsOnly, bMatchedItemsOnly, iCompanyNo, lDBBabelFileIndex, lBatch_ID, lPayment_ID, True, bOmittedData) = True Then
                        bReturnValue = True
                    Else
                        bReturnValue = False
                    End If

                Loop
            End If

            ' XokNET 17.02.2015
            ' Added Try/Catch
        Catch ex As Exception
            ' Rethrows with the same message and keeps the original as the inner exception.
            Throw New Exception(ex.Message, ex)
        Finally
            ' XokNET 17.02.2015
            ' Finally - close all readers
            If Not oMyBatchReader Is Nothing Then
                ' Runs on success and on failure, so the batch reader is closed and the command
                ' disposed before the method returns.
                If Not oMyBatchReader.IsClosed Then oMyBatchReader.Close()
                oMyBatchReader = Nothing
            End If
            If Not oMyBatchCommand Is Nothing Then
                oMyBatchCommand.Dispose()
                oMyBatchCommand = Nothing
            End If

        End Try

        RetrieveData = bReturnValue

    End Function

    Public Function DELETE_FI_RetrieveData(ByRef cnProfile As String, ByRef rsBabelFile As String, ByRef iCompanyNo As Short) As Boolean

    End Function


End Class
