Option Strict Off
Option Explicit On

Imports valdeNia
Imports Microsoft.VisualBasic.Compatibility

Partial Module TreatZaldeVia
    'Variables for this module

    Public Function Treat_Cytelio(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        Dim lCounter As Long
        Dim bx As Boolean
        Dim aKID As String
        Dim sTmp As String

        Try

            Treat_Cytelio = True

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        ' Only Danish payments are changed; all others pass through untouched.
                        If oPayment.BANK_CountryCode = "DK" Then
                            ' Due to problems with ERP no*
                            oPayment.PayType = "D"
                            oPayment.PayCode = "250"

                            'The receiver's name is used as own reference
                            oPayment.REF_Own = Left(oPayment.E_Name, 30)
                            ' Only the first invoice gets the name as reference; any further
                            ' invoices keep theirs.
                            If oPayment.Invoices.Count > 0 Then
                                oPayment.Invoices(1).REF_Own = Left(oPayment.E_Name, 30)
                            End If
                            ' Inputfile ? skal brukes p? stammene

                            sTmp = oBabelFile.FilenameIn
                            ' InStrRev is 1-based, so its result used as a 0-based start cuts just
                            ' after the last backslash. With no backslash it returns 0 and the
                            ' whole name stays.
                            sTmp = sTmp.Substring(InStrRev(sTmp, "\"))
                            If InStr(sTmp, ".") > 0 Then
                                ' Keeps the text before the first dot, e.g. C:\In\pay.20.txt gives
                                ' PAY. A name without a dot keeps its own case.
                                sTmp = sTmp.Substring(0, InStr(sTmp, ".") - 1).ToUpper
                            End If
                            oPayment.Text_E_Statement = sTmp
                            ' This step is not repeatable: each run prepends BANK_BranchNo again.
                            oPayment.E_Account = oPayment.BANK_BranchNo & oPayment.E_Account


                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            ' Wraps any failure, adding the payment and file name once the loop has reached a
            ' file.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

    Public Function TreatElroria_UpdateSendStatus(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim sUpdateFieldName As String = ""
        Dim bUpdated As Boolean = False
        Dim sInvoiceID As String
        Dim aReturnArray(,,) As String
        Dim i As Integer
        Dim aInvoiceID As String
        Dim sI_SQL As String
        Dim aTempstring As String
        Dim aXMLdocstring As String
        Dim sFirstVoucherNo As String
        Dim aReferenceFromERP As String

        Try
            aReturnArray = GetERPDBInfo(oBabelFiles.VB_Profile.Company_ID, 1, -1)
            For i = 0 To UBound(aReturnArray, 3)
                ' The first entry with this name wins. Its SQL is upper-cased, so a lowercase
                ' placeholder still matches, but all literal text in the statement is sent in
                ' capitals.
                If aReturnArray(0, 4, i).ToUpper = "ELRORIA_UPDATESENDSTATUS" Then
                    sUpdateFieldName = aReturnArray(0, 0, i).ToUpper
                    Exit For
                End If
            Next i

            If EmptyString(sUpdateFieldName) Then
                Err.Raise(45001, "TreatElroria_UpdateSendStatus", LRSCommon(45001, Nothing, Nothing, Nothing))
            End If

            oDal = New valdeNia.DAL
            ' Entry 0 also supplies the connection. Its column 0 is the connection string, with
            ' "=UID" and "=PWD" replaced by columns 1 and 2, and its column 9 is the provider.
            sI_SQL = aReturnArray(0, 0, 0)
            aTempstring = aReturnArray(0, 1, 0)
            aXMLdocstring = aReturnArray(0, 2, 0)
            sI_SQL = Replace(sI_SQL, "=UID", "=" & aTempstring)
            sI_SQL = Replace(sI_SQL, "=PWD", "=" & aXMLdocstring)

            oDal = New valdeNia.DAL
            oDal.Provider = aReturnArray(0, 9, 0)
            oDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            oDal.Connectionstring = sI_SQL

            ' A failed connection is raised as an exception, so these functions report failure by
            ' throwing, never by returning False.
            If Not oDal.ConnectToDB() Then
                Throw New System.Exception(oDal.ErrorMessage)
            End If
            ' Set status to standardstatusmelding, status 2
            TreatElroria_UpdateSendStatus = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            sInvoiceID = oInvoice.REF_Own.Trim
                            ' Invoices with a blank own reference are skipped, not reported.
                            If Len(sInvoiceID) > 0 Then
                                'Added 28.01.2013
                                'The problem is that an invoice may use different vouchernumbers
                                'for multiple paymentlines.
                                'So, the voucher-number is chopped into two halfs
                                'The first half is nevere modified
                                'The scond half is compared with the "highest" vouchernumber for this invoice
                                'If the second half in this line is higher than that, set the "highest" value
                                'For the following lines
                                'If the same vouchernumber occurs later just make sure that we come
                                'up with the same half hafl from the first line.
                                If sInvoiceID.Substring(0, 1) = "P" Then
                                    ' A leading P selects the APPPV- prefix and drops the first
                                    ' character of the extracted part. Any other reference gets
                                    ' APPV- with the part unchanged.
                                    sFirstVoucherNo = "APPPV-" & xDelim(sInvoiceID, ";", 1, "", "", "").Substring(1)
                                Else
                                    sFirstVoucherNo = "APPV-" & xDelim(sInvoiceID, ";", 1, "", "", "")
                                End If
                                ' Single quotes are doubled so the value can sit inside a
                                ' single-quoted SQL literal.
                                sFirstVoucherNo = sFirstVoucherNo.Replace("'", "''")
                                '22.04.2011 - Changed from CmpRefFromERP to RefFromERP, due to more fields to identify
                                aReferenceFromERP = xDelim(sInvoiceID, ";", 2, "", "", "")
                                ''02.05.2016
                                sSQL = sUpdateFieldName.Replace("BB_REFOWN", sFirstVoucherNo)

                                ' One update runs per invoice, so a voucher number shared by
                                ' several invoices is updated once for each of them.
                                oDal.SQL = sSQL

                                oDal.ExecuteNonQuery()
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally
            ' Runs on success and on failure, so the connection is closed even when an update
            ' throws.
            If oDal IsNot Nothing Then
                oDal.Close()
                oDal = Nothing
            End If
        End Try
    End Function

    Public Function TreatElroria_UpdateReturnStatus(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oDal As valdeNia.DAL = Nothing
        Dim sUpdateConfStatus As String = ""
        Dim sUpdateRejectStatus As String = ""
        Dim sUpdateHoldStatus As String = ""
        Dim sSQL As String
        Dim bUpdated As Boolean = False
        Dim sInvoiceID As String
        Dim aReturnArray(,,) As String
        Dim i As Integer
        Dim sI_SQL As String
        Dim aTempstring As String
        Dim aXMLdocstring As String
        Dim sFirstVoucherNo As String
        Dim aReferenceFromERP As String
        Dim sDateValue As String = ""
        Dim dTransferredExchRate As Double = 0
        Dim dTransferredAmount As Double = 0
        Dim dAmount As Double = 0
        Dim dTotalAmount As Double = 0 'Added 20.03.2013

        Try
            aReturnArray = GetERPDBInfo(oBabelFiles.VB_Profile.Company_ID, 1, -1)
            For i = 0 To UBound(aReturnArray, 3)
                If aReturnArray(0, 4, i).ToUpper = "ELRORIA_UPDATECONFIRMSTATUS" Then
                    ' Only the confirm statement keeps its stored case. Its BB_REFOWN,
                    ' BB_DATEVALUE, BB_MON_ACCOUNTEXCHRATE and BB_TRANSFERREDAMOUNT placeholders
                    ' must therefore be stored in capitals, because String.Replace is
                    ' case-sensitive. The reject and hold statements are upper-cased, literal text
                    ' included.
                    sUpdateConfStatus = aReturnArray(0, 0, i)
                End If
                If aReturnArray(0, 4, i).ToUpper = "ELRORIA_UPDATEREJECTSTATUS" Then
                    sUpdateRejectStatus = aReturnArray(0, 0, i).ToUpper
                End If
                If aReturnArray(0, 4, i).ToUpper = "ELRORIA_UPDATEHOLDSTATUS" Then
                    sUpdateHoldStatus = aReturnArray(0, 0, i).ToUpper
                End If
            Next i

            ' Only the confirm statement is required. A missing reject or hold statement leaves
            ' sSQL empty, and those invoices are then skipped without any update.
            If EmptyString(sUpdateConfStatus) Then
                Err.Raise(45001, "TreatElroria_UpdateReturnStatus", LRSCommon(45001, Nothing, Nothing, Nothing))
            End If

            oDal = New valdeNia.DAL
            sI_SQL = aReturnArray(0, 0, 0)
            aTempstring = aReturnArray(0, 1, 0)
            aXMLdocstring = aReturnArray(0, 2, 0)
            sI_SQL = Replace(sI_SQL, "=UID", "=" & aTempstring)
            sI_SQL = Replace(sI_SQL, "=PWD", "=" & aXMLdocstring)

            oDal = New valdeNia.DAL
            oDal.Provider = aReturnArray(0, 9, 0)
            oDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            oDal.Connectionstring = sI_SQL

            If Not oDal.ConnectToDB() Then
                Throw New System.Exception(oDal.ErrorMessage)
            End If
            TreatElroria_UpdateReturnStatus = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        dTotalAmount = 0 'Reset totalAmount when we start a new payment

                        For Each oInvoice In oPayment.Invoices
                            ' As in the send status update, invoices with a blank own reference
                            ' are skipped, not reported.
                            sInvoiceID = oInvoice.REF_Own.Trim
                            If Len(sInvoiceID) = 0 Then Continue For
                            'Added 28.01.2013
                            'The problem is that an invoice may use different vouchernumbers
                            'for multiple paymentlines.
                            'So, the voucher-number is chopped into two halfs
                            'The first half is nevere modified
                            'The scond half is compared with the "highest" vouchernumber for this invoice
                            'If the second half in this line is higher than that, set the "highest" value
                            'For the following lines
                            'If the same vouchernumber occurs later just make sure that we come
                            'up with the same half hafl from the first line.
                            If sInvoiceID.Substring(0, 1) = "P" Then
                                ' Same voucher number rule as in the send status update.
                                sFirstVoucherNo = "APPPV-" & xDelim(sInvoiceID, ";", 1, "", "", "").Substring(1)
                            Else
                                sFirstVoucherNo = "APPV-" & xDelim(sInvoiceID, ";", 1, "", "", "")
                            End If
                            sFirstVoucherNo = sFirstVoucherNo.Replace("'", "''")
                            '22.04.2011 - Changed from CmpRefFromERP to RefFromERP, due to more fields to identify
                            aReferenceFromERP = xDelim(sInvoiceID, ";", 2, "", "", "")
                            ' The order decides the outcome. A payment status above 2, other than
                            ' 17, rejects every invoice in that payment. After that, a 17 on the
                            ' invoice or the payment means hold, and only then does an invoice
                            ' status above 2 reject. Val reads "02" as 2.
                            If Not Val(oPayment.StatusCode) = 17 And Val(oPayment.StatusCode) > 2 Then
                                'Records has been rejected
                                sSQL = sUpdateRejectStatus
                                sSQL = sSQL.Replace("BB_REFOWN", sFirstVoucherNo)
                            ElseIf Val(oInvoice.StatusCode) = 17 Or Val(oPayment.StatusCode) = 17 Then
                                'Records has been put on hold
                                sSQL = sUpdateHoldStatus
                                sSQL = sSQL.Replace("BB_REFOWN", sFirstVoucherNo)
                            ElseIf Val(oInvoice.StatusCode) > 2 Or Val(oPayment.StatusCode) > 2 Then
                                sSQL = sUpdateRejectStatus
                                sSQL = sSQL.Replace("BB_REFOWN", sFirstVoucherNo)

                            ElseIf oInvoice.StatusCode = "02" Then
                                'Payment is confirmed

                                ''02.05.2016
                                sSQL = sUpdateConfStatus
                                sSQL = sSQL.Replace("BB_REFOWN", sFirstVoucherNo)

                                sDateValue = oPayment.DATE_Value
                                ' DATE_Value is taken as yyyyMMdd and reshaped to yyyy-MM-dd. The
                                ' parts are cut by position, so a value of another length gives a
                                ' malformed date.
                                sDateValue = Left(sDateValue, 4) & "-" & Mid(sDateValue, 5, 2) & "-" & Right(sDateValue, 2)
                                sDateValue = sDateValue.Replace("'", "''")

                                sSQL = sSQL.Replace("BB_DATEVALUE", sDateValue)
                                ' The same rounded rate is used for the amount and for the rate
                                ' written to SQL, so the two stay consistent.
                                dTransferredExchRate = Math.Round(oPayment.MON_AccountExchRate, 5)

                                dAmount = (oInvoice.MON_InvoiceAmount * dTransferredExchRate)
                                ' dTotalAmount sums only the invoices of this payment that reached
                                ' the confirm branch. The last-line correction below runs for the
                                ' invoice whose Index equals Invoices.Count.
                                dTotalAmount = dTotalAmount + dAmount

                                'For Elroria we have to correct for decimals while creating the file
                                'The best way for us is to do the same here
                                'The following elif makes sure that there is no difference
                                'between the total amount of the invoices and the account amount.
                                If oInvoice.Index = oPayment.Invoices.Count Then
                                    'Last line
                                    If Not dTotalAmount = 0 Then 'Added 23.09.2013 to avoid dividation by zero
                                        'Added 20.03.2014 - If the amount in the export file and the payment
                                        'is NOT equal, then make sure that we write the amount NOT EQUAL, so that
                                        'it is possible to handle the payment in the export (Elroria-specific)
                                        'If it is no difference on the payment and exported file (invsible for Elroria)
                                        'then forget about it
                                        If Not Math.Round(dTotalAmount, 0) = oPayment.MON_AccountAmount Then
                                            ' The last invoice absorbs the rounding difference, so
                                            ' the invoice amounts add up to the account amount.
                                            ' Example: invoices 1000 and 2000 at rate 1.1 give
                                            ' 1100 and 2200, a total of 3300. With an account
                                            ' amount of 3305, the last line becomes 2205. The
                                            ' check compares the total rounded to whole units, but
                                            ' the difference is taken from the total rounded to 2
                                            ' places.
                                            dAmount += oPayment.MON_AccountAmount - Math.Round(dTotalAmount, 2)
                                            dTotalAmount += oPayment.MON_AccountAmount - Math.Round(dTotalAmount, 2)
                                        End If
                                    End If
                                End If

                                ' ToString follows the current culture, so a comma decimal
                                ' separator is swapped for a dot before the value goes into the
                                ' SQL text.
                                sSQL = sSQL.Replace("BB_MON_ACCOUNTEXCHRATE", Replace(dTransferredExchRate.ToString, ",", "."))
                                ' Amounts are in hundredths up to here. Dividing by 100 and
                                ' rounding to 2 places gives the transferred amount, with halves
                                ' rounded to even, e.g. 2205 becomes 22.05.
                                dAmount = Math.Round(dAmount / 100, 2)
                                sSQL = sSQL.Replace("BB_TRANSFERREDAMOUNT", Replace(dAmount.ToString, ",", "."))

                            Else
                                ' Any other status writes nothing, for example "2" without the
                                ' leading zero, "01" or empty, because confirmation compares the
                                ' text "02" exactly.
                                sSQL = ""
                            End If

                            If Not EmptyString(sSQL) Then
                                oDal.SQL = sSQL

                                oDal.ExecuteNonQuery()
                            End If

                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally
            If oDal IsNot Nothing Then
                oDal.Close()
                oDal = Nothing
            End If
        End Try
    End Function

    Public Function Treat_Brimetra(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim lCounter As Long
        Dim bx As Boolean
        Dim aKID As String
        Dim sCurrency As String

        Try

            Treat_Brimetra = True
            sCurrency = ""

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        ' A blank debit account, including one of only spaces, is replaced by
                        ' eleven zeros.
                        If Trim(oPayment.I_Account) = "" Then
                            oPayment.I_Account = "00000000000"
                        End If

                        '10.02.2022
                        'hardkode NOK som valuta for alle
                        oPayment.MON_InvoiceCurrency = "NOK"

                        'KID
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.Freetexts.Count > 0 Then
                                ' Only the first free text is checked, and the match is
                                ' case-sensitive. For example, "KID 12345" gives Unique_Id 12345.
                                ' The text is cleared, not removed, so the Freetexts count stays
                                ' the same.
                                If Left(oInvoice.Freetexts.Item(1).Text, 3) = "KID" Then
                                    oInvoice.Unique_Id = Trim(Mid(oInvoice.Freetexts.Item(1).Text, 4))
                                    oInvoice.Freetexts.Item(1).Text = ""
                                End If
                            End If

                        Next

                        '10.02.2022
                        'Use domestic, norwegian transfers for all
                        oPayment.PayType = "D"
                        ' Every payment becomes a domestic Norwegian transfer, whatever its
                        ' original country.
                        oPayment.BANK_CountryCode = "NO"
                        'Use GEN
                        oPayment.DnBNORTBIPayType = "GEN"
                        oPayment.BANK_BranchType = BabelFiles.BankBranchType.NO


                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

    Public Function TreatLandanix_US_Return(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sInvoiceNo As String = ""
        Dim lCounter As Long
        Dim aKID As String
        Dim sCurrency As String
        Dim li As Integer

        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        If oPayment.PayType = "I" Then
                            'OK
                        Else
                            oPayment.PayType = "I"

                            ' Only USD payments get their zero amounts filled; other currencies
                            ' just change PayType.
                            If Not oPayment.MON_InvoiceCurrency = "USD" Then
                                'OK
                                'Use normal sum
                            Else
                                ' Transferred is filled before account, so a zero account amount
                                ' can inherit the invoice amount through it.
                                If oPayment.MON_TransferredAmount = 0 Then
                                    oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                                End If
                                If oPayment.MON_AccountAmount = 0 Then
                                    oPayment.MON_AccountAmount = oPayment.MON_TransferredAmount
                                End If
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MON_AccountAmount = 0 Then
                                        oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                                    End If
                                    If oInvoice.MON_TransferredAmount = 0 Then
                                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                                    End If
                                Next
                            End If
                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        ' Returns True whenever no exception is thrown.
        Return True

    End Function
    Public Function Treat_CalnoNor(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim lCounter As Long
        Dim bx As Boolean
        Dim aKID As String
        Dim sTmp As String

        Try

            Treat_CalnoNor = True

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        'Use the usual, Norwegian way of identifying receiving account
                        'E_Account must be set before calling this routine, to simply
                        ' the handling of the sub
                        If IsIBANNumber(oPayment.E_Account, False, True, "") <> Scripting.Tristate.TristateFalse Then
                            ' Any IsIBANNumber result other than TristateFalse, an undecided one
                            ' included, leads to extraction. All other account numbers are left
                            ' unchanged.
                            oPayment.E_Account = ExtractAccountFromIBAN(oPayment.E_Account, "", True, "")
                        End If


                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    Public Function TreatQuamenixDrilling_UK(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sInvoiceNo As String
        Dim sMessage As String

        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        ' Every payment gets this type and ACH, whatever the incoming values.
                        oPayment.PayType = "M"
                        oPayment.DnBNORTBIPayType = "ACH"
                        'Extract ABA number from field BANK_Name, starting at position 3
                        oPayment.BANK_BranchNo = Mid(oPayment.BANK_Name, 3)
                        oPayment.BANK_BranchType = BabelFiles.BankBranchType.Swift

                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return True

    End Function

End Module
