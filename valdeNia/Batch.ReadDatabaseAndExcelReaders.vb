Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Batch
	' Declarations of variables
	' Payments collection
	' Remember statuscode, and return it for each payment:

	' XokNET 09.02.2010
	' Temporary variable for the enterprise number for files without
	' this on every record


    ' XNET ReadDatabase
    Friend Function ReadDatabase(ByRef oMyDal As valdeNia.DAL, ByRef sMySQL As String) As Boolean
        Dim oPayment As valdeNia.Payment
        Dim bStartOver As Boolean
        Dim bx As Boolean
        Dim bc As Boolean
        Dim bln As Boolean
        Dim sOldAccountNo As String = ""
        Dim sCountryCode As String = ""
        Dim sRemitterBIC As String = ""
        Dim bMatched As Boolean
        Dim myClient As Client = Nothing
        Dim myAccount As Account = Nothing
        Dim bMergeDefinedInFormat As Boolean = False
        Dim datPaymentDate As Date = Nothing ' XNET 17.02.2013
        Dim sPaymentDate As String    ' XNET 17.02.2013
        Dim sDateFormat As String     ' XNET 17.02.2013

        bStartOver = True
        sFormatType = "Database"
        bx = False

        If InStr(1, sMySQL, "BBRET_CompanyNo", CompareMethod.Text) > 0 Then
            sI_EnterpriseNo = oMyDal.Reader_GetString("BBRET_CompanyNo", True)
        End If
        ' The first payment is read from the record that is current on entry, so the caller must
        ' already have positioned the reader there. The loop below then reads from the second
        ' record on.
        oPayment = oPayments.Add("")
        oPayment.objFile = oFile
        oPayment.VB_Profile = oProfile
        oPayment.ImportFormat = iImportFormat
        oPayment.StatusCode = sStatusCode
        oPayment.Cargo = oCargo
        bStartOver = False
        bx = oPayment.ReadDatabase(oMyDal, sMySQL)
        bStartOver = True

        Do While oMyDal.Reader_ReadRecord()
            bMatched = False
            bln = True

            If bln Then

                'XNET 06.12.2012 - moved the check "With oPayment" because 
                ' it disturbed the movement from one batch to another

                ' XNET 21.12.2012 - Added the use of Merge
                If InStr(sMySQL, "BBRET_Merge", CompareMethod.Binary) <> 0 Then
                    ' Binary InStr is case-sensitive, so the "BBRET_Merge" and "BBRET_MERGE"
                    ' aliases need separate tests. Once set, the flag stays True for later
                    ' records, and only the ELRORIA test below can clear it.
                    If oMyDal.Reader_GetString("BBRET_Merge", True) = "True" Then
                        bMergeDefinedInFormat = True
                    End If
                End If
                ' 31.07.2019 Added in mySQL: "BBRET_MERGE" AS BBRET_Merge
                If InStr(sMySQL, "BBRET_MERGE", CompareMethod.Binary) <> 0 Then
                    If oMyDal.Reader_GetString("BBRET_MERGE", True) = "True" Then
                        bMergeDefinedInFormat = True
                    End If
                End If
                If bMergeDefinedInFormat Then

                    ' XNET 17.02.2013 - new code
                    ' test if we have paymentdate
                    If InStr(1, sMySQL, "BBRET_PaymentDate", CompareMethod.Text) > 0 Then
                        sPaymentDate = oMyDal.Reader_GetString("BBRET_PaymentDate", True)
                        ' An empty date leaves datPaymentDate at the previous record's value, or
                        ' at the Date default before any date is read. The test below then turns
                        ' it into today.
                        If sPaymentDate <> "" Then
                            If InStr(1, sMySQL, "BBRET_DateFormat", CompareMethod.Text) > 0 Then
                                sDateFormat = oMyDal.Reader_GetString("BBRET_DateFormat", True)
                            End If
                            If Not EmptyString(sDateFormat) Then
                                datPaymentDate = StringToDateConversion(sPaymentDate, sDateFormat)
                            ElseIf Mid(sPaymentDate, 3, 1) = "." And Mid(sPaymentDate, 6, 1) = "." Then
                                sPaymentDate = Replace(Replace(sPaymentDate, "/", ""), ".", "")
                                datPaymentDate = DateSerial(CInt(Mid(sPaymentDate, 5, 4)), CInt(Mid(sPaymentDate, 3, 2)), CInt(Left(sPaymentDate, 2)))
                            ElseIf Mid(sPaymentDate, 3, 1) = "-" And Mid(sPaymentDate, 6, 1) = "-" Then
                                sPaymentDate = Replace(Replace(sPaymentDate, "/", ""), "-", "")
                                datPaymentDate = DateSerial(CInt(Mid(sPaymentDate, 5, 4)), CInt(Mid(sPaymentDate, 3, 2)), CInt(Left(sPaymentDate, 2)))
                            ElseIf Mid(sPaymentDate, 5, 1) = "." And Mid(sPaymentDate, 8, 1) = "." Then
                                sPaymentDate = Replace(Replace(sPaymentDate, "/", ""), ".", "")
                                datPaymentDate = DateSerial(CInt(Left(sPaymentDate, 4)), CInt(Mid(sPaymentDate, 5, 2)), CInt(Mid(sPaymentDate, 7, 2)))
                            ElseIf Mid(sPaymentDate, 5, 1) = "-" And Mid(sPaymentDate, 8, 1) = "-" Then
                                sPaymentDate = Replace(Replace(sPaymentDate, "/", ""), "-", "")
                                datPaymentDate = DateSerial(CInt(Left(sPaymentDate, 4)), CInt(Mid(sPaymentDate, 5, 2)), CInt(Mid(sPaymentDate, 7, 2)))
                            Else
                                ' Any other form takes the year from the first four characters,
                                ' the month from the next two and the day from the last two, e.g.
                                ' "yyyymmdd" or "yyyy/mm/dd".
                                sPaymentDate = Replace(Replace(sPaymentDate, "/", ""), ".", "")
                                datPaymentDate = DateSerial(CInt(Left(sPaymentDate, 4)), CInt(Mid(sPaymentDate, 5, 2)), CInt(Right(sPaymentDate, 2)))
                            End If
                        End If
                        ' Any date before the current moment becomes today's date without a time
                        ' part. A past date, or today's date at midnight, therefore compares equal
                        ' to today in the merge test below.
                        If datPaymentDate < Now Then
                            datPaymentDate = DateSerial(Year(Now), Month(Now), Day(Now))
                        End If
                    End If

                End If

                If oCargo.Special = "ELRORIA" Then
                    If bMergeDefinedInFormat Then
                        ' ELRORIA merges only when the last invoice of the current payment and
                        ' the new record both have a unique id, or both lack one. This requires
                        ' the current payment to hold at least one invoice.
                        If Len(oPayment.Invoices.Item(oPayment.Invoices.Count).Unique_Id) = 0 And Len(Trim(oMyDal.Reader_GetString("BBRET_UniqueID", True))) = 0 Then
                            bMergeDefinedInFormat = True
                        ElseIf Len(oPayment.Invoices.Item(oPayment.Invoices.Count).Unique_Id) > 0 And Len(Trim(oMyDal.Reader_GetString("BBRET_UniqueID", True))) > 0 Then
                            bMergeDefinedInFormat = True
                        Else
                            bMergeDefinedInFormat = False
                        End If
                    End If
                End If
                ' A record joins the current payment only when merging is on and I_Account,
                ' E_Account, payment date and currency all match. Otherwise a new payment is
                ' started.
                If bMergeDefinedInFormat And oPayment.I_Account = Trim(oMyDal.Reader_GetString("BBRET_I_Account", True)) And oPayment.E_Account = Trim(oMyDal.Reader_GetString("BBRET_E_Account", True)) And StringToDate(oPayment.DATE_Payment) = datPaymentDate And oPayment.MON_InvoiceCurrency = oMyDal.Reader_GetString("BBRET_Currency", True) Then
                    ' XNET 08.08.2012 added use of several Invoices/Payment
                    ' don't create a new Payment
                Else
                    oPayment = oPayments.Add("")
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                End If

                ' Set on both new and merged payments, since merging reuses the current payment
                ' object.
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                oPayment.Cargo = oCargo
                bStartOver = False
                bx = oPayment.ReadDatabase(oMyDal, sMySQL)
                bStartOver = True
            End If
        Loop

        'Determine DomesticPayment (PayType = "D")
        If bProfileInUse Then
            ' Accounts are searched only when I_Account differs from the previous payment's.
            ' Payments grouped by account are therefore looked up once per group, and sRemitterBIC
            ' and sCountryCode carry over within the group.
            sOldAccountNo = ""  ' For performance
            sRemitterBIC = ""   ' For performance
            For Each oPayment In Me.Payments
                If oPayment.I_Account <> sOldAccountNo Then
                    ' new account, new check
                    sRemitterBIC = ""
                    For Each myClient In oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Clients
                        For Each myAccount In myClient.Accounts
                            If Trim(myAccount.Account) = oPayment.I_Account Or Trim(myAccount.ConvertedAccount) = oPayment.I_Account Then
                                sRemitterBIC = Trim(myAccount.SWIFTAddress)
                                If EmptyString(myAccount.DebitAccountCountryCode) Then
                                    ' Characters 5-6 of a BIC are its country code, so "XXXXNOYY"
                                    ' gives "NO".
                                    sCountryCode = Mid(sRemitterBIC, 5, 2)
                                Else
                                    sCountryCode = Trim(myAccount.DebitAccountCountryCode)
                                End If
                                'XNET 07.11.2013 - Assign cargo BANK_I_SWIFTCode
                                oCargo.BANK_I_SWIFTCode = sRemitterBIC
                                ' Exit For leaves only the account loop. Remaining clients are
                                ' still scanned, and a later match overwrites the BIC.
                                Exit For
                            End If
                        Next myAccount
                    Next myClient
                    sOldAccountNo = oPayment.I_Account
                End If

                'XNET - 17.02.2011 - Added the IF-test
                If Not EmptyString(sRemitterBIC) Then
                    'IsPaymentDomestic could be expanded to also test if both RemitterBankID_BIC and BeneficiaryBankID_BIC are blank
                    ' In that case the payment is Domestic.
                    If IsPaymentDomestic(oPayment, sRemitterBIC, False, True, True, "") Then
                        oPayment.PayType = "D"
                    Else
                        oPayment.PayType = "I"
                    End If
                Else
                    ' XNET 18.09.2013 - added test on Priority
                    If oPayment.MON_InvoiceCurrency <> "NOK" Or (oPayment.BANK_CountryCode <> "NO" And oPayment.BANK_CountryCode <> "") Or oPayment.Priority Then
                        ' If Norwegian CorrespondentBank has been asked for, then PayType = "I"
                        oPayment.PayType = "I"
                    Else
                        oPayment.PayType = "D"
                    End If
                End If
            Next
        End If

        'XNET - 16.10.2013 added foll. 7 lines
        If UCase(oCargo.Special) = "LANVITIX_NV" Then
            ' This runs after the profile block and also without a profile, so EUR payments for
            ' this customer always end up domestic.
            For Each oPayment In Me.Payments
                If oPayment.MON_InvoiceCurrency = "EUR" Then
                    oPayment.PayType = "D"
                End If
            Next
        End If

        bc = AddInvoiceAmountOnBatch()
        ' The transferred amount is set to the invoice total instead of being summed on its own.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ' Only the result of the last Payment.ReadDatabase call is returned.
        ReadDatabase = bx

    End Function

    Private Function ReadVippsXLS() As String
        Dim oPayment As Payment = Nothing
        Dim bStartOver As Boolean
        Dim sDate As String
        Dim bc As Boolean
        Dim bx As Boolean

        Try

            bx = False
            sFormatType = "VippsXLS"
            sREF_Bank = "ZENMETRO Vipps"

            ' For each payment
            Do While True

                bStartOver = True

                If bStartOver Then
                    ' Must use this to avoid exiting before empty payment is testet against previous payment
                    oPayment = oPayments.Add("")
                End If

                oPayment.objXLSheet = oXLWSheet
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                ' Import returns the next unread line, which is kept as a lookahead for the date
                ' test and for the next batch.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bx = True

                ' At end of data or on "ERROR", the payment just added remains in the collection.
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do ' No more records
                End If

                sDate = Trim(xDelim(sImportLineBuffer, ";", 1, "", "", ""))
                ' Field 1 holds the date as dd?mm?yyyy and is rebuilt as yyyymmdd. A line dated
                ' differently from the payment just read ends the batch and stays in
                ' sImportLineBuffer for the next one.
                If oPayment.DATE_Payment <> Right(sDate, 4) & Mid(sDate, 4, 2) & Left(sDate, 2) Then
                    Exit Do
                End If

            Loop

            bc = AddInvoiceAmountOnBatch()
            bc = AddTransferredAmountOnBatch()


            ' The lookahead line is returned so the caller can start the next batch with it.
            ReadVippsXLS = sImportLineBuffer

            Exit Function

        Catch e As Exception
            ' Only the inner message is kept; the inner exception and its stack trace are not
            ' attached.
            Throw New Exception("(BB)Source: ReadExcelXLS" & vbCrLf & e.Message)

        End Try

    End Function

    Private Function ReadExcel_IncomingXLS() As String
        Dim oPayment As Payment = Nothing
        Dim bStartOver As Boolean
        Dim bc As Boolean
        Dim bx As Boolean
        Dim i As Integer
        Dim iArraystart As Double
        Dim sLine As String
        Dim sOldAccountNo As String
        Dim sPreviousOwnRef As String = ""

        Try

            sOldAccountNo = ""
            bx = False
            sFormatType = "Excel_IncomingXLS"

            Do While True

                Select Case oCargo.Special

                    Case "BOOTS_OCR"
                        iArraystart = 2
                        bStartOver = True
                        ' Unique OwnRef is important if merging and adding invoices
                        sREF_Own = "123456789"

                    Case "SISMO"
                        iArraystart = 26
                        ' If field 2 is not "*", the buffer already holds a data line. Otherwise
                        ' up to 100 lines are read from row 26 until one has field 8 filled and
                        ' field 2 not "*".
                        If xDelim(sImportLineBuffer, ";", 2, "", "", "").Trim <> "*" Then
                            ' Not a SISMO-line
                        Else
                            ' Find first line; this may or may not be a SISMO-file
                            For i = 1 To 100
                                sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, iArraystart, 99999999)
                                ' Test if new SISMO-file:
                                If Not EmptyString(xDelim(sImportLineBuffer, ";", 8, "", "", "")) Then
                                    ' skip blank lines, may be after head
                                    If xDelim(sImportLineBuffer, ";", 2, "", "", "").Trim <> "*" Then
                                        Exit For
                                    End If
                                End If
                            Next i
                            ' Is there a SISMO-file for us, at all?
                            If i > 100 Then
                                Exit Do
                            End If

                        End If

                        If sImportLineBuffer.Length = 0 Or sImportLineBuffer = "ERROR" Then
                            ' No more records
                            Exit Do
                        End If
                        ' Changed 22.03.2011 because of OCR-number
                        ' 17.10.2014 - Changed because the SISMO-file was changed
                        sLine = xDelim(sImportLineBuffer, ";", 16, "", "", "").Trim
                        'We are not sure which is the "created date"
                        If Not EmptyString(sLine) Then
                            ' The part of field 16 before the first "/" becomes the bank
                            ' reference. An empty field keeps the earlier value.
                            sREF_Bank = xDelim(sLine, "/", 1, "", "", "")
                        End If

                        bStartOver = True

                    Case "HELSE_GALVIVAN_NETS"
                        iArraystart = 27

                        If sImportLineBuffer.Length = 0 Or sImportLineBuffer = "ERROR" Then
                            ' No more records
                            Exit Do
                        End If
                        ' We take the ownRef to separate two batches
                        If sPreviousOwnRef <> xDelim(sImportLineBuffer, ";", 5, "", "", "").Trim Then
                            If EmptyString(sPreviousOwnRef) Then
                                sPreviousOwnRef = xDelim(sImportLineBuffer, ";", 5, "", "", "").Trim
                            Else
                                ' XNEt 22.09.2013 - Found better solution
                                If Not RunTime() Then
                                Else
                                    Exit Do
                                End If
                            End If
                        End If

                        ' Dots are removed, and the part before the first "/" becomes the bank
                        ' reference.
                        sLine = xDelim(sImportLineBuffer, ";", 5, "", "", "").Trim.Replace(".", "")
                        If Not EmptyString(sLine) Then
                            sREF_Bank = xDelim(sLine, "/", 1, "", "", "")
                        End If

                        bStartOver = True

                    Case "HELSE_QUARINIX_BAX"
                        iArraystart = 27
                        bStartOver = True

                    Case "CYRATIX_EXCELTOCREMUL"
                        iArraystart = 4
                        bStartOver = True

                    Case "SGF_EQ"
                        iArraystart = 9
                        bStartOver = True

                End Select

                If bStartOver Then
                    ' Must use this to avoid exiting before empty payment is testet against previous payment
                    oPayment = oPayments.Add("")
                End If

                oPayment.objXLSheet = oXLWSheet
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode

                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bx = True

                ' A SISMO batch always ends after a single Import call, whatever line is left.
                If oCargo.Special = "SISMO" Then
                    Exit Do
                Else
                    If sImportLineBuffer.Length = 0 Or sImportLineBuffer = "ERROR" Then
                        Exit Do ' No more records
                    End If
                End If

            Loop

            bc = AddInvoiceAmountOnBatch()
            bc = AddTransferredAmountOnBatch()

            ' The unread line is returned so the next batch starts with it.
            ReadExcel_IncomingXLS = sImportLineBuffer

            Exit Function

        Catch e As Exception
            Throw New Exception("(BB)Source: ReadExcelIncoming_XLS" & vbCrLf & e.Message)

        End Try

    End Function


End Class
