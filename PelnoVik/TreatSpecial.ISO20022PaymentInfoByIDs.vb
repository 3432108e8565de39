' Holds routines that act on valdeNia payment structures. One reloads a stored payment and its
' batch from the database, then merges values passed in from the incoming payment back onto the
' reloaded one. Two routines walk every payment in a BabelFiles collection: one stamps fixed codes
' on payments and invoices, the other counts payments and shows totals in a message box. Two
' routines handle a REST service: one posts a password-grant form to a configured token URL and
' extracts the access token, and the other loads that token into a WebClient as a bearer header.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Scripting
Imports System.Data.SqlClient
Imports System.Text
Partial Module TreatSpecial
    'To use oBabelFile within the whole module

    Private Function ISO20022_RetrievePaymentInfoBasedOnIDs(ByVal bSQLServer As Boolean, ByVal oPayment As valdeNia.Payment, ByVal oBatch As valdeNia.Batch, ByVal iCompanyNo As Integer, ByVal my_AccessConnection As System.Data.OleDb.OleDbConnection, ByVal sRef_Own_PelnoVikGenerated As String, ByVal bCalledFromBatchOrBabel As Boolean, ByVal bEndToEndRefFromBabel As Boolean, ByVal lOldPaymentID As Int64, ByVal sOldPaymentREF_Bank As String, ByVal nOldPaymentMON_InvoiceAmount As Double, ByVal sOldPaymentMON_InvoiceCurrency As String, ByVal nOldPaymentMon_ExchangeRate As Double, ByVal nOldPaymentMon_AccountRate As Double, ByVal iOldPaymentFilenameOut_ID As Integer, ByVal iOldPaymentImportFormat As Integer, ByVal bOldPaymentProfileInUse As Boolean, ByVal oOldPaymentProfile As valdeNia.Profile, ByVal oOldPaymentCargo As valdeNia.Cargo, ByVal sOldPaymentVB_ClientNo As String, ByVal sOldStatusCode As String, ByVal nOldPaymentMON_TransferrefAmount As Double, ByVal sOldPaymentMON_TransferCurrency As String, ByVal nOldPaymentMON_AccountAmount As Double, ByVal sOldPaymentMON_AccountCurrency As String, ByVal sOldPaymentDATE_Payment As String, ByVal sOldPaymentDATE_Value As String, ByVal lBabelFile_ID As Long, ByVal lBatch_ID As Long, ByVal lPayment_ID As Long) As valdeNia.Payment
        Dim ss As String = ""
        Dim loc As Long = 0
        Dim oInvoices2 As valdeNia.Invoices
        Dim bOK As Boolean = True
        Dim nPaymentMON_InvoiceAmountTotal As Double
        Dim dSpecify_MON_InvoiceAmount As Double
        Dim sLeftSQL As String = String.Empty
        Dim sEnterpriseNo As String = String.Empty
        Dim oDataReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim oCommand As System.Data.OleDb.OleDbCommand = Nothing
        Dim oTransaction As System.Data.OleDb.OleDbTransaction = Nothing
        Dim iRecordNoToTake As Integer
        Dim sSQLSelect As String
        Dim sSQLSelectNext As String

        ' On any failure the Catch closes the reader, disposes the command and rethrows. Earlier
        ' changes to oPayment and oBatch are not undone.
        Try

            ' Reference-based lookup tries Ref_Own first, then Ref_Own_PelnoVikGenerated. The
            ' fallback query is built only in this branch, so direct ID lookups never fall back.
            If Not bCalledFromBatchOrBabel And Not bEndToEndRefFromBabel Then
                ' Single quotes in the reference are doubled to keep the SQL literal valid: O'Neil
                ' becomes 'O''Neil'. The reference is trimmed before use.
                sSQLSelect = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own, VB_ClientNo, MON_TransferCurrency, MON_InvoiceCurrency FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
                sSQLSelectNext = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own, VB_ClientNo, MON_TransferCurrency, MON_InvoiceCurrency FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND Ref_Own_PelnoVikGenerated = '" & Replace(Trim$(sRef_Own_PelnoVikGenerated), "'", "''") & "'"
            Else
                sSQLSelect = "SELECT BabelFile_Id, Batch_Id, Payment_Id, Ref_Own, VB_ClientNo, MON_TransferCurrency, MON_InvoiceCurrency FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & lBabelFile_ID.ToString & " AND Batch_ID = " & lBatch_ID.ToString & " AND Payment_ID = " & lPayment_ID.ToString
            End If

            ' Need one reader connection to get the Payment_ID, and next get the correct Payment 
            oCommand = my_AccessConnection.CreateCommand
            oCommand.CommandType = CommandType.Text
            oCommand.Connection = my_AccessConnection
            oCommand.CommandText = sSQLSelect
            ' Only the first row is read, so when several payments match, the first one the
            ' provider returns is used.
            oDataReader = oCommand.ExecuteReader()

            If oDataReader.HasRows = True Then

                oDataReader.Read()
                ' The ID columns are read as Int32 and widened into the Long variables, so the
                ' columns must hold 32-bit integers.
                lBabelFile_ID = oDataReader.GetInt32(0)
                lBatch_ID = oDataReader.GetInt32(1)
                lPayment_ID = oDataReader.GetInt32(2)
                oPayment.REF_Own = oDataReader.GetString(3).Trim
                ' Client number and currencies from the database only fill values that are still
                ' empty. REF_Own is always replaced by the stored one.
                If vb_Utils.EmptyString(sOldPaymentVB_ClientNo) Then
                    sOldPaymentVB_ClientNo = oDataReader.GetString(4).Trim
                End If
                If vb_Utils.EmptyString(oPayment.MON_TransferCurrency) Then
                    oPayment.MON_TransferCurrency = oDataReader.GetString(5).Trim
                End If
                If vb_Utils.EmptyString(sOldPaymentMON_InvoiceCurrency) Then
                    sOldPaymentMON_InvoiceCurrency = oDataReader.GetString(6).Trim
                End If

            Else
                If Not vb_Utils.EmptyString(sSQLSelectNext) Then
                    ' The first reader is closed before the fallback query opens a new reader on
                    ' the same connection.
                    oDataReader.Close()
                    oCommand = my_AccessConnection.CreateCommand
                    oCommand.CommandType = CommandType.Text
                    oCommand.Connection = my_AccessConnection
                    oCommand.CommandText = sSQLSelectNext
                    oDataReader = oCommand.ExecuteReader()

                    If oDataReader.HasRows = True Then

                        oDataReader.Read()
                        lBabelFile_ID = oDataReader.GetInt32(0)
                        lBatch_ID = oDataReader.GetInt32(1)
                        lPayment_ID = oDataReader.GetInt32(2)
                        oPayment.REF_Own = oDataReader.GetString(3).Trim
                        If vb_Utils.EmptyString(sOldPaymentVB_ClientNo) Then
                            sOldPaymentVB_ClientNo = oDataReader.GetString(4).Trim
                        End If
                        If vb_Utils.EmptyString(oPayment.MON_TransferCurrency) Then
                            oPayment.MON_TransferCurrency = oDataReader.GetString(5).Trim
                        End If
                        If vb_Utils.EmptyString(sOldPaymentMON_InvoiceCurrency) Then
                            sOldPaymentMON_InvoiceCurrency = oDataReader.GetString(6).Trim
                        End If
                    Else
                        ' Code 1001 is raised only when both reference queries find nothing. The
                        ' Catch below wraps it again, so the final message starts with the
                        ' function name.
                        ss = "1001"
                        Throw New System.Exception(ss & " " & LRS(60408, "Payment ID " & Trim(sRef_Own_PelnoVikGenerated)))
                    End If
                End If

            End If
            If Not oDataReader Is Nothing Then
                If Not oDataReader.IsClosed Then
                    oDataReader.Close()
                End If
            End If


            '12.08.2019 - BUGFIX
            oPayment.Invoices = Nothing
            ' Replacing the collection drops any invoices carried on the incoming payment. The
            ' status loop further down therefore only sees invoices added after this point.
            oPayment.Invoices = New valdeNia.Invoices

            'XNET 26.02.2014, added next lines
            sSQLSelect = "SELECT I_EnterpriseNo, ThisIsTBIO, I_Branch, REF_Own FROM Batch WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & lBabelFile_ID.ToString & " AND Batch_ID = " & lBatch_ID.ToString
            If oCommand Is Nothing Then
                oCommand = my_AccessConnection.CreateCommand
                oCommand.CommandType = CommandType.Text
                oCommand.Connection = my_AccessConnection
            End If
            oCommand.CommandText = sSQLSelect
            oDataReader = oCommand.ExecuteReader()

            If oDataReader.HasRows = True Then
                If oDataReader.Read() Then
                    sEnterpriseNo = oDataReader.GetString(0).Trim
                    oBatch.ThisIsTBIO = oDataReader.GetBoolean(1)
                    oBatch.I_Branch = oDataReader.GetString(2).Trim
                    ' REF_Own may be NULL in the Batch table and then becomes an empty string. The
                    ' other three columns are read without a NULL check.
                    If Not oDataReader.IsDBNull(3) Then
                        oBatch.REF_Own = oDataReader.GetString(3).Trim
                    Else
                        oBatch.REF_Own = ""
                    End If
                End If

            Else
                bOK = False
                ss = "1002"
                Throw New System.Exception("Function: ISO20022_RetrievePaymentInfoBasedOnIDs" & vbCrLf & ss)
            End If

            ' The shared column-list prefix is joined directly to "FROM", so it must end with
            ' whitespace.
            sLeftSQL = bb_utils.SQLToRetrievePaymentFromDatabase

            ' END XNET 26.02.2014

            ' Find Payment
            sSQLSelect = sLeftSQL & "FROM Payment WHERE Company_ID = " & iCompanyNo.ToString & " AND BabelFile_ID = " & lBabelFile_ID.ToString & " AND Batch_ID = " & lBatch_ID.ToString
            sSQLSelect = sSQLSelect & " AND Payment_ID = " & lPayment_ID.ToString

            If oCommand Is Nothing Then
                oCommand = my_AccessConnection.CreateCommand
                oCommand.CommandType = CommandType.Text
                oCommand.Connection = my_AccessConnection
            End If
            ' The batch reader must be closed before the payment query reuses the same command and
            ' connection.
            If Not oDataReader Is Nothing Then
                If Not oDataReader.IsClosed Then
                    oDataReader.Close()
                End If
            End If

            oCommand.CommandText = sSQLSelect
            oDataReader = oCommand.ExecuteReader()

            If oDataReader.HasRows = True Then
                If oDataReader.Read() Then
                    ' RetrieveData receives the reader already positioned on the row by Read. If
                    ' it returns False, error 1002 is raised.
                    If oPayment.RetrieveData(bSQLServer, oDataReader.Link, my_AccessConnection.Link, False, iCompanyNo, lBabelFile_ID, lBatch_ID, lPayment_ID, True) Then
                        bOK = True
                    Else
                        bOK = False
                        ss = "1002"
                        Throw New System.Exception("Function: ISO20022_RetrievePaymentInfoBasedOnIDs" & vbCrLf & ss)
                    End If
                End If


            Else
                bOK = False
                ss = "1002"
                Throw New System.Exception("Function: ISO20022_RetrievePaymentInfoBasedOnIDs" & vbCrLf & ss)
            End If

            ' When not called from batch or Babel, the values passed in take precedence over what
            ' was just loaded. The profile is replaced only when the old payment had one in use.
            If Not bCalledFromBatchOrBabel Then
                ' Assign old info back to oPayment
                oPayment.REF_Bank1 = sOldPaymentREF_Bank
                oPayment.MON_InvoiceCurrency = sOldPaymentMON_InvoiceCurrency
                oPayment.Index = lOldPaymentID
                oPayment.VB_FilenameOut_ID = iOldPaymentFilenameOut_ID
                oPayment.ImportFormat = iOldPaymentImportFormat
                oPayment.VB_ProfileInUse = bOldPaymentProfileInUse
                If bOldPaymentProfileInUse Then
                    oPayment.VB_Profile = oOldPaymentProfile
                End If
                oPayment.Cargo = oOldPaymentCargo
                oPayment.VB_ClientNo = sOldPaymentVB_ClientNo
            End If
            ' The status code is restored in both call modes, and every invoice then gets the same
            ' status.
            oPayment.StatusCode = sOldStatusCode

            '16.02.2021
            For Each oInvoice In oPayment.Invoices
                oInvoice.StatusCode = oPayment.StatusCode
            Next

            ' Only for status "02" are the amounts, currencies and dates from the reply kept,
            ' and the rates when not called from batch or Babel. Payment_ID also takes the bank
            ' reference.
            If oPayment.StatusCode = "02" Then
                oPayment.MON_TransferredAmount = nOldPaymentMON_TransferrefAmount
                oPayment.MON_TransferCurrency = sOldPaymentMON_TransferCurrency
                oPayment.MON_AccountAmount = nOldPaymentMON_AccountAmount
                oPayment.MON_AccountCurrency = sOldPaymentMON_AccountCurrency
                ' Payment_ID takes REF_Bank1. When called from batch or Babel, that is the value
                ' loaded from the database, not sOldPaymentREF_Bank.
                oPayment.Payment_ID = oPayment.REF_Bank1
                oPayment.DATE_Payment = sOldPaymentDATE_Payment
                oPayment.DATE_Value = sOldPaymentDATE_Value
                If Not bCalledFromBatchOrBabel Then
                    oPayment.MON_LocalExchRate = nOldPaymentMon_ExchangeRate
                    oPayment.MON_AccountExchRate = nOldPaymentMon_AccountRate
                End If
                ' oBabelFile is the module-level variable, so this depends on whatever file is
                ' current when the method runs. Invoices(1) is the first invoice and must exist.
                If oBabelFile.Special = "SYVOVEL" Then
                    oPayment.Invoices(1).MON_InvoiceAmount = oPayment.MON_TransferredAmount
                    oPayment.Invoices(1).MON_TransferredAmount = oPayment.MON_TransferredAmount
                    oPayment.PayType = "I"
                End If

            End If
            ' For status 02 the transferred amount was just set from the passed value. If that
            ' value was 0 and the batch import format is 109, the invoice amount is used instead:
            ' 0 with invoice amount 1500 gives 1500.
            If oPayment.StatusCode = "02" And oBatch.ImportFormat = 109 Then
                If oPayment.MON_TransferredAmount = 0 Then
                    oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                End If
            End If

            oBatch.I_EnterpriseNo = sEnterpriseNo

            ' XNET 28.07.2011
            If Not oDataReader Is Nothing Then
                If Not oDataReader.IsClosed Then
                    oDataReader.Close()
                End If
                oDataReader = Nothing
            End If
            ' XNET 28.07.2011
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            ' The cleanup above runs only on success. The Catch repeats it for the failure path.
            ISO20022_RetrievePaymentInfoBasedOnIDs = oPayment

        Catch exc As Exception
            ' XNET 28.07.2011
            If Not oDataReader Is Nothing Then
                If Not oDataReader.IsClosed Then
                    oDataReader.Close()
                End If
                oDataReader = Nothing
            End If
            ' XNET 28.07.2011
            If Not oCommand Is Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If
            bOK = False
            ' Only the message text is kept, so the original exception type and stack are not
            ' carried to the caller.
            Throw New System.Exception("Function: ISO20022_RetrievePaymentInfoBasedOnIDs" & vbCrLf & exc.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets the same state bank code and text on every invoice, and priority and pay code 406 on
    ''' every payment, across all files and batches. Returns True when the loops complete.
    ''' </summary>
    Public Function TreatVALMELORTreasuryFinancial(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Any error jumps to the handler and returns False. Payments already changed before the
        ' error stay changed.
        On Error GoTo ERR_TreatVALMELORTreasuryFinancial
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    For Each oInvoice In oPayment.Invoices
                        oInvoice.STATEBANK_Code = "79"
                        oInvoice.STATEBANK_Text = "Andre finansinvesteringer"
                    Next oInvoice

                    oPayment.Priority = True
                    oPayment.PayCode = "406"
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatVALMELORTreasuryFinancial = True


        Exit Function
ERR_TreatVALMELORTreasuryFinancial:
        TreatVALMELORTreasuryFinancial = False

    End Function
    ''' <summary>
    ''' Counts all payments, and those with a country code, account or SWIFT code. Only the total
    ''' and the country-code count are shown in the message box, and the method always returns True.
    ''' </summary>
    Public Function TreatSGLandkode(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim PayCount As Integer = 0
        Dim HasCountryCode As Integer = 0
        Dim HasAccount As Integer = 0
        Dim HasSWIFT As Integer = 0

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    PayCount = PayCount + 1
                    ' Length is read directly, so each of these three string properties must be
                    ' non-null for the count to run.
                    If oPayment.E_CountryCode.Length > 0 Then
                        HasCountryCode = HasCountryCode + 1
                    End If
                    If oPayment.E_Account.Length > 0 Then
                        HasAccount = HasAccount + 1
                    End If
                    If oPayment.BANK_SWIFTCode.Length > 0 Then
                        HasSWIFT = HasSWIFT + 1
                    End If
                Next
            Next
        Next
        MsgBox("Totalt antall betalinger " & PayCount.ToString() & vbCrLf & "Antall med landkode " & HasCountryCode.ToString())
        TreatSGLandkode = True

    End Function


    ''' <summary>
    ''' Requests an access token and returns only the token text. sErrorTextParams is filled with
    ''' the address and the form data, with password and client secret masked, so callers can report
    ''' a failed request without exposing secrets.
    ''' </summary>
    Private Function RalrarenAML_getToken(ByRef webClient As System.Net.WebClient, ByRef sErrorTextParams As String) As String
        Dim sAdr As String
        Dim sUserName, sPassword, sClientID, sClientSecret, sClientScope As String
        Dim bOK As Boolean = False

        ' All settings come from appSettings. The password and client secret are each wrapped with
        ' a fixed prefix and suffix before being passed to CheckAndDecrypt.
        sAdr = System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_ACCESSTOKENURL")

        sUserName = System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_USERNAME")
        sPassword = System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_PASSWORD")
        sPassword = vb_Utils.CheckAndDecrypt("j" & sPassword & "B", False)

        sClientID = System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_CLIENTID")
        sClientSecret = System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_CLIENTSECRET")
        sClientSecret = vb_Utils.CheckAndDecrypt("j" & sClientSecret & "B", False)

        sClientScope = System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_CLIENTSCOPE")

        ' The Using block disposes the WebClient passed in when the method returns, so the caller
        ' cannot reuse that instance afterwards.
        Using webClient
            With webClient
                .Headers.Clear()
                .Headers.Add("Content-Type", "application/x-www-form-urlencoded")
                .Encoding = Encoding.UTF8 'Necessary when using Norwegian characters

                ' sErrorTextParams is built up alongside sSendData, field by field. The two
                ' strings match except where secrets are masked as XXXXXX.
                sErrorTextParams = "Adresse: " & sAdr & vbCrLf & "Data: "

                Dim sReturnData As String
                Dim sSendData As String

                sSendData = "username=" & sUserName
                sErrorTextParams = sErrorTextParams & sSendData & "&password=XXXXXX"
                ' Only the password and client secret are URI-escaped. User name, client ID and
                ' scope are sent as stored in the configuration.
                sSendData = sSendData & "&password=" & System.Uri.EscapeDataString(sPassword)
                sSendData = sSendData & "&client_id=" & sClientID
                sErrorTextParams = sErrorTextParams & "&client_id=" & sClientID
                sSendData = sSendData & "&client_secret=" & System.Uri.EscapeDataString(sClientSecret)
                sErrorTextParams = sErrorTextParams & "&client_secret=XXXXXX"
                sSendData = sSendData & "&grant_type=password"
                sErrorTextParams = sErrorTextParams & "&grant_type=password"
                sSendData = sSendData & "&=code"
                sErrorTextParams = sErrorTextParams & "&=code"
                sSendData = sSendData & "&scope=" & sClientScope
                sErrorTextParams = sErrorTextParams & "&scope=" & sClientScope


                bOK = True
                ' UploadString posts the form and throws a WebException on an HTTP error status.
                ' sErrorTextParams is already complete at that point.
                sReturnData = .UploadString(sAdr, sSendData)
                bOK = False

                Dim sTmp As String
                sTmp = sReturnData
                ' The offset 15 skips the 12 characters of access_token plus the three characters
                ' of the quote, colon and quote that follow it. For
                ' {"access_token":"abc","token_type":"bearer"}, the text after the offset starts
                ' at abc, and cutting before the next quote-comma-quote leaves abc.
                sTmp = Mid$(sTmp, InStr(sTmp, "access_token") + 15)
                ' The token must be followed by another field in the response, because the cut
                ' relies on finding quote-comma-quote after the value.
                sTmp = Left$(sTmp, InStr(sTmp, """,""") - 1)
                sReturnData = sTmp

                Return sReturnData

            End With
        End Using
    End Function
    ''' <summary>
    ''' Clears existing headers and sets the bearer token for later JSON requests. The form content
    ''' type added first is overwritten, so the final Content-Type is application/json.
    ''' </summary>
    Private Sub RalrarenAML_prepareWebClient(ByRef webClient As System.Net.WebClient, ByVal sBearerToken As String)
        ' basic setup
        With webClient
            .Headers.Clear()
            .Headers.Add("Content-Type", "application/x-www-form-urlencoded")
            .Encoding = Encoding.UTF8 'Necessary when using Norwegian characters

            .Headers("Authorization") = "Bearer " & sBearerToken
            .Headers("Content-Type") = "application/json"
        End With


    End Sub

End Module
