' Rebuilds batches, and whole files, of ISO 20022 payments from the payment database, so that
' later steps see the stored payments rather than the ones just read in. A batch or file function
' first looks up every stored payment that carries the incoming batch ref or file id, and copies a
' few settings from the current payments. It then drops the payments (or batches) and adds one new
' payment per stored row, filling each one through a payment-level lookup. The batch functions
' then check that the sum of the rebuilt payments matches the batch total. All queries share one
' open OleDb connection passed in by the caller, and each function closes its own reader and
' command.
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary
Imports valdeNia.DataAccess
Imports System.Web
Imports System.Security.Cryptography.X509Certificates
Imports valdeNia.vbBabelService

Partial Module TreatSpecial

#Region "Various helpfunctions for reports, Enums etc."

#End Region

#Region "General functions"

    ''' <summary>
    ''' Returns True when the batch could be rebuilt from the database and its total matches. Any
    ''' exception, including one thrown inside the payment lookup, is caught below and turned into
    ''' False, so callers only see the flag.
    ''' </summary>
    Private Function SEBISO20022_RetrieveBatchInfo(ByVal bSQLServer As Boolean, ByVal oBatch As valdeNia.Batch, ByVal iCompanyNo As Integer, ByVal mySEB_AccessConnection As OleDbConnection) As Boolean
        Dim sErrorString As String
        Dim oPayments As valdeNia.Payments
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim sTmp As String = String.Empty
        Dim dTmpTotalAmount As Double = 0
        Dim myOLEDBReader As OleDbDataReader = Nothing
        Dim myOLEDBCommand As OleDbCommand = Nothing
        Dim bContinue As Boolean = True
        Dim sCommandText As String
        Dim iExportRecorded_FilenameOut_ID As Integer = -1
        Dim iExportRecorded_ImportFormat As Integer = -1
        Dim bExportRecorded_ProfileInUse As Boolean = False
        Dim oExportRecorded_Profile As valdeNia.Profile = Nothing
        Dim oExportRecorded_Cargo As valdeNia.Cargo = Nothing
        Dim sExportRecorded_ClientNo As String = String.Empty
        Dim sRetrieved_StatusCode As String = String.Empty

        Try

            ' Only the company number is concatenated into the SQL; the batch ref is bound to the
            ' ? placeholder.
            sCommandText = "SELECT Ref_Own_PelnoVikGenerated FROM Payment " & _
                    "WHERE Company_ID = " & iCompanyNo.ToString & " AND REF_Own_Batch_BBGenerated = ?"

            myOLEDBCommand = mySEB_AccessConnection.CreateCommand
            myOLEDBCommand.CommandType = CommandType.Text
            myOLEDBCommand.Connection = mySEB_AccessConnection
            myOLEDBCommand.CommandText = sCommandText
            ' A batch with no REF_Own sends an empty string rather than a null, so the query finds
            ' no rows and the 1001 branch is taken.
            myOLEDBCommand.Parameters.AddWithValue("@REF_Own", If(oBatch.REF_Own, String.Empty))
            myOLEDBReader = myOLEDBCommand.ExecuteReader

            ' With no stored payment for this batch ref, nothing is touched and the 1001 exception
            ' leads to a False return.
            If myOLEDBReader.HasRows Then
                ' Ta vare på noen Batchparametre som ikke venter i databasen
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        For Each oFreetext In oInvoice.Freetexts
                            sTmp = sTmp & oFreetext.Text
                        Next oFreetext
                    Next oInvoice
                    ' These settings are overwritten on each pass, so the last payment in the old
                    ' collection supplies them. The profile comes from the last payment that had
                    ' one in use, and the flag stays True once any payment had one.
                    iExportRecorded_FilenameOut_ID = oPayment.VB_FilenameOut_ID
                    iExportRecorded_ImportFormat = oPayment.ImportFormat
                    If oPayment.VB_ProfileInUse Then
                        bExportRecorded_ProfileInUse = True
                        oExportRecorded_Profile = oPayment.VB_Profile
                    End If
                    oExportRecorded_Cargo = oPayment.Cargo
                    sExportRecorded_ClientNo = oPayment.VB_ClientNo
                    sRetrieved_StatusCode = oPayment.StatusCode
                Next oPayment

                ' The old payments are dropped only after their settings are saved, since the new
                ' payments get those settings back.
                oBatch.Payments = Nothing
                oPayments = New valdeNia.Payments
                oBatch.Payments = oPayments
                oPayment = Nothing

                ' Each row gives one new payment, in the order the reader returns the rows; the
                ' query has no ORDER BY.
                Do While myOLEDBReader.Read()
                    oPayment = oBatch.Payments.Add()
                    oPayment.VB_ProfileInUse = bExportRecorded_ProfileInUse
                    If bExportRecorded_ProfileInUse Then
                        oPayment.VB_Profile = oExportRecorded_Profile
                    End If
                    oPayment.Cargo = oExportRecorded_Cargo
                    oPayment.StatusCode = sRetrieved_StatusCode
                    ' Passing True makes the lookup use Ref_Own_PelnoVikGenerated. It also skips
                    ' the per-payment amount check and the save/restore of incoming values, so the
                    ' batch total check below is the only amount check on this path.
                    oPayment = SEBISO20022_RetrievePaymentInfo(bSQLServer, oPayment, oBatch, iCompanyNo, mySEB_AccessConnection, myOLEDBReader.GetString(0).Trim, True)
                    ' File id and import format are set after the lookup, so they replace anything
                    ' the lookup left in these fields.
                    oPayment.VB_FilenameOut_ID = iExportRecorded_FilenameOut_ID
                    oPayment.ImportFormat = iExportRecorded_ImportFormat
                    ' Example: payments of 100000 and 50000 sum to 150000, which must match a
                    ' batch MON_InvoiceAmount of 150000 in the check below.
                    dTmpTotalAmount = dTmpTotalAmount + oPayment.MON_InvoiceAmount
                Loop
            Else
                sErrorString = "1001"
                Throw New Exception("Function: SEBISO20022_RetrieveBatchInfo" & vbCrLf & sErrorString & " " & LRS(60408, "Batch"))
            End If

            ' IsEqualAmount decides how close the two totals must be; a mismatch throws 1002 and
            ' the function returns False.
            If Not IsEqualAmount(oBatch.MON_InvoiceAmount, dTmpTotalAmount) Then
                bContinue = False
                sErrorString = "1002"
                Throw New Exception("Function: SEBISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString & " " & LRS(60409))
            End If

            ' Normal exit: the reader must be closed before the command is disposed. The catch
            ' block repeats the same cleanup.
            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
                myOLEDBReader = Nothing
            End If
            If Not myOLEDBCommand Is Nothing Then
                myOLEDBCommand.Dispose()
                myOLEDBCommand = Nothing
            End If

        Catch ex As Exception

            If sErrorString = "1001" Then

            ElseIf sErrorString = "1002" Then

            ElseIf sErrorString = "1003" Then

            End If

            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
                myOLEDBReader = Nothing
            End If
            If Not myOLEDBCommand Is Nothing Then
                myOLEDBCommand.Dispose()
                myOLEDBCommand = Nothing
            End If

            ' bContinue is forced to False here, so a thrown 1001 or 1002 surfaces only as the
            ' False return.
            bContinue = False
        End Try

        Return bContinue

    End Function

    ''' <summary>
    ''' Finds one stored payment by reference and reloads it into oPayment, then returns it. Its
    ''' invoices are summed and checked against the payment amount when it is called on its own. The
    ''' Batch row supplies the TBIO flag and enterprise number. RetrieveData then loads the Payment
    ''' row. Finally, the incoming values saved beforehand are written back over the loaded ones.
    ''' Any failure is rethrown with this function's name prefixed.
    ''' </summary>
    Private Function SEBISO20022_RetrievePaymentInfo(ByVal bSQLServer As Boolean, ByVal oPayment As valdeNia.Payment, ByRef oBatch As valdeNia.Batch, ByVal iCompanyNo As Integer, ByVal mySEB_AccessConnection As OleDbConnection, ByVal sRef_Own_PelnoVikGenerated As String, ByVal bCalledFromBatchOrBabel As Boolean) As valdeNia.Payment
        Dim sErrorString As String = ""
        Dim sMySQL As String
        Dim iBabelFile_ID As Long = 0
        Dim iBatch_ID As Long = 0
        Dim iPayment_ID As Long = 0
        Dim iInvoice_ID As Long = 0
        Dim oInvoices As valdeNia.Invoices
        Dim iCounter As Integer = 0
        Dim bContinue As Boolean = True
        Dim dTotalInvoiceAmount As Double
        Dim dNewAmount As Double
        Dim sSelectPart As String = String.Empty
        Dim lExportRecordedIndex As Long = 0
        Dim sExportRecorded_Key As String = String.Empty
        Dim dExportRecorded_InvoiceAmount As Double = 0.0#
        Dim sExportRecorded_InvoiceCurrency As String = String.Empty
        Dim dExportRecorded_LocalExchRate As Double = 0.0#
        Dim dExportRecorded_AccountExchRate As Double = 0.0#
        Dim iExportRecorded_FilenameOut_ID As Integer = 0
        Dim iExportRecorded_ImportFormat As Integer = 0
        Dim bExportRecorded_ProfileInUse As Boolean = False
        Dim oExportRecorded_Profile As valdeNia.Profile = Nothing
        Dim oExportRecorded_Cargo As valdeNia.Cargo = Nothing
        Dim sExportRecorded_ClientNo As String = String.Empty
        Dim sRetrieved_StatusCode As String
        Dim dRetrieved_Status02Amount As Double = 0.0#
        Dim sRetrieved_Status02Currency As String = String.Empty
        Dim dRetrieved_Status02AccountAmount As Double = 0.0#
        Dim sRetrieved_Status02AccountCurrency As String = String.Empty
        Dim sStatus02_DatePayment As String = String.Empty
        Dim sStatus02_DateValue As String = String.Empty
        Dim sTBIO_I_EnterpriseNo As String = String.Empty
        Dim myOLEDBCommand As OleDbCommand = Nothing
        Dim myOLEDBReader As OleDbDataReader = Nothing
        Dim mytransaction As OleDbTransaction = Nothing
        Dim iInvoiceNo As Integer

        Try

            ' And does not short-circuit, so oPayment.VB_Profile is read even when
            ' bCalledFromBatchOrBabel is True and must not be Nothing. The key is Ref_Own only
            ' when the call comes from outside a batch/file rebuild and the profile does not take
            ' end-to-end refs from PelnoVik.
            If bCalledFromBatchOrBabel = False And oPayment.VB_Profile.EndToEndRefFromPelnoVik = False Then
                ' The reference is always bound through the ? placeholder; only the column it is
                ' matched against changes between the two branches.
                sMySQL = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own FROM Payment " & _
                    "WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own = ?"
            Else
                ' Bruk tidligere lagret ref på Invoice som Ref_Own nå, i.e., bruk Ref_Own_PelnoVikGenerated
                sMySQL = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own FROM Payment " & _
                    "WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own_PelnoVikGenerated = ?"
            End If

            myOLEDBCommand = mySEB_AccessConnection.CreateCommand
            myOLEDBCommand.CommandType = CommandType.Text
            myOLEDBCommand.Connection = mySEB_AccessConnection
            myOLEDBCommand.CommandText = sMySQL
            myOLEDBCommand.Parameters.AddWithValue("@Ref_Own", Trim(sRef_Own_PelnoVikGenerated))
            myOLEDBReader = myOLEDBCommand.ExecuteReader

            ' Only the first matching row is used; any further rows with the same reference are
            ' ignored.
            If myOLEDBReader.HasRows Then
                myOLEDBReader.Read()
                iBabelFile_ID = myOLEDBReader.GetInt32(0)
                iBatch_ID = myOLEDBReader.GetInt32(1)
                iPayment_ID = myOLEDBReader.GetInt32(2)
                ' The payment's REF_Own is replaced by the stored Ref_Own, whichever column was
                ' matched.
                oPayment.REF_Own = myOLEDBReader.GetString(3).Trim
            Else
                sErrorString = "1001"
                Throw New Exception(sErrorString & " " & LRS(60408, "Payment " & Trim(sRef_Own_PelnoVikGenerated)))
            End If

            ' The same command and connection are reused for the next query, so the open reader is
            ' closed first.
            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
            End If

            sMySQL = "SELECT Invoice_ID, StatusCode, Cancel, MON_DiscountAmount, MON_InvoiceAmount, MON_TransferredAmount, MON_AccountAmount, MON_LocalAmount, " & _
            "AmountSetTransferred, AmountSetInvoice, REF_Own, REF_Bank, InvoiceNo, CustomerNo, Unique_Id, STATEBANK_Code, " & _
            "STATEBANK_Text, STATEBANK_DATE, Extra1, MATCH_Original, MATCH_Final, MATCH_Matched, MyField, MATCH_Type, " & _
            "MATCH_ID, MATCH_ClientNo, MATCH_VATCode, MATCH_ERPName, MATCH_PartlyPaid "
            ' The three IDs from the first query are concatenated into the SQL, so this query has
            ' no placeholders.
            sMySQL = sMySQL & "FROM Invoice WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & iBabelFile_ID.ToString & " AND Batch_ID = " & iBatch_ID.ToString & " AND Payment_ID = " & iPayment_ID.ToString & _
            " ORDER BY Invoice_ID"

            If myOLEDBCommand Is Nothing Then
                myOLEDBCommand = mySEB_AccessConnection.CreateCommand()
                myOLEDBCommand.CommandType = CommandType.Text
                myOLEDBCommand.Connection = mySEB_AccessConnection
            End If
            ' The command still holds the @Ref_Own parameter from the first query; clearing it
            ' keeps a stray parameter from being sent with a query that has no ? placeholders.
            myOLEDBCommand.Parameters.Clear()
            myOLEDBCommand.CommandText = sMySQL
            myOLEDBReader = myOLEDBCommand.ExecuteReader

            If myOLEDBReader.HasRows Then
                dTotalInvoiceAmount = 0
                dNewAmount = 0
                Do While myOLEDBReader.Read()
                    ' Column 4 is MON_InvoiceAmount, which is summed over all invoices of the
                    ' stored payment.
                    dTotalInvoiceAmount = dTotalInvoiceAmount + myOLEDBReader.GetDouble(4)
                    dNewAmount = dNewAmount + myOLEDBReader.GetDouble(5)
                Loop
                ' The amount check runs only on a stand-alone call. Batch and file rebuilds pass
                ' True and check the batch total instead.
                If Not bCalledFromBatchOrBabel Then
                    If oPayment.MON_InvoiceCurrency <> oPayment.MON_AccountCurrency Then
                        ' If Account currency and Invoicecurrency are different, the amount on Invoice is 0 (zero)
                        oPayment.MON_InvoiceAmount = oPayment.MON_AccountAmount
                        ' With differing currencies, both sides of the check below become
                        ' MON_AccountAmount, so the check cannot fail in that case.
                        dTotalInvoiceAmount = oPayment.MON_InvoiceAmount
                    End If
                    If Not IsEqualAmount(oPayment.MON_InvoiceAmount, dTotalInvoiceAmount) Then
                        bContinue = False
                        sErrorString = "1002"
                        ' The amounts are divided by 100 only for the message. Example: 12345
                        ' against 12000 shows as 123.45 / 120.
                        Throw New Exception("Function: SEBISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString & " " & LRS(60409) & " " & (oPayment.MON_InvoiceAmount / 100).ToString & " / " & (dTotalInvoiceAmount / 100).ToString)
                    End If
                End If
            End If

            ' These incoming values are saved because RetrieveData later fills oPayment from the
            ' stored row. They are written back after that call, so the incoming ones win.
            If Not bCalledFromBatchOrBabel Then
                sExportRecorded_Key = RemoveCharacters(oPayment.REF_Bank1, "", True)
                dExportRecorded_InvoiceAmount = oPayment.MON_InvoiceAmount
                sExportRecorded_InvoiceCurrency = oPayment.MON_InvoiceCurrency
                dExportRecorded_LocalExchRate = oPayment.MON_LocalExchRate
                dExportRecorded_AccountExchRate = oPayment.MON_AccountExchRate
                lExportRecordedIndex = oPayment.Index
                iExportRecorded_FilenameOut_ID = oPayment.VB_FilenameOut_ID
                iExportRecorded_ImportFormat = oPayment.ImportFormat
                bExportRecorded_ProfileInUse = oPayment.VB_ProfileInUse
                If bExportRecorded_ProfileInUse Then
                    oExportRecorded_Profile = oPayment.VB_Profile
                End If
                oExportRecorded_Cargo = oPayment.Cargo
                sExportRecorded_ClientNo = oPayment.VB_ClientNo
            End If
            ' The status code is always saved and restored, on either kind of call.
            sRetrieved_StatusCode = oPayment.StatusCode
            ' For status 02, the incoming transferred and account amounts, their currencies and
            ' both dates are kept and put back over the stored values.
            If oPayment.StatusCode = "02" Then
                dRetrieved_Status02Amount = oPayment.MON_TransferredAmount
                sRetrieved_Status02Currency = oPayment.MON_TransferCurrency
                dRetrieved_Status02AccountAmount = oPayment.MON_AccountAmount
                sRetrieved_Status02AccountCurrency = oPayment.MON_AccountCurrency
                sStatus02_DatePayment = oPayment.DATE_Payment
                sStatus02_DateValue = oPayment.DATE_Value
            End If

            ' The old invoices are discarded before the stored payment is loaded. The status loop
            ' further down only sees invoices present after RetrieveData.
            oPayment.Invoices = Nothing
            oPayment.Invoices = New valdeNia.Invoices

            ' Retrieve TBIO fields on Batchlevel
            '------------------------------------
            sMySQL = " SELECT I_EnterpriseNo, ThisIsTBIO FROM Batch WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & iBabelFile_ID.ToString & " AND Batch_ID = " & iBatch_ID.ToString

            If myOLEDBCommand Is Nothing Then
                myOLEDBCommand = mySEB_AccessConnection.CreateCommand()
                myOLEDBCommand.CommandType = CommandType.Text
                myOLEDBCommand.Connection = mySEB_AccessConnection
            End If

            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
            End If

            myOLEDBCommand.CommandText = sMySQL
            myOLEDBReader = myOLEDBCommand.ExecuteReader

            ' A missing Batch row is treated as a failure (1002), even though the payment itself
            ' was found.
            If myOLEDBReader.HasRows Then
                If myOLEDBReader.Read() Then
                    sTBIO_I_EnterpriseNo = myOLEDBReader.GetString(0).Trim
                    ' ThisIsTBIO is set on the caller's batch right away. The enterprise number is
                    ' held back and assigned only at the end, after every lookup has succeeded.
                    oBatch.ThisIsTBIO = myOLEDBReader.GetBoolean(1)
                End If
            Else
                bContinue = False
                sErrorString = "1002"
                Throw New Exception("Function: SEBISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString)
            End If

            ' The returned select list is joined directly to "FROM", so it must end with a space
            ' or other separator.
            sSelectPart = SQLToRetrievePaymentFromDatabase()
            sMySQL = sSelectPart & "FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & iBabelFile_ID.ToString & " AND Batch_ID = " & iBatch_ID.ToString
            sMySQL = sMySQL & " AND Payment_ID = " & iPayment_ID.ToString

            If myOLEDBCommand Is Nothing Then
                myOLEDBCommand = mySEB_AccessConnection.CreateCommand()
                myOLEDBCommand.CommandType = CommandType.Text
                myOLEDBCommand.Connection = mySEB_AccessConnection
            End If

            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
            End If

            myOLEDBCommand.CommandText = sMySQL
            myOLEDBReader = myOLEDBCommand.ExecuteReader

            If myOLEDBReader.HasRows Then
                If myOLEDBReader.Read() Then
                    ' RetrieveData reads from the open reader, which must stay positioned on the
                    ' row just read; a False result throws 1002.
                    If oPayment.RetrieveData(bSQLServer, myOLEDBReader.Link, mySEB_AccessConnection.Link, False, iCompanyNo, iBabelFile_ID, iBatch_ID, iPayment_ID, True) Then
                        'All is well
                        bContinue = True
                    Else
                        'Something went wrong with retrieveData
                        bContinue = False
                        sErrorString = "1002"
                        Throw New Exception("Function: SEBISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString)
                    End If
                End If
            Else
                bContinue = False
                sErrorString = "1002"
                Throw New Exception("Function: SEBISO20022_RetrievePaymentInfo" & vbCrLf & sErrorString)
            End If

            ' This restores the incoming values saved earlier. The client number is put back only
            ' when it is not empty, so an empty incoming number leaves the loaded one.
            If Not bCalledFromBatchOrBabel Then
                oPayment.REF_Bank1 = sExportRecorded_Key
                oPayment.MON_InvoiceAmount = dExportRecorded_InvoiceAmount
                oPayment.MON_InvoiceCurrency = sExportRecorded_InvoiceCurrency
                oPayment.Index = lExportRecordedIndex
                oPayment.VB_FilenameOut_ID = iExportRecorded_FilenameOut_ID
                oPayment.ImportFormat = iExportRecorded_ImportFormat
                oPayment.VB_ProfileInUse = bExportRecorded_ProfileInUse
                If bExportRecorded_ProfileInUse Then
                    oPayment.VB_Profile = oExportRecorded_Profile
                End If
                oPayment.Cargo = oExportRecorded_Cargo
                If Not EmptyString(sExportRecorded_ClientNo) Then
                    oPayment.VB_ClientNo = sExportRecorded_ClientNo
                End If
            End If

            oPayment.StatusCode = sRetrieved_StatusCode
            ' Every invoice of the rebuilt payment takes the payment's restored status code.
            For Each oInvoice In oPayment.Invoices
                oInvoice.StatusCode = oPayment.StatusCode
            Next
            If oPayment.StatusCode = "02" Then
                oPayment.MON_TransferredAmount = dRetrieved_Status02Amount
                oPayment.MON_TransferCurrency = sRetrieved_Status02Currency
                oPayment.MON_AccountAmount = dRetrieved_Status02AccountAmount
                oPayment.MON_AccountCurrency = sRetrieved_Status02AccountCurrency
                ' For status 02, Payment_ID is set from REF_Bank1, which on a stand-alone call is
                ' the key saved from the incoming payment.
                oPayment.Payment_ID = oPayment.REF_Bank1
                oPayment.DATE_Payment = sStatus02_DatePayment
                oPayment.DATE_Value = sStatus02_DateValue
                ' Exchange rates were saved only on a stand-alone call, so only then are they
                ' restored.
                If Not bCalledFromBatchOrBabel Then
                    oPayment.MON_LocalExchRate = dExportRecorded_LocalExchRate
                    oPayment.MON_AccountExchRate = dExportRecorded_AccountExchRate
                End If
            End If

            oBatch.I_EnterpriseNo = sTBIO_I_EnterpriseNo

            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
                myOLEDBReader = Nothing
            End If
            If Not myOLEDBCommand Is Nothing Then
                myOLEDBCommand.Dispose()
                myOLEDBCommand = Nothing
            End If

            Return oPayment

        Catch ex As Exception

            If sErrorString = "1001" Then

            ElseIf sErrorString = "1002" Then

            ElseIf sErrorString = "1003" Then

            End If

            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
                myOLEDBReader = Nothing
            End If
            If Not myOLEDBCommand Is Nothing Then
                myOLEDBCommand.Dispose()
                myOLEDBCommand = Nothing
            End If

            bContinue = False
            ' The original message is wrapped and rethrown, so callers must catch. The batch
            ' rebuild above turns this into a False return.
            Throw New Exception("Function: SEBISO20022_RetrievePaymentInfo" & vbCrLf & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds every batch of a file from the database, matching stored payments on the file id.
    ''' It returns True on success. Unlike the batch rebuild, any failure is rethrown, with the
    ''' error code prefixed when one was set. This function does no amount check.
    ''' </summary>
    Private Function ISO20022_RetrieveBabelFileInfo(ByVal bSQLServer As Boolean, ByVal oBabelFile As valdeNia.BabelFile, ByVal iCompanyNo As Integer, ByVal my_AccessConnection As OleDbConnection) As Boolean
        Dim oBatches As valdeNia.Batches
        Dim oBatch As valdeNia.Batch
        Dim oPayments As valdeNia.Payments
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim sTmp As String = String.Empty
        Dim dTotalPaymentAmount As Double = 0
        Dim myOLEDBReader As OleDbDataReader = Nothing
        Dim myOLEDBCommand As OleDbCommand = Nothing
        Dim bContinue As Boolean = True
        Dim sErrorString As String
        Dim sCommandText As String
        Dim iExportRecorded_FilenameOut_ID As Integer = -1
        Dim iExportRecorded_ImportFormat As Integer = -1
        Dim bExportRecorded_ProfileInUse As Boolean = False
        Dim oExportRecorded_Profile As valdeNia.Profile = Nothing
        Dim oExportRecorded_Cargo As valdeNia.Cargo = Nothing
        Dim sExportRecorded_ClientNo As String = String.Empty
        Dim sRetrieved_StatusCode As String = String.Empty
        Dim sStatusText As String = String.Empty
        Dim lBabelFile_ID As Integer = -1
        Dim lBatch_ID As Integer = -1

        Try

            ' The ORDER BY on BabelFile_ID and Batch_ID keeps the payments of one stored batch
            ' together, which the grouping in the loop below depends on.
            sCommandText = "SELECT Ref_Own_PelnoVikGenerated, BabelFile_ID, Batch_ID, Payment_ID FROM Payment " & _
                    "WHERE Company_ID = " & iCompanyNo.ToString & " AND REF_Own_BabelFile_BBGenerated = ?" & _
                    " ORDER BY BabelFile_ID, Batch_ID"

            myOLEDBCommand = my_AccessConnection.CreateCommand
            myOLEDBCommand.CommandType = CommandType.Text
            myOLEDBCommand.Connection = my_AccessConnection
            myOLEDBCommand.CommandText = sCommandText
            myOLEDBCommand.Parameters.AddWithValue("@File_id", If(oBabelFile.File_id, String.Empty))
            myOLEDBReader = myOLEDBCommand.ExecuteReader

            ' The old batches are only read here; their settings go to the new batches and
            ' payments.
            If myOLEDBReader.HasRows Then
                ' Ta vare på noen Babelflle-parametre som ikke venter i databasen
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            For Each oFreetext In oInvoice.Freetexts
                                sTmp = sTmp & oFreetext.Text
                            Next oFreetext
                        Next oInvoice
                        ' As in the batch rebuild, the last payment in the file supplies these
                        ' values. The status text is also saved here.
                        iExportRecorded_FilenameOut_ID = oPayment.VB_FilenameOut_ID
                        iExportRecorded_ImportFormat = oPayment.ImportFormat
                        If oPayment.VB_ProfileInUse Then
                            bExportRecorded_ProfileInUse = True
                            oExportRecorded_Profile = oPayment.VB_Profile
                        End If
                        oExportRecorded_Cargo = oPayment.Cargo
                        sExportRecorded_ClientNo = oPayment.VB_ClientNo
                        sRetrieved_StatusCode = oPayment.StatusCode
                        sStatusText = oPayment.StatusText
                    Next oPayment
                Next oBatch

                ' The whole batch collection is replaced, so the file ends up with as many batches
                ' as distinct stored BabelFile_ID/Batch_ID pairs.
                oBabelFile.Batches = Nothing
                oBatches = New valdeNia.Batches
                oBabelFile.Batches = oBatches

                Do While myOLEDBReader.Read()
                    ' A new batch starts whenever the file or batch id changes. Example: rows with
                    ' ids (1,1), (1,1), (1,2) give two batches, holding two payments and one
                    ' payment. The -1 start values make the first row open a batch unless a stored
                    ' id is -1.
                    If lBabelFile_ID <> myOLEDBReader.GetInt32(1) Or lBatch_ID <> myOLEDBReader.GetInt32(2) Then

                        lBabelFile_ID = myOLEDBReader.GetInt32(1)
                        lBatch_ID = myOLEDBReader.GetInt32(2)

                        oBatch = oBabelFile.Batches.Add()
                        ' Profile, cargo and status are put on the new batch only when some old
                        ' payment had a profile in use.
                        If bExportRecorded_ProfileInUse Then
                            oBatch.VB_Profile = oExportRecorded_Profile
                            oBatch.Cargo = oExportRecorded_Cargo
                            oBatch.StatusCode = sRetrieved_StatusCode
                        End If

                        oPayments = New valdeNia.Payments
                        oBatch.Payments = oPayments
                    End If
                    oPayment = oBatch.Payments.Add()
                    If bExportRecorded_ProfileInUse Then
                        oPayment.VB_Profile = oExportRecorded_Profile
                    End If
                    ' Outside RunTime, or for the VALROBEX_OW_FROMBANK special, the payment is
                    ' looked up through the stored file, batch and payment ids of this row instead
                    ' of by reference.
                    If RunTime() And Not oBabelFile.Special = "VALROBEX_OW_FROMBANK" Then
                        oPayment = ISO20022_RetrievePaymentInfo(bSQLServer, oPayment, oBatch, iCompanyNo, my_AccessConnection, myOLEDBReader.GetString(0).Trim, True, True)
                    Else
                        oPayment = ISO20022_RetrievePaymentInfoBasedOnIDs(bSQLServer, oPayment, oBatch, iCompanyNo, my_AccessConnection, myOLEDBReader.GetString(0).Trim, True, True, -1, "", -1, "", -1, -1, -1, -1, True, oBabelFile.VB_Profile, Nothing, "", sRetrieved_StatusCode, -1, "", -1, "", "", "", myOLEDBReader.GetInt32(1), myOLEDBReader.GetInt32(2), myOLEDBReader.GetInt32(3))
                    End If

                    ' These settings are applied after the lookup, so they override what either
                    ' lookup left on the payment.
                    oPayment.VB_FilenameOut_ID = iExportRecorded_FilenameOut_ID
                    oPayment.ImportFormat = iExportRecorded_ImportFormat
                    oPayment.VB_ProfileInUse = bExportRecorded_ProfileInUse
                    oPayment.Cargo = oExportRecorded_Cargo
                    oPayment.StatusCode = sRetrieved_StatusCode
                    oPayment.StatusText = sStatusText
                    For Each oInvoice In oPayment.Invoices
                        ' A non-00 status is pushed only to invoices that are still 00; invoices
                        ' with any other code keep it.
                        If sRetrieved_StatusCode <> "00" Then
                            If oInvoice.StatusCode = "00" Then
                                oInvoice.StatusCode = sRetrieved_StatusCode
                            End If
                        End If
                    Next oInvoice
                    ' The payment total is summed, but no comparison is made on it in this
                    ' function.
                    dTotalPaymentAmount = dTotalPaymentAmount + oPayment.MON_InvoiceAmount
                Loop
            Else
                sErrorString = "1001"
                Throw New Exception("Function: ISO20022_RetrieveBabelFileInfo" & vbCrLf & sErrorString & " " & LRS(60408, "BabelFile ID " & oBabelFile.File_id))

            End If

            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
                myOLEDBReader = Nothing
            End If
            If Not myOLEDBCommand Is Nothing Then
                myOLEDBCommand.Dispose()
                myOLEDBCommand = Nothing
            End If

            Return bContinue

        Catch ex As Exception
            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
                myOLEDBReader = Nothing
            End If
            If Not myOLEDBCommand Is Nothing Then
                myOLEDBCommand.Dispose()
                myOLEDBCommand = Nothing
            End If
            ' If the failure happened before an error code was set, sErrorString is Nothing and
            ' the prefix is just a space.
            Throw New Exception(sErrorString & " " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Rebuilds one batch from the stored payments that share its batch ref, and returns True when
    ''' the batch total matches the sum of the rebuilt payments. It works like the batch rebuild
    ''' above, but it uses the general payment lookup and also carries the payment and value dates.
    ''' Any exception is caught and turned into False.
    ''' </summary>
    Private Function ISO20022_RetrieveBatchInfo(ByVal bSQLServer As Boolean, ByVal oBatch As valdeNia.Batch, ByVal iCompanyNo As Integer, ByVal my_AccessConnection As OleDbConnection) As Boolean
        Dim sErrorString As String
        Dim oPayments As valdeNia.Payments
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim sTmp As String = String.Empty
        Dim dTmpTotalAmount As Double = 0
        Dim myOLEDBReader As OleDbDataReader = Nothing
        Dim myOLEDBCommand As OleDbCommand = Nothing
        Dim bContinue As Boolean = True
        Dim sCommandText As String
        Dim iExportRecorded_FilenameOut_ID As Integer = -1
        Dim iExportRecorded_ImportFormat As Integer = -1
        Dim bExportRecorded_ProfileInUse As Boolean = False
        Dim oExportRecorded_Profile As valdeNia.Profile = Nothing
        Dim oExportRecorded_Cargo As valdeNia.Cargo = Nothing
        Dim sExportRecorded_ClientNo As String = String.Empty
        Dim sRetrieved_StatusCode As String = String.Empty
        '011019
        Dim DATE_Payment As String = ""
        Dim DATE_Value As String = ""

        Try

            sCommandText = "SELECT Ref_Own_PelnoVikGenerated FROM Payment " & _
                    "WHERE Company_ID = " & iCompanyNo.ToString & " AND REF_Own_Batch_BBGenerated = ?"

            myOLEDBCommand = my_AccessConnection.CreateCommand
            myOLEDBCommand.CommandType = CommandType.Text
            myOLEDBCommand.Connection = my_AccessConnection
            myOLEDBCommand.CommandText = sCommandText
            myOLEDBCommand.Parameters.AddWithValue("@REF_Own", If(oBatch.REF_Own, String.Empty))
            myOLEDBReader = myOLEDBCommand.ExecuteReader

            If myOLEDBReader.HasRows Then
                ' Ta vare på noen Batchparametre som ikke venter i databasen
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        For Each oFreetext In oInvoice.Freetexts
                            sTmp = sTmp & oFreetext.Text
                        Next oFreetext
                    Next oInvoice
                    iExportRecorded_FilenameOut_ID = oPayment.VB_FilenameOut_ID
                    iExportRecorded_ImportFormat = oPayment.ImportFormat
                    If oPayment.VB_ProfileInUse Then
                        bExportRecorded_ProfileInUse = True
                        oExportRecorded_Profile = oPayment.VB_Profile
                    End If
                    oExportRecorded_Cargo = oPayment.Cargo
                    sExportRecorded_ClientNo = oPayment.VB_ClientNo
                    sRetrieved_StatusCode = oPayment.StatusCode
                    ' The dates come from the last payment in the old collection, like the other
                    ' saved settings.
                    DATE_Payment = oPayment.DATE_Payment
                    DATE_Value = oPayment.DATE_Value
                Next oPayment

                oBatch.Payments = Nothing
                oPayments = New valdeNia.Payments
                oBatch.Payments = oPayments
                oPayment = Nothing

                Do While myOLEDBReader.Read()
                    oPayment = oBatch.Payments.Add()
                    oPayment.VB_ProfileInUse = bExportRecorded_ProfileInUse
                    If bExportRecorded_ProfileInUse Then
                        oPayment.VB_Profile = oExportRecorded_Profile
                    End If
                    oPayment.Cargo = oExportRecorded_Cargo
                    oPayment.StatusCode = sRetrieved_StatusCode
                    ' The payment lookup receives the batch, so it may change batch fields before
                    ' the total check below.
                    oPayment = ISO20022_RetrievePaymentInfo(bSQLServer, oPayment, oBatch, iCompanyNo, my_AccessConnection, myOLEDBReader.GetString(0).Trim, True, True)
                    If oPayment.StatusCode = "02" Then
                        ' Only for status 02, a date of 19900101 coming back from the lookup is
                        ' replaced by the date saved from the old payments; other dates are kept.
                        If oPayment.DATE_Payment = "19900101" Then
                            oPayment.DATE_Payment = DATE_Payment
                        End If
                        If oPayment.DATE_Value = "19900101" Then
                            oPayment.DATE_Value = DATE_Value
                        End If
                    End If
                    oPayment.VB_FilenameOut_ID = iExportRecorded_FilenameOut_ID
                    oPayment.ImportFormat = iExportRecorded_ImportFormat
                    dTmpTotalAmount = dTmpTotalAmount + oPayment.MON_InvoiceAmount
                Loop
            Else
                sErrorString = "1001"
                Throw New Exception("Function: ISO20022_RetrieveBatchInfo" & vbCrLf & sErrorString & " " & LRS(60408, "Batch ID " & oBatch.REF_Own))
            End If

            ' A zero batch total from Miderel or Danske Bank is first rebuilt from the payments.
            ' This uses the module-level oBabelFile to find the bank.
            If oBatch.MON_InvoiceAmount = 0 And (IsMiderel(oBabelFile.BankByCode) Or IsDanskeBank(oBabelFile.BankByCode)) Then
                ' Both batch totals are rebuilt before the check, so a zero stored total from
                ' these banks is compared against the sum of the payments rather than against
                ' zero.
                oBatch.AddInvoiceAmountOnBatch()
                oBatch.AddTransferredAmountOnBatch()
            End If
            ' Example: payments of 20000 and 30000 give dTmpTotalAmount 50000, which must equal
            ' the batch MON_InvoiceAmount; any other total throws 1002.
            If Not IsEqualAmount(oBatch.MON_InvoiceAmount, dTmpTotalAmount) Then
                bContinue = False
                sErrorString = "1002"
                Throw New Exception("Function: ISO20022_RetrieveBatchInfo" & vbCrLf & sErrorString & " " & LRS(60409))
            End If

            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
                myOLEDBReader = Nothing
            End If
            If Not myOLEDBCommand Is Nothing Then
                myOLEDBCommand.Dispose()
                myOLEDBCommand = Nothing
            End If

        Catch ex As Exception

            If sErrorString = "1001" Then

            ElseIf sErrorString = "1002" Then

            ElseIf sErrorString = "1003" Then

            End If

            If Not myOLEDBReader Is Nothing Then
                If Not myOLEDBReader.IsClosed Then myOLEDBReader.Close()
                myOLEDBReader = Nothing
            End If
            If Not myOLEDBCommand Is Nothing Then
                myOLEDBCommand.Dispose()
                myOLEDBCommand = Nothing
            End If

            ' Any failure in the lookups or the total check ends here, so callers only get False.
            bContinue = False
        End Try

        Return bContinue

    End Function

#End Region 'General functions

End Module
