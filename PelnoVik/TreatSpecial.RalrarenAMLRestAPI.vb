' Sends payments and invoices flagged for special reporting to a REST service as JSON, and falls
' back to a local text file when that fails. RunRalrarenAML_RestAPI fetches a token and opens one
' batch when it reaches the first flagged payment. It then posts each flagged payment with its
' flagged invoices, clears the flags of what was sent, and records the returned batch id on the
' BabelFiles. On any failure it clears those ids and calls RunRalrarenAML_WriteFile, which writes
' only the items still flagged. RunRalrarenAML_RestAPICommit later posts a batch id to commit that
' batch, and Ralraren_RemoveIllegalCharacters escapes text for both outputs.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices.Marshal
Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports valdeNia.BabelFile
Imports valdeNia.Batch
Imports valdeNia.Invoice
Imports valdeNia.Faktura
Imports valdeNia.Special
Imports valdeNia.DataAccess
Imports valdeNia.Data
Imports valdeNia.MATCH_Functions
Imports valdeNia.BabelFiles.MatchType
Imports System.Net.WebRequestMethods
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Net

Partial Module TreatSpecial

#Region "RALRAREN AML"
    ''' <summary>
    ''' Returns True on success and also when a failure was caught but the fallback file was
    ''' written. It returns False only if RunRalrarenAML_WriteFile returns False. The result is
    ''' assigned in Finally, so it applies to every path that does not end in an escaping exception.
    ''' </summary>
    Public Function RunRalrarenAML_RestAPI(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim sReturn As String = ""
        Dim sTmpReturn As String = ""
        Dim sBatchReturn As String = ""
        Dim sStringToSend As String = ""
        Dim bReturnValue As Boolean = True
        ' One WebClient serves the token request, the batch post and every payment post. The Using
        ' block below disposes it, and Finally disposes it again.
        Dim oWebClientPayment As System.Net.WebClient = New System.Net.WebClient()
        Dim sUrlPayment As String = ""
        Dim sUrlBatch As String = ""
        Dim sToken As String = ""
        ' lStartPart is True only while the token is fetched, and bBatchPart is True only during
        ' an UploadString call. The WebException handler uses them to tell which phase failed.
        Dim lStartPart As Boolean = False
        Dim bBatchPart As Boolean = False
        Dim sErrorString As String = ""
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim sDepartmentId As String = ""
        Dim iCounter As Integer
        ' Ensures the batch is opened at most once per call, across all BabelFiles, and only when
        ' at least one payment is flagged. With no flagged payments, only the token request is
        ' made.
        Dim bFirstWrite As Boolean = True
        Dim sTmp As String

        Try

            'Batch
            lStartPart = True
            sUrlPayment = "https://" & System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_URL") & "/ipm/amlservice/api/amlservice/SaveAmlBatch" 'xmlstaging
            sUrlBatch = "https://" & System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_URL") & "/ipm/amlservice/api/amlservice/SaveAmlPayment" 'xmlstaging
            ' Seeds the error context so a failure before any payment is reached still carries
            ' some text. It is replaced per payment further down.
            sErrorString = "Før pålogging"

            ' The token is fetched before any data is sent. A WebException here is reported
            ' through the lStartPart branch, using sReturn.
            sToken = RalrarenAML_getToken(oWebClientPayment, sReturn)

            lStartPart = False

            'Send the data
            Using oWebClient As System.Net.WebClient = oWebClientPayment
                For Each oBabelFile In oBabelFiles

                    'EDI_FilenameCONTRLMessage in BabelFile will hold the BatchID, and we'll pick it up from here
                    oBabelFile.EDI_FilenameCONTRLMessage = ""
                    ' sDepartmentId is not reset per BabelFile. A file without a profile in use
                    ' reuses the previous file's value, or stays empty and gets the default at the
                    ' DepartmentId field.
                    If oBabelFile.VB_ProfileInUse Then
                        If Not oBabelFile.VB_Profile Is Nothing Then
                            'Ralraren AS / Ralraren Norge
                            sDepartmentId = Ralraren_RemoveIllegalCharacters(oBabelFile.VB_Profile.CompanyName)
                            'Due to name-change from Ralraren Norge to Ralraren AS
                            If Strings.Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20220920" Then '24 hours after name-change
                                ' On one fixed calendar day a suffix is appended to the company
                                ' name, and the result is run through the escaping function a
                                ' second time.
                                sDepartmentId = sDepartmentId & "a's"
                                sDepartmentId = Ralraren_RemoveIllegalCharacters(sDepartmentId)
                            End If
                            ' On another fixed calendar day the profile name is ignored and a
                            ' fixed department name is used instead.
                            If Strings.Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20210706" Then '24 hours after name-change
                                sDepartmentId = "Ralraren Norge"
                            End If
                        End If
                    End If

                    For Each oBatch In oBabelFile.Batches

                        For Each oPayment In oBatch.Payments

                            ' Only flagged payments are sent, and within them only flagged
                            ' invoices become case entries.
                            If oPayment.ToSpecialReport Then

                                sErrorString = "" 'NEW  18.05.2022
                                ' The payment's standard error text replaces the previous context,
                                ' so a failed post reports the payment that was being sent.
                                sErrorString = bb_utils.CreateStandardErrorText(oPayment, Nothing)

                                If bFirstWrite Then
                                    bFirstWrite = False
                                    'Get the BatchID first time, and only once
                                    RalrarenAML_prepareWebClient(oWebClientPayment, sToken)

                                    ' sStringToSend is still empty here, so the request body is
                                    ' exactly a JSON string literal: "BABEL_" followed by Now as
                                    ' formatted by the current culture. The reply is kept verbatim
                                    ' in sBatchReturn.
                                    sStringToSend = sStringToSend & """BABEL_" & Now & """" 'Just a datetimestamp for the batchname
                                    bBatchPart = True
                                    sBatchReturn = oWebClientPayment.UploadString(sUrlPayment, "POST", sStringToSend)
                                    bBatchPart = False
                                End If

                                'Initialize the RequestHeader
                                RalrarenAML_prepareWebClient(oWebClientPayment, sToken)

                                'Build the Payment-stringstring 
                                sStringToSend = "{"

                                ' The batch reply is inserted without quotes, so the service's
                                ' response body must itself be a valid JSON value for this object
                                ' to parse.
                                sStringToSend = sStringToSend & """AmlPaymentBatchId"":" & sBatchReturn & ","
                                If Not EmptyString(sDepartmentId) Then
                                    sStringToSend = sStringToSend & """DepartmentId"":""" & sDepartmentId & ""","
                                Else
                                    ' Used when no profile supplied a non-empty company name.
                                    sStringToSend = sStringToSend & """DepartmentId"":" & """Ralraren AS" & ""","
                                End If
                                sStringToSend = sStringToSend & """PayerBankAccountNumber"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Account)) & ""","
                                sStringToSend = sStringToSend & """PayerName"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Name)) & ""","
                                sStringToSend = sStringToSend & """PayerAddress1"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Adr1)) & ""","
                                sStringToSend = sStringToSend & """PayerAddress2"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Adr2)) & ""","
                                sStringToSend = sStringToSend & """PayerAddress3"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Adr3)) & ""","
                                sStringToSend = sStringToSend & """PayerZipCode"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Zip)) & ""","
                                sStringToSend = sStringToSend & """PayerPostPlace"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_City)) & ""","
                                sStringToSend = sStringToSend & """PayerCountryCode"":""" & oPayment.E_CountryCode & ""","
                                sStringToSend = sStringToSend & """PaymentTransactionCode"":""" & Trim$(oPayment.PayCode) & ""","
                                sStringToSend = sStringToSend & """PaymentType"":""" & Trim$(oPayment.PayType) & ""","
                                sStringToSend = sStringToSend & """BankName"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.BANK_Name)) & ""","
                                sStringToSend = sStringToSend & """BankAddress1"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.BANK_Adr1)) & ""","
                                sStringToSend = sStringToSend & """BankAddress2"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.BANK_Adr2)) & ""","
                                sStringToSend = sStringToSend & """BankAddress3"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.BANK_Adr3)) & ""","
                                sStringToSend = sStringToSend & """BankCountryCode"":""" & oPayment.BANK_CountryCode & ""","
                                sStringToSend = sStringToSend & """BankAccountReference"":""" & Ralraren_RemoveIllegalCharacters(oBatch.REF_Bank) & ""","

                                sStringToSend = sStringToSend & """PaymentCaseInfos"":["

                                ' Counts the invoices included, so that only the second and later
                                ' objects get a leading comma. If no invoice is flagged, the array
                                ' is sent as [].
                                iCounter = 0
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.ToSpecialReport Then

                                        iCounter = iCounter + 1
                                        If iCounter > 1 Then
                                            sStringToSend = sStringToSend & ",{"
                                        Else
                                            sStringToSend = sStringToSend & "{"
                                        End If

                                        sStringToSend = sStringToSend & """Kid"":""" & Trim$(oInvoice.Unique_Id) & ""","
                                        ' For these two Special values the case number comes from
                                        ' MATCH_ID, rewritten below. All other values use
                                        ' InvoiceNo.
                                        If oBabelFile.Special = "GARNOTO_K90" Or oBabelFile.Special = "GARNOTO_K90NY" Then
                                            sTmp = oInvoice.MATCH_ID
                                            If Not EmptyString(sTmp) Then
                                                ' Requiring more than 8 characters keeps the
                                                ' Substring offsets (Length - 4 and Length - 5) from
                                                ' going negative.
                                                If sTmp.Length > 8 Then
                                                    If Not sTmp.Contains("-") Then
                                                        ' No hyphen: if the fourth character from the end is
                                                        ' "2", the last four characters become "/" plus the
                                                        ' last two. Example: "ABCDEFGH2X45" gives
                                                        ' "ABCDEFGH/45"; the character between the "2" and
                                                        ' the last two is dropped.
                                                        If sTmp.Substring(sTmp.Length - 4, 1) = "2" Then
                                                            sTmp = sTmp.Substring(0, sTmp.Length - 4) & "/" & sTmp.Substring(sTmp.Length - 2)
                                                        End If
                                                    Else
                                                        ' With a hyphen: if the fifth and fourth characters
                                                        ' from the end are "-2", the last five characters
                                                        ' become "/" plus the last two. Example:
                                                        ' "ABCDEFG-2X45" gives "ABCDEFG/45".
                                                        If sTmp.Substring(sTmp.Length - 5, 2) = "-2" Then
                                                            sTmp = sTmp.Substring(0, sTmp.Length - 5) & "/" & sTmp.Substring(sTmp.Length - 2)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            sStringToSend = sStringToSend & """CaseNumber"":""" & Ralraren_RemoveIllegalCharacters(Trim$(sTmp)) & ""","
                                        Else
                                            sStringToSend = sStringToSend & """CaseNumber"":""" & Ralraren_RemoveIllegalCharacters(Trim$(oInvoice.InvoiceNo)) & ""","
                                        End If
                                        ' Amount is an unquoted JSON number. The format gives at
                                        ' least one integer digit, exactly two decimals and no
                                        ' grouping, and the comma a culture may use as decimal
                                        ' separator becomes a dot. Example: 1234.5 formats to
                                        ' "1234,50" and is sent as 1234.50.
                                        sStringToSend = sStringToSend & """Amount"":" & Replace(Strings.Format(oInvoice.MON_InvoiceAmount, "####0.00"), ",", ".") & ","
                                        sTmp = oPayment.DATE_Payment
                                        ' DATE_Payment is read as yyyyMMdd and gets a fixed time
                                        ' and a +02:00 offset. Example: "YYYYMMDD" becomes
                                        ' "YYYY-MM-DDT01:01:01.0000001+02:00". A shorter value
                                        ' gives a malformed date rather than an error, because
                                        ' Left and Mid tolerate short strings.
                                        sTmp = Left(sTmp, 4) & "-" & Mid(sTmp, 5, 2) & "-" & Mid(sTmp, 7, 2) & "T01:01:01.0000001+02:00"
                                        sStringToSend = sStringToSend & """VoucherDate"":""" & sTmp & ""","
                                        sTmp = oPayment.DATE_Value
                                        sTmp = Left(sTmp, 4) & "-" & Mid(sTmp, 5, 2) & "-" & Mid(sTmp, 7, 2) & "T01:01:01.0000001+02:00"
                                        sStringToSend = sStringToSend & """PaymentDate"":""" & sTmp & ""","

                                        sStringToSend = sStringToSend & """UniqueId"":""" & Trim$(oPayment.Unique_PaymentID.ToString) & ""","
                                        ' The target system name depends on the invoice's match
                                        ' state and the file's Special. Matched RALRAREN_NORGE
                                        ' gives "Visma Ralraren Norge" and unmatched gives
                                        ' "Predator Ralraren Norge". K90 files give "K90" either
                                        ' way, and any other Special gives "Unknown". This is the
                                        ' last field, so it has no trailing comma.
                                        If oInvoice.MATCH_MatchType = MatchType.Matched Then
                                            If oBabelFile.Special = "OBTAFEN_PORTEFOLJE" Then
                                                sStringToSend = sStringToSend & """SentToSystemName"":""Visma Ralraren Collect"""
                                            ElseIf oBabelFile.Special = "RALRAREN_NORGE" Then
                                                sStringToSend = sStringToSend & """SentToSystemName"":""Visma Ralraren Norge"""
                                            ElseIf oBabelFile.Special = "GARNOTO_K90" Or oBabelFile.Special = "GARNOTO_K90NY" Then
                                                sStringToSend = sStringToSend & """SentToSystemName"":""K90"""
                                            Else
                                                sStringToSend = sStringToSend & """SentToSystemName"":""Unknown"""
                                            End If
                                        Else
                                            If oBabelFile.Special = "OBTAFEN_PORTEFOLJE" Then
                                                sStringToSend = sStringToSend & """SentToSystemName"":""Predator Ralraren Collect"""
                                            ElseIf oBabelFile.Special = "RALRAREN_NORGE" Then
                                                sStringToSend = sStringToSend & """SentToSystemName"":""Predator Ralraren Norge"""
                                            ElseIf oBabelFile.Special = "GARNOTO_K90" Or oBabelFile.Special = "GARNOTO_K90NY" Then
                                                sStringToSend = sStringToSend & """SentToSystemName"":""K90"""
                                            Else
                                                sStringToSend = sStringToSend & """SentToSystemName"":""Unknown"""
                                            End If
                                        End If

                                        sStringToSend = sStringToSend & "}"

                                    End If
                                Next oInvoice

                                sStringToSend = sStringToSend & "]"
                                sStringToSend = sStringToSend & "}"

                                bBatchPart = True

                                ' Each payment is its own POST, linked to the batch only through
                                ' AmlPaymentBatchId.
                                sTmpReturn = oWebClientPayment.UploadString(sUrlBatch, "POST", sStringToSend)
                                bBatchPart = False

                                ' Invoice and payment flags are cleared once the payment has
                                ' been sent, so the fallback file written after a
                                ' failure only holds the items that are still flagged.
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.ToSpecialReport = False
                                Next oInvoice

                                'Don't send more than one payment
                                oPayment.ToSpecialReport = False

                            End If

                        Next oPayment

                    Next oBatch
                    ' Both branches store the same value. Because the batch is opened once, every
                    ' file shares one id, and files handled before the first flagged payment get
                    ' an empty string.
                    If Not RunTime() And (oBabelFile.Special = "GARNOTO_K90" Or oBabelFile.Special = "GARNOTO_K90NY") Then
                        oBabelFile.EDI_FilenameCONTRLMessage = sBatchReturn
                    Else
                        oBabelFile.EDI_FilenameCONTRLMessage = sBatchReturn
                    End If
                Next oBabelFile
            End Using

        Catch ex As System.Net.WebException
            bReturnValue = False
            ' An empty batch reply means the failure came before or during the batch-open call, so
            ' that endpoint is the one reported.
            If EmptyString(sBatchReturn) Then
                sTmp = "Adresse: " & sUrlPayment
            Else
                sTmp = "Adresse: " & sUrlBatch
            End If

            ' Three cases: the failure came during the token fetch, during a post, or anywhere
            ' else, such as while preparing the client.
            If lStartPart Then
                If Not ex.InnerException Is Nothing Then
                    If Not ex.InnerException.Message Is Nothing Then
                        ' Built from LRS text 15042 with sReturn, followed by the exception
                        ' message, the inner message when present, and the stack trace.
                        sErrorString = LRS(15042, sReturn, Nothing, Nothing) & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message & vbCrLf & vbCrLf & "StackTrace: " & ex.StackTrace
                    Else
                        sErrorString = LRS(15042, sReturn, Nothing, Nothing) & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "StackTrace: " & ex.StackTrace
                    End If

                Else
                    sErrorString = LRS(15042, sReturn, Nothing, Nothing) & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "StackTrace: " & ex.StackTrace
                End If
            ElseIf bBatchPart Then
                If Not ex.InnerException Is Nothing Then
                    If Not ex.InnerException.Message Is Nothing Then
                        ' Post failures also include the payload that was being sent, the address
                        ' chosen above, and the payment's error text.
                        sErrorString = LRS(15044, Nothing, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(15043, sStringToSend, Nothing, Nothing) & vbCrLf & sTmp & vbCrLf & vbCrLf & sErrorString & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.InnerException.Message & vbCrLf & "StackTrace: " & ex.StackTrace
                    Else
                        sErrorString = LRS(15044, Nothing, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(15043, sStringToSend, Nothing, Nothing) & vbCrLf & sTmp & vbCrLf & vbCrLf & sErrorString & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "StackTrace: " & ex.StackTrace
                    End If
                Else
                    sErrorString = LRS(15044, Nothing, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(15043, sStringToSend, Nothing, Nothing) & vbCrLf & sTmp & vbCrLf & vbCrLf & sErrorString & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "StackTrace: " & ex.StackTrace
                End If
            Else
                ' Neither flag is set, so the message has no address line, only the last payload
                ' and the payment context.
                sErrorString = LRS(15043, sStringToSend, Nothing, Nothing) & vbCrLf & vbCrLf & sErrorString & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "StackTrace: " & ex.StackTrace
            End If
        Catch ex As System.Exception
            bReturnValue = False
            ' Any non-web exception keeps its own message first, followed by the last payment
            ' context.
            sErrorString = ex.Message & vbCrLf & vbCrLf & sErrorString & vbCrLf & vbCrLf & "StackTrace: " & ex.StackTrace
        Finally

            'dispose the oWebClientPayment 
            If Not oWebClientPayment Is Nothing Then
                ' Also runs when the token fetch failed before the Using block was entered.
                oWebClientPayment.Dispose()
                oWebClientPayment = Nothing
            End If

            If Not bReturnValue Then
                'Clear all EDI_Filename_CONTRLMessage
                For Each oBabelFile In oBabelFiles
                    ' Clears the batch ids so no BabelFile keeps an id from a send that did not
                    ' complete.
                    oBabelFile.EDI_FilenameCONTRLMessage = ""
                Next oBabelFile
                'Changed 03.09.2019
                If RunRalrarenAML_WriteFile(oBabelFiles) Then
                    MsgBox("Overføring av data fra PelnoVik til AML-tjeneste på servicebuss har feilet." & vbCrLf & "AML-data har blitt skrevet til en fil. Dataoverføring til Predator blir ikke påvirket av denne feilen." & vbCrLf & "Kontakt IT-drift!." & vbCrLf & vbCrLf & "Dersom det ligger feilkoder eller annen feilinformasjon lenger ned i meldingen så skal denne informasjonen gis til IT-drift." & vbCrLf & vbCrLf & sErrorString, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "KONTAKT IT!")
                    ' The run counts as successful once the data is safe in the file, and the user
                    ' is shown the collected error text.
                    bReturnValue = True
                Else
                    bReturnValue = False
                End If
            End If

            RunRalrarenAML_RestAPI = bReturnValue

        End Try

    End Function

    ''' <summary>
    ''' Commits the batch opened by RunRalrarenAML_RestAPI. This function always returns True; a
    ''' failure is only shown to the user in a message box.
    ''' </summary>
    Public Function RunRalrarenAML_RestAPICommit(ByVal sBatchID As String) As Boolean
        Dim sToken As String = ""
        Dim sUrl As String = ""
        Dim sStringToSend As String = ""
        ' Each commit uses its own WebClient and a fresh token.
        Dim oWebClientCommit As System.Net.WebClient = New System.Net.WebClient()
        Dim sResponseFromServer As String
        Dim bReturnValue As Boolean = True
        Dim sErrorString As String
        Try
            sUrl = "https://" & System.Configuration.ConfigurationSettings.AppSettings("RALRAREN_RESTAPI_URL") & "/ipm/amlservice/api/amlservice/CommitAmlBatch" 'xmlstaging
            Using WebClient As System.Net.WebClient = oWebClientCommit
                ' The token call gets an empty string as its second argument, so no login reply
                ' text is kept here.
                sToken = RalrarenAML_getToken(oWebClientCommit, "")
                RalrarenAML_prepareWebClient(oWebClientCommit, sToken)

                'Seems like the StringToSend should be "%27" & sBatchID & "%27"  Ralraren's tests says NOT
                sStringToSend = sBatchID
                ' The batch id is posted exactly as passed, even when empty. The response is not
                ' examined, so only an exception, such as a WebException for an error status,
                ' counts as failure.
                sResponseFromServer = oWebClientCommit.UploadString(sUrl, "POST", sStringToSend)
            End Using
        Catch ex As Exception
            ' Guards the message text before it is added to the dialog.
            If Not ex.Message Is Nothing Then
                sErrorString = ex.Message
            Else
                sErrorString = ""
            End If
            ' The dialog shows the URL, the posted body, the error and the stack trace, then the
            ' exception is swallowed.
            MsgBox("Overføring av data fra PelnoVik til AML-tjeneste på servicebuss har feilet." & vbCrLf & "Alle AML-data har blitt vellykket overført men commit kallet er ikke blitt kjørt." & vbCrLf & "Dataoverføring til Predator blir ikke påvirket av denne feilen." & vbCrLf & "Kontakt IT-drift!." & vbCrLf & vbCrLf & "Dersom det ligger feilkoder eller annen feilinformasjon lenger ned i meldingen så skal denne informasjonen gis til IT-drift." & vbCrLf & vbCrLf & "CommitBatchUrl: " & sUrl & vbCrLf & "UploadString: " & sStringToSend & vbCrLf & "Error: " & sErrorString & vbCrLf & "StackTrace: " & ex.StackTrace, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "KONTAKT IT!")
        Finally
            If Not oWebClientCommit Is Nothing Then
                oWebClientCommit.Dispose()
                oWebClientCommit = Nothing
            End If
        End Try

        RunRalrarenAML_RestAPICommit = bReturnValue

    End Function

    ''' <summary>
    ''' Escapes rather than removes. Backspace, tab, newline, form feed, carriage return, double
    ''' quote and backslash become their JSON escape sequences, and every other character is copied
    ''' unchanged. Example: A"B\C becomes A\"B\\C.
    ''' </summary>
    Private Function Ralraren_RemoveIllegalCharacters(sString As String) As String
        Dim sReturnString As String = ""
        Dim sChar As String = ""

        sReturnString = ""

        ' When EmptyString reports the input as empty, the result is an empty string.
        If Not EmptyString(sString) Then
            Dim lCharCode As Long
            Dim lLength As Long
            Dim i As Long
            Dim bAddCharacter As Boolean

            lLength = Len(sString)
            For i = 1 To lLength
                bAddCharacter = False
                sChar = Mid(sString, i, 1)
                ' Only the seven codes below are rewritten. Other control characters, such as
                ' codes 0 to 7 or 11, pass through unescaped.
                lCharCode = Asc(sChar)
                Select Case lCharCode
                    Case 8 ' Backspace
                        sReturnString = sReturnString & "\b"
                    Case 9 ' Tab
                        sReturnString = sReturnString & "\t"
                    Case 10 ' Newline
                        sReturnString = sReturnString & "\n"
                    Case 12 ' Formfeed
                        sReturnString = sReturnString & "\f"
                    Case 13 ' Carriage return
                        sReturnString = sReturnString & "\r"
                    Case 34 ' Double Quotes
                        ' The VB literal "\""" yields the two characters backslash and quote.
                        sReturnString = sReturnString & "\"""
                    Case 92 ' Backslash
                        sReturnString = sReturnString & "\\"
                    Case Else
                        sReturnString = sReturnString & sChar
                End Select
            Next i
        Else
            sReturnString = ""
        End If
        Ralraren_RemoveIllegalCharacters = sReturnString
    End Function

    ''' <summary>
    ''' Writes the items that are still flagged to a single text file. Each flagged payment becomes
    ''' one row, followed by one row per flagged invoice. Flags are cleared as rows are written, so
    ''' a second call writes nothing further.
    ''' </summary>
    Public Function RunRalrarenAML_WriteFile(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim sReturn As String = ""
        Dim sTmpReturn As String = ""
        Dim sBatchReturn As String = ""
        Dim sStringToSend As String = ""
        Dim bReturnValue As Boolean = True
        Dim sTmp As String = ""
        Dim sErrorString As String = ""
        ' The output file is written through the Scripting FileSystemObject COM library.
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim sDepartmentId As String = ""
        Dim sFileName As String = ""
        ' The file is opened only once per call, on the first BabelFile.
        Dim bDidWriteFirstLine As Boolean = False
        Dim iCounter As Integer
        Dim bFirstWrite As Boolean = True

        Try

            'Column 1 PAYMENT
            'Column 2 DepartmentId
            'Column 3 Payer Bank Account
            'Column 4 Payer name
            'Column 5 Adr1
            'Column 6 Adr2
            'Column 7 Adr3
            'Column 8 Zip
            'Column 9 City
            'Column 10 Country
            'Column 11 PaymentTransationCode
            'Column 12 PaymentType
            'Column 13 BankName
            'Column 14 BankAdr1
            'Column 15 BankAdr2
            'Column 16 BankAdr3
            'Column 17 BankCountryCode
            'Column 18 BankAccountReference

            For Each oBabelFile In oBabelFiles
                ' sDepartmentId and sFileName are carried over to later BabelFiles that have no
                ' profile in use. Unlike the REST path, the company name is trimmed before
                ' escaping.
                If oBabelFile.VB_ProfileInUse Then
                    If Not oBabelFile.VB_Profile Is Nothing Then
                        'Ralraren AS / Ralraren Norge
                        sDepartmentId = Ralraren_RemoveIllegalCharacters(oBabelFile.VB_Profile.CompanyName.Trim)
                        sFileName = oBabelFile.VB_Profile.Custom2Value.Trim
                    End If
                End If

                ' The file name comes from the first BabelFile only. Later files may overwrite
                ' sFileName, but the file is already open by then.
                If Not bDidWriteFirstLine Then
                    'Start of first payment in BabelFile
                    If EmptyString(sFileName) Then
                        ' The Catch below wraps this exception in a PaymentException, so the
                        ' caller sees it.
                        Throw New Exception("Det er ikke angitt et filnavn for å skrive data til AML-rutine." & vbCrLf & vbCrLf & "PelnoVik avbrytes.")
                    End If

                    sFileName = vb_utils.ReplaceDateTimeStamp(sFileName, False)

                    ' ForWriting with create set to True makes a new file or overwrites an
                    ' existing one, and TristateFalse writes ASCII text.
                    oFile = oFs.OpenTextFile(sFileName, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)

                    bDidWriteFirstLine = True

                End If

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        If oPayment.ToSpecialReport Then

                            sErrorString = "" 'NEW  18.05.2022
                            sErrorString = bb_utils.CreateStandardErrorText(oPayment, Nothing)

                            sStringToSend = ""
                            ' Each value is quoted and followed by a comma, so a payment row ends
                            ' with a trailing comma. The row is written even when none of the
                            ' payment's invoices are flagged.
                            sStringToSend = sStringToSend & """PAYMENT"","
                            If Not EmptyString(sDepartmentId) Then
                                sStringToSend = sStringToSend & """" & sDepartmentId & ""","
                            Else
                                ' This default differs from the one used in the JSON path.
                                sStringToSend = sStringToSend & """RalrarenNorge"","
                            End If
                            sStringToSend = sStringToSend & """" & Trim$(oPayment.E_Account) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Name)) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Adr1)) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Adr2)) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Adr3)) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_Zip)) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.E_City)) & ""","
                            sStringToSend = sStringToSend & """" & oPayment.E_CountryCode & ""","
                            sStringToSend = sStringToSend & """" & Trim$(oPayment.PayCode) & ""","
                            sStringToSend = sStringToSend & """" & Trim$(oPayment.PayType) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.BANK_Name)) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.BANK_Adr1)) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.BANK_Adr2)) & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(Trim$(oPayment.BANK_Adr3)) & ""","
                            sStringToSend = sStringToSend & """" & oPayment.BANK_CountryCode & ""","
                            sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(oBatch.REF_Bank) & ""","

                            oFile.WriteLine(sStringToSend)

                            iCounter = 0
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.ToSpecialReport Then

                                    sStringToSend = ""
                                    ' Invoice row: marker, Unique_Id, case number, amount, voucher
                                    ' date, payment date, payment UniqueId, and target system,
                                    ' with no comma after the last value.
                                    sStringToSend = sStringToSend & """PaymentCaseInfos"","
                                    sStringToSend = sStringToSend & """" & Trim$(oInvoice.Unique_Id) & ""","
                                    ' Same MATCH_ID rewrite as in RunRalrarenAML_RestAPI.
                                    If oBabelFile.Special = "GARNOTO_K90" Or oBabelFile.Special = "GARNOTO_K90NY" Then
                                        sTmp = oInvoice.MATCH_ID
                                        If Not EmptyString(sTmp) Then
                                            If sTmp.Length > 8 Then
                                                If Not sTmp.Contains("-") Then
                                                    If sTmp.Substring(sTmp.Length - 4, 1) = "2" Then
                                                        sTmp = sTmp.Substring(0, sTmp.Length - 4) & "/" & sTmp.Substring(sTmp.Length - 2)
                                                    End If
                                                Else
                                                    If sTmp.Substring(sTmp.Length - 5, 2) = "-2" Then
                                                        sTmp = sTmp.Substring(0, sTmp.Length - 5) & "/" & sTmp.Substring(sTmp.Length - 2)
                                                    End If
                                                End If
                                            End If
                                        End If
                                        sStringToSend = sStringToSend & """" & Ralraren_RemoveIllegalCharacters(sTmp) & ""","
                                    Else
                                        sStringToSend = sStringToSend & """" & Trim$(oInvoice.InvoiceNo) & ""","
                                    End If
                                    ' Unlike the JSON body, the amount is written as a quoted
                                    ' string.
                                    sStringToSend = sStringToSend & """" & Replace(Strings.Format(oInvoice.MON_InvoiceAmount, "####0.00"), ",", ".") & ""","
                                    sTmp = oPayment.DATE_Payment
                                    sTmp = Left(sTmp, 4) & "-" & Mid(sTmp, 5, 2) & "-" & Mid(sTmp, 7, 2) & "T01:01:01.0000001+02:00"
                                    sStringToSend = sStringToSend & """" & sTmp & ""","
                                    sTmp = oPayment.DATE_Value
                                    sTmp = Left(sTmp, 4) & "-" & Mid(sTmp, 5, 2) & "-" & Mid(sTmp, 7, 2) & "T01:01:01.0000001+02:00"
                                    sStringToSend = sStringToSend & """" & sTmp & ""","
                                    sStringToSend = sStringToSend & """" & Trim$(oPayment.Unique_PaymentID.ToString) & ""","
                                    If oInvoice.MATCH_MatchType = MatchType.Matched Then
                                        If oBabelFile.Special = "OBTAFEN_PORTEFOLJE" Then
                                            sStringToSend = sStringToSend & """Visma Ralraren Collect"""
                                        ElseIf oBabelFile.Special = "RALRAREN_NORGE" Then
                                            sStringToSend = sStringToSend & """Visma Ralraren Norge"""
                                        ElseIf oBabelFile.Special = "GARNOTO_K90" Or oBabelFile.Special = "GARNOTO_K90NY" Then
                                            sStringToSend = sStringToSend & """K90"""
                                        Else
                                            sStringToSend = sStringToSend & """Unknown"""
                                        End If
                                    Else
                                        If oBabelFile.Special = "OBTAFEN_PORTEFOLJE" Then
                                            sStringToSend = sStringToSend & """Predator Ralraren Collect"""
                                        ElseIf oBabelFile.Special = "RALRAREN_NORGE" Then
                                            sStringToSend = sStringToSend & """Predator Ralraren Norge"""
                                        ElseIf oBabelFile.Special = "GARNOTO_K90" Or oBabelFile.Special = "GARNOTO_K90NY" Then
                                            sStringToSend = sStringToSend & """K90"""
                                        Else
                                            sStringToSend = sStringToSend & """Unknown"""
                                        End If
                                    End If

                                    oFile.WriteLine(sStringToSend)

                                    ' Rows already written stay in the file and keep their flags
                                    ' cleared if a later row fails.
                                    oInvoice.ToSpecialReport = False
                                End If
                            Next oInvoice


                            'Don't send more than one payment
                            oPayment.ToSpecialReport = False

                        End If

                    Next oPayment

                Next oBatch

            Next oBabelFile

        Catch ex As System.Exception
            bReturnValue = False
            ' oPayment is the last payment visited, or Nothing if the failure came before the loop
            ' reached one. Because the exception is rethrown, the False set just above never
            ' reaches the caller.
            Throw New valdeNia.Payment.PaymentException("Function: RunRalrarenAML_WriteFile" & vbCrLf & ex.Message, ex, oPayment, "", "")

        Finally

            ' Closing in Finally ensures rows written before a failure are kept in the file.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

            RunRalrarenAML_WriteFile = bReturnValue

        End Try

    End Function

#End Region 'RALRAREN AML


End Module
