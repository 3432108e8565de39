' Restores a batch and its payments from database rows, removes exported payments, and parses
' three bank file formats into payments. The file readers share sImportLineBuffer and oFile: each
' inspects the current line, passes it to Payment.Import, which returns the next unread line, and
' finally returns the buffer so the caller resumes at the line that ended the batch. After
' parsing, batch totals are rebuilt from the payments. RetrieveData needs the caller's batch
' reader already positioned on a row and an open connection, and it reads payments through a
' second reader on that connection.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Data.OleDb

Partial Public Class Batch
	
	'Here is a variable sImportLineBuffer. Import("obejct","line buffer")
	'will return a string. But there will set up a copy of variable sImportLineBuffer
	'in memory when importing. Instead of using this string, it is placed
	'here. When importing, test if myString = sImportLineBuffer.
	'Then a copy is avoided. It can not be placed inside the Import function, because that
	'is called severall times.

    Public Function RetrieveData(ByVal bSQLServer As Boolean, ByRef myBBDB_AccessBatchReader As OleDbDataReader, ByRef myBBDB_AccessConnection As OleDbConnection, ByRef bOpenItemsOnly As Boolean, ByRef bMatchedItemsOnly As Boolean, ByRef iCompanyNo As Short, ByRef lBabelFile_ID As Integer, ByRef lBatch_ID As Integer, ByRef lPayment_ID As Integer, ByRef bUseProfile As Boolean, ByRef bOmittedData As Boolean) As Boolean

        Dim oPayment As Payment
        Dim i As Integer
        Dim sMySQL As String = ""
        Dim myBBDB_AccessPaymentReader As OleDbDataReader = Nothing
        Dim myBBDB_AccessPaymentCommand As System.Data.OleDb.OleDbCommand = Nothing

        Try

            ' The result stays False unless the payment loop or the empty-result branch below sets
            ' it.
            RetrieveData = False

            ' XNET 19.03.2014
            ' Changed to GetInt32 as all other objects
            i = myBBDB_AccessBatchReader.GetInt32(0)

            ' Batch fields come from the caller's current row by column position 0 to 19. Only
            ' column 8 is checked for DBNull, so a NULL in any other string or number column makes
            ' the typed getter throw.
            nIndex = myBBDB_AccessBatchReader.GetInt32(0)
            nSequenceNoStart = myBBDB_AccessBatchReader.GetInt32(1)
            nSequenceNoEnd = myBBDB_AccessBatchReader.GetInt32(2)
            sStatusCode = myBBDB_AccessBatchReader.GetString(3)
            sVersion = myBBDB_AccessBatchReader.GetString(4)
            sOperatorID = myBBDB_AccessBatchReader.GetString(5)
            sFormatType = myBBDB_AccessBatchReader.GetString(6)
            sI_EnterpriseNo = myBBDB_AccessBatchReader.GetString(7)
            If Not myBBDB_AccessBatchReader.IsDBNull(8) Then sI_Branch = myBBDB_AccessBatchReader.GetString(8)
            ' Column 9 holds the production date as text, converted by StringToDate.
            dDATE_Production = StringToDate(myBBDB_AccessBatchReader.GetString(9))
            sREF_Own = myBBDB_AccessBatchReader.GetString(10)
            sREF_Bank = myBBDB_AccessBatchReader.GetString(11)
            nMON_TransferredAmount = myBBDB_AccessBatchReader.GetDouble(12)
            nMON_InvoiceAmount = myBBDB_AccessBatchReader.GetDouble(13)
            bAmountSetTransferred = myBBDB_AccessBatchReader.GetBoolean(14)
            bAmountSetInvoice = myBBDB_AccessBatchReader.GetBoolean(15)
            nNo_Of_Transactions = myBBDB_AccessBatchReader.GetInt32(16)
            nNo_Of_Records = myBBDB_AccessBatchReader.GetInt32(17)
            ' CShort throws an overflow if the Int32 in column 18 is outside the Short range.
            iImportFormat = CShort(myBBDB_AccessBatchReader.GetInt32(18))
            bIsSEPAPaymentSet = CBool(myBBDB_AccessBatchReader.GetInt32(18))
            bThisIsTBIO = CBool(myBBDB_AccessBatchReader.GetBoolean(19))

            ' The select list comes from bb_utils and the FROM and WHERE clauses are appended
            ' here. Str puts a leading space before non-negative numbers, e.g. Str(5) is " 5",
            ' which Trim removes before concatenation.
            sMySQL = bb_utils.SQLToRetrievePaymentFromDatabase()
            If Not bOmittedData Then
                ' Batch_ID is filtered by i, the batch's own key from column 0, not by the
                ' lBatch_ID argument.
                sMySQL = sMySQL & "FROM Payment WHERE Company_ID = " & Trim(Str(iCompanyNo)) & " AND BabelFile_ID = " & Trim(Str(lBabelFile_ID)) & " AND Batch_ID = " & Trim(Str(i))
                ' A Payment_ID of zero or less leaves the filter off, so every payment of the
                ' batch is loaded.
                If lPayment_ID > 0 Then
                    sMySQL = sMySQL & " AND Payment_ID = " & Trim(Str(lPayment_ID))
                End If
                If bMatchedItemsOnly Then
                    ' The enum member is written as its numeric value through Str.
                    sMySQL = sMySQL & " AND MATCH_Matched = " & Trim(Str(BabelFiles.MatchStatus.Matched))
                End If
            Else
                ' In omitted-data mode only payments with StatusCode '-1' are loaded, and the
                ' Payment_ID and matched filters are not applied.
                sMySQL = sMySQL & "FROM Payment WHERE Company_ID = " & Trim(Str(iCompanyNo)) & " AND BabelFile_ID = " & Trim(Str(lBabelFile_ID)) & " AND Batch_ID = " & Trim(Str(i)) & " AND StatusCode = '-1'"
            End If

            ' The command variable is local and starts as Nothing, so each call creates a new
            ' command on the passed connection with a 120 second timeout.
            If myBBDB_AccessPaymentCommand Is Nothing Then
                myBBDB_AccessPaymentCommand = myBBDB_AccessConnection.CreateCommand()
                myBBDB_AccessPaymentCommand.CommandType = CommandType.Text
                myBBDB_AccessPaymentCommand.CommandTimeout = 120
                myBBDB_AccessPaymentCommand.Connection = myBBDB_AccessConnection
            End If

            If Not myBBDB_AccessPaymentReader Is Nothing Then
                If Not myBBDB_AccessPaymentReader.IsClosed Then myBBDB_AccessPaymentReader.Close()
            End If
            myBBDB_AccessPaymentCommand.CommandText = sMySQL
            myBBDB_AccessPaymentReader = myBBDB_AccessPaymentCommand.ExecuteReader()

            If myBBDB_AccessPaymentReader.HasRows Then

                Do While myBBDB_AccessPaymentReader.Read

                    ' Each row becomes a new payment appended to oPayments, which then reads its
                    ' own fields from the same reader row.
                    oPayment = oPayments.Add()

                    ' bProfileInUse is set on every row, so it ends up reflecting bUseProfile for
                    ' this call.
                    If bUseProfile Then
                        oPayment.VB_Profile = oProfile
                        bProfileInUse = True
                    Else
                        bProfileInUse = False
                    End If

                    ' XNET 19.03.2014
                    ' Added , True, as last parameter in call to oPayment.RetrieveData
                    If oPayment.RetrieveData(bSQLServer, myBBDB_AccessPaymentReader, myBBDB_AccessConnection, bOpenItemsOnly, iCompanyNo, lBabelFile_ID, i, lPayment_ID, True) Then
                        ' Continue 
                        RetrieveData = True
                    Else
                        ' The result is overwritten on each row, so the returned value reflects
                        ' only the last payment; an earlier failure is hidden if a later payment
                        ' succeeds.
                        RetrieveData = False
                    End If

                Loop
            Else
                ' With no payment rows the call succeeds only under the matched filter; otherwise,
                ' including omitted-data mode, it returns False.
                If bMatchedItemsOnly Then
                    RetrieveData = True
                Else
                    RetrieveData = False
                End If
            End If
        Catch ex As Exception

            ' The original exception is kept as InnerException, and the Finally block still runs.
            Throw New Exception(ex.Message, ex)

        Finally

            ' Runs on success and on error: the payment reader is closed before its command is
            ' disposed, and the caller's batch reader and connection stay open.
            If Not myBBDB_AccessPaymentReader Is Nothing Then
                If Not myBBDB_AccessPaymentReader.IsClosed Then myBBDB_AccessPaymentReader.Close()
                myBBDB_AccessPaymentReader = Nothing

            End If
            If Not myBBDB_AccessPaymentCommand Is Nothing Then
                myBBDB_AccessPaymentCommand.Dispose()
                myBBDB_AccessPaymentCommand = Nothing
            End If

        End Try

    End Function
    ' XNET 12.12.2011
    Public Sub DeleteExported()
        Dim lCounter1 As Long
        Dim i As Integer

        ' Walking from the end means removing item n never shifts the positions of items not yet
        ' visited. With three payments where the third is exported, item 3 is removed, then items
        ' 2 and 1 are checked at their unchanged positions.
        For lCounter1 = oPayments.Count To 1 Step -1
            If oPayments.Item(lCounter1).Exported = True Then
                i = CInt(lCounter1)
                oPayments.Remove(i)
                ' This assigns the same value back, so the loop continues with the next lower
                ' position.
                lCounter1 = i
            End If
        Next lCounter1

        ' Renumbering runs once, after all removals are done.
        ReIndexPayments()
    End Sub


    Public Function DELETE_FI_RetrieveData(ByRef cnProfile As String, ByRef rsBatch As String, ByRef iCompanyNo As Short, ByRef lBabelFile_ID As Integer) As Boolean


    End Function

	''' <summary>
	''' Reads comma-separated lines, creating one payment per INN line, until a TOT line whose item
	''' 4 is TP, a line of another type, or the end of the stream.
	''' </summary>
	Private Function ReadZenmeTroNattsafe() As String
		'This function reads a batch in Norwegian ZENMETRO-Nor special format

        Dim bFileEnd As Boolean
        Dim oPayment As Payment
        Dim bNewBatch As Boolean
        Dim bReadLine As Boolean
        Dim bAddPayment As Boolean
        Dim sTmp As String = ""
        Dim sDueDate As String = ""
        Dim dPayDate As Date
        Dim bOKDate As Boolean
        Dim sPayCode As String = ""
        Dim dDueDate As Date

		bNewBatch = False

		Do
			bReadLine = False

            bFileEnd = True

            sTmp = xDelim(sImportLineBuffer, ",", 1)

            Select Case sTmp

                ' Only a TOT line with TP in item 4 ends the batch; any other TOT line is skipped.
                Case "TOT"
                    sTmp = xDelim(sImportLineBuffer, ",", 4)
                    If sTmp = "TP" Then
                        ' Read SDATA_Value
                        sTmp = xDelim(sImportLineBuffer, ",", 2)
                        ' sI_Branch gets item 4, the same item just tested as TP.
                        sI_Branch = xDelim(sImportLineBuffer, ",", 4)
                        sTmp = xDelim(sImportLineBuffer, ",", 7)
                        ' Item 7 is read as yyyymmdd: four digits of year, then month and day.
                        ' CInt throws if these characters are not numeric.
                        dDATE_Production = DateSerial(CInt(Mid(sTmp, 1, 4)), CInt(Mid(sTmp, 5, 2)), CInt(Mid(sTmp, 7, 2)))

                        ' Read a new Batch-record
                        sImportLineBuffer = ReadZenmeTroNattsafeRecord(oFile)
                        ' The next line was read before leaving, so the returned buffer already
                        ' holds the first line of the following batch.
                        Exit Do

                    End If
                    ' As long as there are only one batch (not multible), there is no problem
                    ' Batch is located from TOT to TOT
                    bAddPayment = False
                    ' A TOT line without TP is skipped by reading the next line without adding a
                    ' payment.
                    bReadLine = True

                Case "INN"
                    ' Item 9 is the due date as yyyymmdd, used as the reference for the pay date
                    ' checks below.
                    sDueDate = xDelim(sImportLineBuffer, ",", 9)
                    dDueDate = DateSerial(CInt(Mid(sDueDate, 1, 4)), CInt(Mid(sDueDate, 5, 2)), CInt(Mid(sDueDate, 7, 2)))
                    sPayCode = "650"

                    ' For example, item 4 "5" and item 10 whose characters 4 to 5 are "05" match
                    ' once leading zeros are stripped, so a pay date is taken from item 10.
                    If xDelim(sImportLineBuffer, ",", 4) = LStrip(Mid(xDelim(sImportLineBuffer, ",", 10), 4, 2), "0") Then
                        If Right(xDelim(sImportLineBuffer, ",", 10), 2) = "99" Then
                            'Transfer sent in by bank is marked
                            bOKDate = True
                            sPayCode = "651"
                            ' In the 99 case only a day of month is present, at characters 6 to 7
                            ' of item 10.
                            sDueDate = Mid(xDelim(sImportLineBuffer, ",", 10), 6, 2)
                            If Len((sDueDate)) <> 2 Then
                                bOKDate = False
                            ElseIf Val(sDueDate) > 31 Then
                                bOKDate = False
                            End If
                            If bOKDate Then
                                ' If today is the 5th and the day read is 28, the 28th of this
                                ' month is more than ten days ahead, so the 28th of the previous
                                ' month is used instead.
                                dPayDate = DateSerial(Year(Now), Month(Now), CInt(sDueDate))
                                ' A date more than ten days after today is taken to belong to the
                                ' previous month, or failing that to the previous year.
                                If dPayDate > System.DateTime.FromOADate(Now.ToOADate + 10) Then
                                    ' In January there is no month step back, so a day too far
                                    ' ahead falls through to the check below and becomes the same
                                    ' day of January in the previous year.
                                    If Month(Now) > 1 Then
                                        ' hjemmel, kan ikke rette år-årskifte uten å vite litt mer...
                                        dPayDate = DateSerial(Year(Now), Month(Now) - 1, CInt(Left(sDueDate, 2)))
                                    End If
                                End If
                                If dPayDate > System.DateTime.FromOADate(Now.ToOADate + 10) Then
                                    dPayDate = DateSerial(Year(Now) - 1, Month(Now), CInt(sDueDate))
                                End If
                                ' The pay date is kept only if it lies from five days before the
                                ' due date up to the due date; otherwise the 1990-01-01
                                ' placeholder is stored.
                                If Not (dPayDate > dDueDate Or dPayDate < System.DateTime.FromOADate(dDueDate.ToOADate - 5)) Then
                                    sDueDate = DateToString(dPayDate)
                                Else
                                    sDueDate = DateToString(DateSerial(1990, 1, 1))
                                End If
                            Else
                                sDueDate = DateToString(DateSerial(1990, 1, 1))
                            End If

                        Else
                            ' Without 99, item 10 carries day and month as ddmm at characters 6 to
                            ' 9.
                            bOKDate = True
                            'Date wich was not sent in should also be marked
                            sDueDate = Mid(xDelim(sImportLineBuffer, ",", 10), 6, 4)
                            If Len((sDueDate)) <> 4 Then
                                bOKDate = False
                            Else
                                ' A month above 12 or a day above 31 rejects the date and leads to
                                ' the placeholder.
                                If Val(Right(sDueDate, 2)) > 12 Then
                                    bOKDate = False
                                End If
                                If Val(Left(sDueDate, 2)) > 31 Then
                                    bOKDate = False
                                End If
                            End If
                            If bOKDate Then
                                dPayDate = DateSerial(Year(Now), CInt(Right(sDueDate, 2)), CInt(Left(sDueDate, 2)))
                                ' Here only a one-year step back is tried, since the month is
                                ' given.
                                If dPayDate > System.DateTime.FromOADate(Now.ToOADate + 10) Then
                                    dPayDate = DateSerial(Year(Now) - 1, CInt(Right(sDueDate, 2)), CInt(Left(sDueDate, 2)))
                                End If
                                ' This branch allows a wider window: up to fifteen days before the
                                ' due date.
                                If Not (dPayDate > dDueDate Or dPayDate < System.DateTime.FromOADate(dDueDate.ToOADate - 15)) Then
                                    sDueDate = DateToString(dPayDate)
                                Else
                                    sDueDate = DateToString(DateSerial(1990, 1, 1))
                                End If
                            Else
                                sDueDate = DateToString(DateSerial(1990, 1, 1))
                            End If
                        End If
                    Else

                        ' When item 4 does not match, only the pay code is derived and the date is
                        ' the placeholder.
                        If Right(xDelim(sImportLineBuffer, ",", 10), 2) = "99" Then
                            sPayCode = "651"
                        Else
                            sPayCode = "650"
                        End If
                        ' Set DueDate to 1990.01.01
                        ' Client will change the date on the payment
                        sDueDate = DateToString(DateSerial(1990, 1, 1))
                    End If


                    ' Read a new Payment-record
                    bReadLine = False

                    bAddPayment = True

                    bFileEnd = True

                Case Else
                    'Exit the loop
                    Exit Do

            End Select

            ' The end-of-stream test runs before the next line is read or a payment is imported on
            ' this pass.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            If bReadLine Then sImportLineBuffer = ReadZenmeTroNattsafeRecord(oFile)

            If bAddPayment Then
                If bFileEnd Then
                    ' A new payment inherits the batch's file, profile, import format and status
                    ' code before it imports its own lines.
                    oPayment = oPayments.Add()
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode

                Else
                    For Each oPayment In Me.Payments
                        If oPayment.DATE_Value = sDueDate Then
                            If oPayment.PayCode = sPayCode Then
                                oPayment.objFile = oFile
                                Exit For
                            End If
                        End If
                    Next oPayment

                End If

            End If

            ' Import runs only on passes that add a payment. It returns the next unread line.
            If bAddPayment Then sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bNewBatch = True

        Loop

        ' Totals are summed from the payments only after the loop has added all of them.
        AddTransferredAmountOnBatch()
        AddInvoiceAmountOnBatch()

        ' The returned buffer holds the first line not consumed by this batch.
        ReadZenmeTroNattsafe = sImportLineBuffer

	End Function
	
	
    ''' <summary>
    ''' Reads a semicolon-separated header line and imports payments from it until Import leaves the
    ''' buffer in a state that ends the batch.
    ''' </summary>
    Private Function ReadSecuritasNattsafe() As String

        ' Secuitas Nattsafe 
        ' This format is in the same file as ISO20022 and Bankgirokraft
        ' If not this format, innbetaling is sent to Bankgirokraft if
        '  No others are tested.

        Dim oPayment As Payment
        Dim sDate As String

        ' Items 4, 5 and 8 of the header give enterprise number, branch and production date as
        ' yyyymmdd; the same line is then passed to the first payment's Import.
        sI_EnterpriseNo = xDelim(sImportLineBuffer, ";", 4)
        sI_Branch = xDelim(sImportLineBuffer, ";", 5)
        sDate = xDelim(sImportLineBuffer, ";", 8)
        dDATE_Production = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))

        Do

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            ' The loop repeats only when the stream has ended but the buffer still holds a line,
            ' so that last line is imported as one more payment; an empty buffer ends it.
            If oFile.AtEndOfStream Then

                If sImportLineBuffer = "" Then
                    Exit Do
                End If

            Else

                ' Each payment line ends its batch; sI_Branch keeps the branch read from the file.
                Exit Do

            End If

        Loop


        ' Totals are rebuilt from the payments added in this call.
        AddTransferredAmountOnBatch()
        AddInvoiceAmountOnBatch()
        ReadSecuritasNattsafe = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads fixed-position records whose first eight characters give the record type; the buffer
    ''' only advances through Payment.Import.
    ''' </summary>
    Private Function ReadDnBTBUKIncoming() As String
        'This function reads a batch with incoming payments in ZenmeTro TBU
        'special format "Bond/Inn/Avvisert deposit"
        Dim bNewBatch As Boolean
        Dim oPayment As Payment
        Dim bFound As Boolean
        Dim bPaymentInBatch As Boolean


        bPaymentInBatch = False

        Do While True

            bFound = False
            Select Case Left(sImportLineBuffer, 8)

                Case "940SWI01"
                    'Test the transfercurrency.
                    'If the transfercurrency are diferent from the Cargo.Moncurrency
                    'The test works for domestic only?

                    bFound = oCargo.MONCurrency = Mid(sImportLineBuffer, 117, 3)

                ' A second SWI02 record after a payment has been added ends this batch, leaving
                ' that line in the buffer to start the next batch.
                Case "940SWI02"
                    If bPaymentInBatch Then
                        'Exit the loop if more than one Valuedates are in the batch
                        Exit Do
                    End If

                    ' Bank reference is taken from characters 123 to 138, own reference from 141
                    ' to 156 and batch id from 80 to 87.
                    sREF_Bank = Mid(sImportLineBuffer, 123, 16)
                    sREF_Own = Mid(sImportLineBuffer, 141, 16)
                    sBatch_ID = Mid(sImportLineBuffer, 80, 8)
                    bFound = False
                    bNewBatch = True

                Case "940SWI04"
                    sBatch_ID = Mid(sImportLineBuffer, 80, 8)
                    bFound = False
                    bNewBatch = True
                    ' MsgBox shows a modal dialog, so import pauses here until it is dismissed.
                    MsgBox("Batch, SWI04!!")
                Case "940SWI05"
                    'Do nothing, exit the loop
                    bFound = False
                    bNewBatch = False

                    ' The SWI05 line stays in the buffer and is returned to the caller.
                    Exit Do

                Case Else

                    ' Unrecognised record types are passed to BabelImportError with the current
                    ' line and format.
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010")

            End Select

            If oFile.AtEndOfStream Then Exit Do

            ' bNewBatch stays True after the first SWI02 or SWI04 record, so every later pass in
            ' this call adds a payment and advances the buffer through Import.
            If bNewBatch Then

                oPayment = oPayments.Add()
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                ' All four currency fields take oCargo.MONCurrency; no currency is read from the
                ' records for the payment here.
                oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
                oPayment.MON_TransferCurrency = oCargo.MONCurrency
                oPayment.MON_AccountCurrency = oCargo.MONCurrency
                oPayment.MON_OriginallyPaidCurrency = oCargo.MONCurrency
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bPaymentInBatch = True

            End If

        Loop

        AddInvoiceAmountOnBatch()
        ' The transferred total is set equal to the invoice total instead of being summed
        ' separately.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ' The returned buffer holds the record that stopped the loop, for the caller to handle.
        ReadDnBTBUKIncoming = sImportLineBuffer

    End Function

End Class
