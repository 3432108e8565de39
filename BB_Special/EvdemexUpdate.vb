' Settles bank payments against an order service reached over HTTP with an OAuth2 bearer token. A
' caller fills the orders and payables arrays, sets the login, base address and optional logger,
' calls RunRequestToken to get a token and build the shared HttpClient, and then calls
' DoTheUpdate. DoTheUpdate looks each payment up by its PelnoVik id. When at least one payment is
' still unknown, it clears late-payment charges and places at most one new order for the payables
' marked NY_ORDRE, writing the new id back into both arrays. It then fetches each order column and
' reconciles it through one of two PUT endpoints chosen by the order's state, while fee-code
' totals collect in the articles array and card fees in CardFee. Every failure comes out as an
' exception whose text names the step.
Imports System.Collections.ObjectModel
Imports System.Net.Http
Imports Orders.Contracts
Imports Thinktecture.IdentityModel.Client

''' <summary>
''' Reconciles bank payments with the order service over HTTP. Order rows are columns of aMyOrders,
''' indexed along dimension 1. Row 0 holds the order id or NY_ORDRE, row 2 the amount in hundredths,
''' row 3 the date as yyyyMMdd, row 4 the PelnoVik id, rows 6-9 fee, rounding, deviation and
''' reimbursement in hundredths, row 10 the ORDERPAYABLE marker, row 12 the customer id and row 13
''' the update flag.
''' </summary>
Public Class EvdemexUpdate

    ''' <summary>
    ''' Filled by the caller through PassOrders and changed in place: PaymentAlreadyPaid and
    ''' CreateNewOrder overwrite row 0, and PaymentAlreadyPaid overwrites row 13. UpdateOrderAsPaid
    ''' also reads row 1 as payee name, row 5 as payee bank account and row 11 as payee address. The
    ''' amount rows go through CDbl and row 12 through CLng, so those cells must hold numbers.
    ''' </summary>
    Private aMyOrders(,) As String
    ''' <summary>
    ''' Payable columns, also indexed along dimension 1: row 0 holds an order id or NY_ORDRE, row 1
    ''' the payable id, and row 3 a code that RemoveLatePaymentOnPayables compares with NO_CHARGES.
    ''' CreateNewOrder gathers the row 1 ids of the NY_ORDRE columns and afterwards replaces those
    ''' markers with the new order id.
    ''' </summary>
    Private aMyPayables(,) As String
    ''' <summary>
    ''' Declared without a type, so the field is an Object. It is read from the Patent_Server app
    ''' setting when the instance is built, and the endpoint fields below are formed by joining it
    ''' with fixed paths.
    ''' </summary>
    Private sLoginAddress = System.Configuration.ConfigurationSettings.AppSettings.Item("Patent_Server")
    Private sLoginUser As String = ""
    Private sLoginPassWord As String = ""
    ''' <summary>
    ''' Field initialisers run in declaration order, so these endpoints are built from the
    ''' configured server address, and the LoginAddress setter rebuilds them when the address
    ''' changes. Of these, RequestToken uses TokenEndpoint as the target of the password grant.
    ''' </summary>
    Private AuthorizeEndpoint = sLoginAddress + "/connect/authorize"
    Private LogoutEndpoint = sLoginAddress + "/connect/endsession"
    Private TokenEndpoint = sLoginAddress + "/connect/token"
    Private UserInfoEndpoint = sLoginAddress + "/connect/userinfo"
    Private IdentityTokenValidationEndpoint = sLoginAddress + "/connect/identitytokenvalidation"
    Private TokenRevocationEndpoint = sLoginAddress + "/connect/revocation"
    Private sFixedErrorText As String
    ''' <summary>
    ''' Cleared at the start of DoTheUpdate and set to the new order's RefNr by CreateNewOrder, so
    ''' after a run it is empty unless an order was placed.
    ''' </summary>
    Private sOrderRef As String
    ''' <summary>
    ''' Built by RequestToken with the base address and the bearer token. Every relative path such
    ''' as orders/Orders is resolved against ClientBaseAddress, and all the endpoint methods send
    ''' through this client, so none of them can run until a token has been requested.
    ''' </summary>
    Private oClient As HttpClient
    ''' <summary>
    ''' Set by RunRequestToken. DoTheUpdate and Update_Comments check its status code, and
    ''' DoTheUpdate passes its access token on to each step.
    ''' </summary>
    Private Token As TokenResponse
    ''' <summary>
    ''' Each column holds a fee code in row 0 and the summed amount for that code in row 1.
    ''' UpdateOrderAsPaid adds to the column of a known code and appends a column for a new one.
    ''' Only the PassArticles setter replaces it, so totals carry across orders and runs until a
    ''' caller assigns it.
    ''' </summary>
    Private aArticles(,) As Object
    ''' <summary>
    ''' Grows by each state-5 order's PaymentFee times 100 in UpdateOrderAsPaid. That method's local
    ''' variable of the same name is a separate value, so the method reaches this field as
    ''' Me.nCardFee.
    ''' </summary>
    Private nCardFee As Double = 0
    Private oBabelLog As vbLog.vbLogging
    Private bLog As Boolean = False
    Private bShowMessage As Boolean = False
    ''' <summary>
    ''' Most order-service calls set this True before the request and False after a success.
    ''' DoTheUpdate's error handler writes its detailed log entry only while it is True.
    ''' </summary>
    Private bErrorAskingEndPoint As Boolean = False
    Private sEndPoint As String = ""
    Private sClientBaseAddress As String

    ''' <summary>
    ''' Must run before DoTheUpdate or Update_Comments. It stores the token, and RequestToken also
    ''' replaces the shared HttpClient and disposes the previous one, so calling it again gives a
    ''' fresh token and a fresh client.
    ''' </summary>
    Public Sub RunRequestToken()

        Token = RequestToken()

    End Sub
    ''' <summary>
    ''' UpdateOrderAsPaid adds to this total in hundredths: each order found in state 5 whose paid
    ''' total matches the payment adds its PaymentFee times 100. Example: fees of 12.50 and 7.50 on
    ''' two such orders add 2000.
    ''' </summary>
    Public Property CardFee() As Double
        Get
            Return nCardFee
        End Get
        Set(value As Double)
            nCardFee = value
        End Set
    End Property
    Public Property FixedErrorText() As String
        Get
            Return sFixedErrorText
        End Get
        Set(ByVal Value As String)
            sFixedErrorText = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the address rebuilds every endpoint path from it. RequestToken reads TokenEndpoint
    ''' when it runs, so the address must be set before RunRequestToken for the change to take
    ''' effect.
    ''' </summary>
    Public Property LoginAddress() As String
        Get
            Return sLoginAddress
        End Get
        Set(ByVal Value As String)
            sLoginAddress = Value
            AuthorizeEndpoint = sLoginAddress + "/connect/authorize"
            LogoutEndpoint = sLoginAddress + "/connect/endsession"
            TokenEndpoint = sLoginAddress + "/connect/token"
            UserInfoEndpoint = sLoginAddress + "/connect/userinfo"
            IdentityTokenValidationEndpoint = sLoginAddress + "/connect/identitytokenvalidation"
            TokenRevocationEndpoint = sLoginAddress + "/connect/revocation"
        End Set
    End Property
    ''' <summary>
    ''' Base address for the shared HttpClient. RequestToken passes it to the Uri constructor, which
    ''' requires an absolute address, so this must be set before RunRequestToken. Paths such as
    ''' orders/orders/{id} are resolved against it.
    ''' </summary>
    Public Property ClientBaseAddress() As String
        Get
            Return sClientBaseAddress
        End Get
        Set(ByVal Value As String)
            sClientBaseAddress = Value
        End Set
    End Property
    ''' <summary>
    ''' RequestToken refuses to ask for a token when this value or LoginPassWord is empty.
    ''' </summary>
    Public Property LoginUser() As String
        Get
            Return sLoginUser
        End Get
        Set(ByVal Value As String)
            sLoginUser = Value
        End Set
    End Property
    Public Property LoginPassWord() As String
        Get
            Return sLoginPassWord
        End Get
        Set(ByVal Value As String)
            sLoginPassWord = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter keeps the caller's array itself, so the row 0 and row 13 changes made during
    ''' DoTheUpdate show up in the array the caller passed in.
    ''' </summary>
    Public Property PassOrders() As String(,)
        Get
            Return aMyOrders
        End Get
        Set(value As String(,))
            aMyOrders = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning a logger turns logging on, and nothing turns it off again. Logging also decides
    ''' which error text RequestToken rethrows.
    ''' </summary>
    Public WriteOnly Property BabelLog() As vbLog.vbLogging
        Set(ByVal Value As vbLog.vbLogging)
            oBabelLog = Value
            bLog = True
        End Set
    End Property
    ''' <summary>
    ''' When True, many steps pop up a blocking message box, including the login name and password
    ''' before the token request.
    ''' </summary>
    Public WriteOnly Property ShowMessage() As Boolean
        Set(ByVal Value As Boolean)
            bShowMessage = Value
        End Set
    End Property
    ''' <summary>
    ''' As with PassOrders, the caller's array is kept, so CreateNewOrder's replacement of NY_ORDRE
    ''' in row 0 is visible to the caller afterwards.
    ''' </summary>
    Public Property PassPayables() As String(,)
        Get
            Return aMyPayables
        End Get
        Set(value As String(,))
            aMyPayables = value
        End Set
    End Property
    Public Property ReturnedOrderRef() As String
        Get
            Return sOrderRef
        End Get
        Set(ByVal Value As String)
            sOrderRef = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the fee-code totals gathered by UpdateOrderAsPaid. Assigning Nothing starts the next
    ''' count from an empty list, because the first fee code then recreates the array with one
    ''' column.
    ''' </summary>
    Public Property PassArticles() As Object(,)
        Get
            Return aArticles
        End Get
        Set(value As Object(,))
            aArticles = value
        End Set
    End Property

    '------------------------------------------------------------------
    Public Sub Pause(ByRef iSeconds As Double)
        ' Waits by spinning on Timer, which counts seconds since midnight, without sleeping. When
        ' Timer drops below the start, midnight has passed, so 86400 is taken off the start to
        ' keep the target on the new day's scale. Example: starting at 86399.5 with a 2-second
        ' wait, a reading of 0.3 moves the start to -0.5, and the loop ends once Timer reaches
        ' 1.5.
        Dim sngStart As Double
        ' Set start time:
        sngStart = Timer
        Do While Timer < sngStart + iSeconds
            If Timer < sngStart Then sngStart = sngStart - 86400
        Loop
    End Sub
    ''' <summary>
    ''' Runs one reconciliation over the orders and payables arrays with the token from
    ''' RunRequestToken. The steps run in a fixed order: status check, PaymentAlreadyPaid, then
    ''' late-payment removal and order creation only when some payment is unknown, and finally
    ''' UpdateOrderAsPaid for every column. Any exception is rethrown with a step text, so the
    ''' function either returns True or throws; it never returns False.
    ''' </summary>
    Public Function DoTheUpdate() As Boolean

        Dim nArrayCounter As Integer
        Dim sExportStatus As String
        Dim bPaymentAlreadyPaid As Boolean
        Dim bReturnValue As Boolean

        sExportStatus = ""
        bPaymentAlreadyPaid = False

        Try

            If Token Is Nothing Then
                If bLog Then
                    oBabelLog.Heading = "Ordremodul: "
                    oBabelLog.AddLogEvent("Evdemex - DoTheUpdate - Feil i Token." & vbCrLf & "Variablen Toke har ikke en verdi.", vbLog.vbLogging.enumLogLevel.Normal)
                End If
                If bShowMessage Then
                    MsgBox("Token har IKKE en verdi.")
                End If
            Else
                If bShowMessage Then
                    MsgBox("Token har en verdi.")
                End If
            End If

            ' The token's status code is taken as text, and the run goes on only when that text is
            ' 0. Any other value is logged, shown if asked, and thrown as an export error.
            sExportStatus = Token.HttpErrorStatusCode
            sOrderRef = ""

            If Not sExportStatus = "0" Then
                If bLog Then
                    oBabelLog.Heading = "Ordremodul: "
                    oBabelLog.AddLogEvent("Evdemex - DoTheUpdate - Feil i eksportrutine." & vbCrLf & "RequestToken returnerer " & sExportStatus, vbLog.vbLogging.enumLogLevel.Normal)
                End If
                If bShowMessage Then
                    MsgBox("Evdemex - DoTheUpdate - Feil i eksportrutine." & vbCrLf & "RequestToken returnerer " & sExportStatus)
                End If
                Throw New Exception("Evdemex - DoTheUpdate - Feil i eksportrutine." & vbCrLf & "RequestToken returnerer " & sExportStatus)
            Else
                If bLog Then
                    oBabelLog.Heading = "Ordremodul: "
                    oBabelLog.AddLogEvent("RequestToken returnerer verdien 0, alt er OK,", vbLog.vbLogging.enumLogLevel.Normal)
                End If
                If bShowMessage Then
                    MsgBox("RequestToken returnerer verdien 0, alt er OK.")
                End If
            End If

            'Check if any of the payments is paid. If NO, then
            '1. Remove any outstanding LatePayment info on Payables (if any)
            '2. Create new Orders for anyoldorders.

            If PaymentAlreadyPaid(Token.AccessToken) Then
                bPaymentAlreadyPaid = True
            End If
            ' PaymentAlreadyPaid returns False when at least one PelnoVik id is unknown to the
            ' order service, and only then are late-payment charges removed and a new order
            ' placed. For every payment it does find, it also sets row 13 to False and swaps
            ' NY_ORDRE for the found order id, which affects both this loop and the update loop
            ' below.
            If Not bPaymentAlreadyPaid Then
                RemoveLatePaymentOnPayables(Token.AccessToken)
                'Create new orders
                For nArrayCounter = 0 To aMyOrders.GetUpperBound(1)
                    ' CreateNewOrder replaces every NY_ORDRE in row 0 with the new order id, so
                    ' only the first matching column starts a POST. Later columns that held the
                    ' marker already carry that id when the loop reaches them. Example: columns 1
                    ' and 3 both marked NY_ORDRE give one POST, after which column 3 holds the
                    ' same id as column 1.
                    If aMyOrders(0, nArrayCounter) = "NY_ORDRE" Then
                        If Not CreateNewOrder(Token.AccessToken, nArrayCounter) Then
                            Throw New Exception("Feil etter CreateNewOrder.")
                        End If
                    End If
                Next
            End If

            'Now update the orders as paid

            If bLog Then
                oBabelLog.Heading = "Ordremodul: "
                oBabelLog.AddLogEvent("Skal oppdatere orderen.", vbLog.vbLogging.enumLogLevel.Normal)
            End If
            If bShowMessage Then
                MsgBox("Skal oppdatere orderen.")
            End If
            ' Every column is passed on, including the ones PaymentAlreadyPaid found. Row 13 must
            ' be the text True for an update to be sent; False, an empty cell or any other value
            ' runs UpdateOrderAsPaid in its count-only mode.
            For nArrayCounter = 0 To aMyOrders.GetUpperBound(1)
                ' Recorded so the error handler can report which column was being processed when
                ' the failure happened.
                sExportStatus = "UpdateOrderAsPaid, iCounter = " & nArrayCounter
                If aMyOrders(13, nArrayCounter) = "True" Then
                    UpdateOrderAsPaid(Token.AccessToken, nArrayCounter, True)
                Else
                    UpdateOrderAsPaid(Token.AccessToken, nArrayCounter, False)
                End If
            Next nArrayCounter

        Catch ex As Exception
            ' Every failure in the run ends here and is rethrown as a new exception. The inner
            ' exception's text is copied into the message rather than attached. With logging on,
            ' the detailed entry is written only when the failure was flagged during an endpoint
            ' call; without logging, the thrown message is shorter.
            Dim sInner As String = ""
            If Not ex.InnerException Is Nothing Then
                sInner = ex.InnerException.ToString
            End If
            If bLog Then
                If bErrorAskingEndPoint Then
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul ERROR: "
                        oBabelLog.AddLogEvent("Function: EvdemexUpdate.DoTheUpdate " & vbCrLf &
                                              "Feil ved kjøring, steg: " & sExportStatus & vbCrLf &
                                              "Exception: " & vbCrLf & ex.Message & vbCrLf &
                                              "Inner Exception: " & vbCrLf & sInner,
                                              vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                End If
                Throw New Exception("Function: EvdemexUpdate.DoTheUpdate " & vbCrLf &
                                    "Feil ved kjøring, steg: " & sExportStatus & vbCrLf &
                                    "Exception: " & vbCrLf & ex.Message & vbCrLf &
                                    "Inner Exception: " & vbCrLf & sInner)
            Else
                Throw New Exception("Function: EvdemexUpdate.DoTheUpdate " & vbCrLf &
                                    "Feil: " & sExportStatus & vbCrLf &
                                         ex.Message & vbCrLf &
                                         "Inner Exception: " & vbCrLf & sInner)
            End If
        End Try

        bReturnValue = True
        Return bReturnValue

    End Function

    ''' <summary>
    ''' Sends the external and internal comments for one order as a PUT to orders/Orders/header. It
    ''' relies on the token and client from RunRequestToken, throws when the token status is not 0
    ''' or the service rejects the request, and otherwise returns True.
    ''' </summary>
    Public Function Update_Comments(ByVal lOrderId As Long, ByVal sExternaltext As String, ByVal sInternaltext As String) As Boolean

        Dim sExportStatus As String = ""
        Dim oPutResponse As HttpResponseMessage

        ' Only Id and the two comments are filled in, so the other header fields go out with their
        ' default values.
        Dim newOrderHeader = New Orders.Contracts.OrderHeader()

        sExportStatus = Token.HttpErrorStatusCode
        If Not sExportStatus = "0" Then
            Throw New Exception("Feil." & vbCrLf & "RequestToken returnerer " & sExportStatus)
        End If

        sExportStatus = "Legger inn verdier i properties."
        newOrderHeader.Id = lOrderId
        newOrderHeader.ExternalComment = sExternaltext
        newOrderHeader.InternalComment = sInternaltext

        sExportStatus = "PutAsJsonAsync orders/Orders/header"
        bErrorAskingEndPoint = True
        oPutResponse = oClient.PutAsJsonAsync("orders/Orders/header", newOrderHeader).Result
        If oPutResponse.IsSuccessStatusCode Then
            If bLog Then
                oBabelLog.Heading = "Ordremodul: "
                oBabelLog.AddLogEvent("Vellykket kjøring av orders/Orders/header" & vbCrLf &
                                      "Ordre id: " & lOrderId.ToString & vbCrLf &
                                      "Returstatuskode: " & oPutResponse.StatusCode.ToString, vbLog.vbLogging.enumLogLevel.Normal)
            End If
        Else
            ' On a rejected request the body is read as a ValidationError so that its message can
            ' go into the exception.
            Dim oValidationError = oPutResponse.Content.ReadAsAsync(Of ValidationError).Result
            Throw New Exception("Feil i oppdatering av kommentarer." & vbCrLf & "Feilkode " & Str(oPutResponse.StatusCode) & " Feilmelding " & oValidationError.Message)
        End If
        bErrorAskingEndPoint = False
        Return True

    End Function
#Region "API"
    ''' <summary>
    ''' Gets an access token with the OAuth2 password grant, using the client id, secret and scope
    ''' from the app settings together with LoginUser and LoginPassWord, and then builds the shared
    ''' HttpClient around it. Each request blocks on .Result. The old client is disposed only after
    ''' the token has arrived, so a failure before that point leaves the previous client in place.
    ''' </summary>
    Private Function RequestToken() As TokenResponse

        Dim response As TokenResponse
        ' True only while the token request itself is running, so the error handler can tell a
        ' failed password request from any other failure and log the request parameters for it.
        Dim bDebug As Object = False

        If bLog Then
            If bShowMessage Then
                MsgBox("NY bLog er True")
            End If
            oBabelLog.Heading = "Ordremodul: "
            oBabelLog.AddLogEvent("Kommet inn i  RequestToken", vbLog.vbLogging.enumLogLevel.Normal)
        Else
            If bShowMessage Then
                MsgBox("bLog er False")
            End If
        End If
        If bShowMessage Then
            MsgBox("bShowMEssage = True")
        End If

        Dim sClient As String = System.Configuration.ConfigurationSettings.AppSettings.Item("Patent_Client")
        Dim sSecret As String = System.Configuration.ConfigurationSettings.AppSettings.Item("Patent_Secret")
        Dim sScope As String = System.Configuration.ConfigurationSettings.AppSettings.Item("Patent_Scope")


        ' An exception in this block is always rethrown. Without logging it carries the original
        ' exception as its inner exception.
        Try

            ' The client id and secret are sent to TokenEndpoint as HTTP Basic authentication.
            Dim oRequestClient As New OAuth2Client(New Uri(TokenEndpoint),
                                           sClient, sSecret,
                                           OAuth2Client.ClientAuthenticationStyle.BasicAuthentication)


            If bShowMessage Then
                MsgBox("Dannet oRequestClient")
            End If

            ' If either the user or the password is empty, no token is requested and an
            ' exception is thrown.
            If sLoginUser = "" Or sLoginPassWord = "" Then
                If bShowMessage Then
                    MsgBox("Mangler brukernavn eller passord.")
                End If
                Throw New Exception("Function: EvdemexUpdate.RequestToken. " & vbCrLf & "LoginUser og LoginPassWord må ha verdi.")
            Else
                If bShowMessage Then
                    MsgBox("Skal logge på med bruker: " & sLoginUser & "  Passord: " & sLoginPassWord)
                End If
                bDebug = True
                ' Blocks until the token endpoint answers. The TokenResponse carries the HTTP
                ' status that DoTheUpdate and Update_Comments later check.
                response = oRequestClient.RequestResourceOwnerPasswordAsync(sLoginUser, sLoginPassWord, sScope).Result
                bDebug = False
                If bShowMessage Then
                    MsgBox("Har logget på og fått RequestToken.")
                End If
                If bLog Then
                    oBabelLog.Heading = "Ordremodul: "
                    oBabelLog.AddLogEvent("Har logget på og fått RequestToken.", vbLog.vbLogging.enumLogLevel.Normal)
                End If
            End If

            If bShowMessage Then
                MsgBox("Skal lage nyclient.")
            End If
            ' The earlier client is disposed before it is replaced, so each instance keeps one
            ' open client.
            If oClient IsNot Nothing Then
                oClient.Dispose()
            End If
            oClient = New HttpClient
            If bShowMessage Then
                MsgBox("oClient opprettet. Skal sette inn en del standard verdier")
            End If

            ' The other methods use relative paths that are resolved against this base address.
            ' Every request carries the bearer token and asks for JSON in reply.
            oClient.BaseAddress = New Uri(sClientBaseAddress)
            oClient.SetBearerToken(response.AccessToken)
            oClient.DefaultRequestHeaders.Accept.Clear()
            oClient.DefaultRequestHeaders.Accept.Add(New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))
            oClient.DefaultRequestHeaders.Add("ContentType", "application/json")
            oClient.DefaultRequestHeaders.Add("ContentLength", "")

            If bShowMessage Then
                MsgBox("Ferdig i funksjonen.")
            End If
            If bLog Then
                oBabelLog.Heading = "Ordremodul: "
                oBabelLog.AddLogEvent("Har logget på og fått RequestToken.", vbLog.vbLogging.enumLogLevel.Normal)
            End If

        Catch ex As Exception
            Dim sInner As String = ""
            If Not ex.InnerException Is Nothing Then
                sInner = ex.InnerException.ToString
            End If
            If bShowMessage Then
                MsgBox("Kommet til feilhåndtering i RequestToken!")
                MsgBox("sClient = " & sClient)
                MsgBox("sSecret = " & sSecret)
                MsgBox("sScope = " & sScope)
                MsgBox("TokenEndpoint: " & TokenEndpoint)
                MsgBox("InnerException: " & sInner)
                MsgBox(ex.Message)
            End If
            ' With logging on, the thrown message only points to the log. The request parameters
            ' and the error text are written there instead, with the secret replaced by asterisks.
            If bLog Then
                If bDebug Then
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul ERROR: "
                        oBabelLog.AddLogEvent("Feil ved kjøring av RequestResourceOwnerPasswordAsync. Parametere:" & vbCrLf &
                                              "Username: " & sLoginUser & vbCrLf &
                                              "Password: Scope: " & sScope & vbCrLf &
                                              "Client: " & sClient & vbCrLf &
                                              "sSecret: *****" & vbCrLf &
                                              "TokenEndpoint: " & TokenEndpoint,
                                              vbLog.vbLogging.enumLogLevel.Normal)

                        oBabelLog.Heading = "Ordremodul ERROR: "
                        oBabelLog.AddLogEvent("Exception: " & vbCrLf & ex.Message & vbCrLf & "Inner Exception: " & vbCrLf & sInner,
                                              vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                    Throw New Exception("Function: EvdemexUpdate.RequestToken. " & vbCrLf &
                                    "Feil ved kjøring av RequestResourceOwnerPasswordAsync, se logg for mer detaljer.")
                Else
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul ERROR: "
                        oBabelLog.AddLogEvent("Feil i modulen Request Token." & vbCrLf & vbCrLf &
                                              "Exception: " & vbCrLf & ex.Message & vbCrLf &
                                              "Inner Exception: " & vbCrLf & sInner,
                                              vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                    Throw New Exception("Function: EvdemexUpdate.RequestToken. " & vbCrLf &
                                    "Feil ved kjøring av RequestResourceOwnerPasswordAsync, se logg for mer detaljer.")
                End If
            Else
                Throw New Exception("Function: EvdemexUpdate.RequestToken. " & vbCrLf & ex.Message, ex)
            End If
        End Try

        Return response

    End Function
    ''' <summary>
    ''' Check if any of the payables in the orders is set as PAID. If so, then jump out of the update (return True)
    ''' </summary>
    ''' <param name="Token"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PaymentAlreadyPaid(ByVal Token As String) As Boolean

        ' The result starts as True and turns False when any lookup comes back unsuccessful with
        ' ViolationCode 0, so True means every PelnoVik id was found, which includes the case of
        ' no columns at all. A failed lookup with any other ViolationCode throws at once. Example:
        ' three columns where only the second payment is unknown give False.
        Dim bReturnValue As Boolean
        Dim anArrayCounter As Object
        Dim sExportStatus As String
        Dim oExistingBankAccountIdentity As New Collection(Of Long)
        Dim oPayment As New OrderToPlace()
        Dim oResponse As HttpResponseMessage
        Dim oOrder As New ReadOrder()

        sExportStatus = ""
        bReturnValue = True

        If bShowMessage Then
            MsgBox("Kommet ned i PaymentAlreadyPaid")
        End If

        ' Each order column is looked up by the PelnoVik id in its row 4, with one blocking GET
        ' per column.
        For anArrayCounter = 0 To aMyOrders.GetUpperBound(1)
            sExportStatus = "GetAsync(orders/orders/pelnovikid/" & aMyOrders(4, anArrayCounter) & ")"
            If bLog Then
                oBabelLog.Heading = "Ordremodul - PaymentAlreadyPaid: "
                oBabelLog.AddLogEvent("Skal kjøre oClient.GetAsync(orders/orders/pelnovikid/" & aMyOrders(4, anArrayCounter), vbLog.vbLogging.enumLogLevel.Normal)
            End If

            bErrorAskingEndPoint = True
            oResponse = oClient.GetAsync("orders/orders/pelnovikid/" & aMyOrders(4, anArrayCounter)).Result

            If oResponse Is Nothing Then
                If bShowMessage Then
                    MsgBox("oResponse is Nothing")
                End If
            Else
                If bShowMessage Then
                    MsgBox("oResponse har en verdi")
                End If
            End If

            If bShowMessage Then
                MsgBox(oResponse.ToString)
            End If

            If oResponse.IsSuccessStatusCode Then
                'OK, fant en samsvarende order
                If bShowMessage Then
                    MsgBox("Vellykket kjøring av orders/orders/pelnovikid/" & aMyOrders(4, anArrayCounter))
                End If
                If bLog Then
                    oBabelLog.Heading = "Ordremodul: "
                    oBabelLog.AddLogEvent("Vellykket kjøring av orders/orders/pelnovikid/" & aMyOrders(4, anArrayCounter) & vbCrLf &
                                          "Returstatuskode: " & oResponse.StatusCode.ToString, vbLog.vbLogging.enumLogLevel.Normal)
                End If

                bErrorAskingEndPoint = False
                ' A found payment means an order already holds this PelnoVik id. Row 13 becomes
                ' False so that DoTheUpdate sends no update for the column, and a NY_ORDRE marker
                ' is replaced by the found order's id so that CreateNewOrder does not place that
                ' payment again.
                oOrder = oResponse.Content.ReadAsAsync(Of ReadOrder)().Result
                aMyOrders(13, anArrayCounter) = "False"
                If aMyOrders(0, anArrayCounter) = "NY_ORDRE" Then
                    aMyOrders(0, anArrayCounter) = oOrder.Id
                End If
            Else
                'No orders returned. This is OK hvis the payables orders are NY_ORDRE' which should be handled in the script.
                If bLog Then
                    oBabelLog.Heading = "Ordremodul - PaymentAlreadyPaid: "
                    oBabelLog.AddLogEvent("Feil ved kjøring av orders/orders/pelnovikid/" & aMyOrders(4, anArrayCounter) & vbCrLf &
                                          "Returstatuskode: " & oResponse.StatusCode.ToString & vbCrLf &
                                          "Skal hente ut verdier fra ValidationError." & vbCrLf &
                                          "Mest sannsynlig er alt OK!", vbLog.vbLogging.enumLogLevel.Normal)
                End If
                If bShowMessage Then
                    MsgBox("Før oValidationError")
                End If
                ' A failed lookup is judged by the ViolationCode in its body: 0 counts as not yet
                ' paid and the loop moves on, while any other code ends the run with an exception.
                Dim oValidationError = oResponse.Content.ReadAsAsync(Of ValidationError).Result
                If bShowMessage Then
                    MsgBox("Etter oValidationerror")
                End If
                If oValidationError.ViolationCode = 0 Then
                    If bShowMessage Then
                        MsgBox("ViolationCode = 0.")
                    End If
                    'Payment is NOT already paid
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul - PaymentAlreadyPaid: "
                        oBabelLog.AddLogEvent("Pelnovikid" & aMyOrders(4, anArrayCounter) & " er ikke oppdatert ennå.", vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                    bReturnValue = False
                    If bShowMessage Then
                        MsgBox("Pelnovikid " & aMyOrders(4, anArrayCounter) & " er ikke oppdatert ennå.")
                    End If
                Else
                    If bShowMessage Then
                        MsgBox("ViolationCode er IKKKKE 0")
                    End If
                    'Payment IS already paid
                    If bReturnValue Then
                        If bLog Then
                            oBabelLog.Heading = "Ordremodul - PaymentAlreadyPaid: "
                            oBabelLog.AddLogEvent("Ordren med transID " & aMyOrders(4, anArrayCounter) & " er allerede oppdatert. Denne orderen oppdateres ikke.", vbLog.vbLogging.enumLogLevel.Normal)
                        End If
                        If bShowMessage Then
                            MsgBox("Ordren med transID " & aMyOrders(4, anArrayCounter) & " er allerede oppdatert. Denne orderen oppdateres ikke.")
                        End If
                    End If
                    Throw New Exception(sExportStatus & vbCrLf &
                                        "Feilkode " & Str(oResponse.StatusCode) & " Feilmelding " & oValidationError.Message)
                End If
            End If
            bErrorAskingEndPoint = False
        Next
        If bShowMessage Then
            MsgBox("Ute av loopen.")
        End If
        PaymentAlreadyPaid = bReturnValue

    End Function
    ''' <summary>
    ''' Sends a PUT to orders/payables/deleteLatePayment/{id}, with the body 0 and the trimmed row 1
    ''' as id, for each payable whose row 3 is NO_CHARGES, and skips all other payables. It throws
    ''' on the first rejected request, so removals already made stay in place, and otherwise returns
    ''' True.
    ''' </summary>
    Public Function RemoveLatePaymentOnPayables(ByVal Token As String) As Boolean

        Dim oOrder As New ReadOrder
        Dim oExistingBankAccountIdentity As New Collection(Of Long)
        Dim oPayment As New OrderToPlace
        Dim oResponse As HttpResponseMessage
        Dim anArrayCounter As Long
        Dim oValidationError As ValidationError
        Dim sExportStatus As String = ""

        If bShowMessage Then
            MsgBox("Kommet inn i RemoveLatePaymentOnPayables")
        End If
        'Loop through all NO_CHARGES on the Payables and remove LatePayment info
        For anArrayCounter = 0 To aMyPayables.GetUpperBound(1)
            'Check if ValidateCode = "NO_CHARGES"
            If aMyPayables(3, anArrayCounter) = "NO_CHARGES" Then
                If bShowMessage Then
                    MsgBox("NBNBNBNBNB!! Kontakt Arne hvis dere får denne meldingen.")
                End If
                sExportStatus = "oClient.PutAsJsonAsync(orders/payables/deleteLatePayment/ & aMyPayables(1, lArrayCounter).Trim"
                bErrorAskingEndPoint = True
                If bLog Then
                    oBabelLog.Heading = "Ordremodul - RemoveLatePaymentOnPayables: "
                    oBabelLog.AddLogEvent("Skal kjøre oClient.PutAsJsonAsync(orders/payables/deleteLatePayment/" & aMyPayables(1, anArrayCounter).Trim, vbLog.vbLogging.enumLogLevel.Normal)
                End If
                oResponse = oClient.PutAsJsonAsync("orders/payables/deleteLatePayment/" & aMyPayables(1, anArrayCounter).Trim, 0).Result
                If bShowMessage Then
                    MsgBox("Statuskode: " & oResponse.StatusCode.ToString)
                End If
                If oResponse.IsSuccessStatusCode Then
                    If bShowMessage Then
                        MsgBox("Vellykket kjøring av orders/payables/deleteLatePayment/" & aMyPayables(1, anArrayCounter).Trim)
                    End If
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul - RemoveLatePaymentOnPayables: "
                        oBabelLog.AddLogEvent("Vellykket kjøring av orders/payables/deleteLatePayment/" & aMyPayables(1, anArrayCounter).Trim & vbCrLf &
                                              "Returstatuskode: " & oResponse.StatusCode.ToString, vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                Else
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul - RemoveLatePaymentOnPayables: "
                        oBabelLog.AddLogEvent("Fått feil ved kjøring av orders/payables/deleteLatePayment/" & aMyPayables(1, anArrayCounter).Trim & vbCrLf &
                                              "Returstatuskode: " & oResponse.StatusCode.ToString & vbCrLf &
                                              "Skal forsøke å hente ut flere detaljer via ValidationError.", vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                    ' The ValidationError body provides the service's message for the exception
                    ' text.
                    oValidationError = oResponse.Content.ReadAsAsync(Of ValidationError)().Result
                    Throw New Exception("RemoveLatePaymentOnPayables - Feil etter PostAsJsonAsync orders/Orders." & vbCrLf &
                                        "Feilkode " & Str(oResponse.StatusCode) &
                                        " Feilmelding: " & sExportStatus &
                                                     oValidationError.Message)
                End If
                bErrorAskingEndPoint = False
            End If
            bErrorAskingEndPoint = False
        Next

        RemoveLatePaymentOnPayables = True
    End Function
    ''' <summary>
    ''' Places one order covering every payable marked NY_ORDRE, writes its id into row 0 of every
    ''' NY_ORDRE column in both arrays, and writes its RefNr into ReturnedOrderRef.
    ''' iArrayOrderCounter only selects the customer id. A rejected POST throws, so the function
    ''' returns True or throws.
    ''' </summary>
    Public Function CreateNewOrder(ByVal Token As String, ByVal iArrayOrderCounter As Integer) As Boolean

        Dim anArrayCounter As Long

        Dim oPayableIds As New Collection(Of Long)
        Dim oPayableId As Long
        Dim oResponse As HttpResponseMessage
        Dim oOrder As New ReadOrder
        Dim newOrder As New OrderToPlace
        Dim sSantOrderId As String
        Dim bReturnValue As Boolean = False
        Dim lBankAccountId As Long = 0
        Dim sMessage As String

        If bShowMessage Then
            MsgBox("NBNBNBNBNB Kontakt ARNE - Kommet inn i CreateNewOrder")
        End If

        For anArrayCounter = 0 To aMyPayables.GetUpperBound(1)
            If aMyPayables(0, anArrayCounter) = "NY_ORDRE" Then
                ' Row 1 is text and is converted to Long as it is added to the collection, so each
                ' such cell must hold a whole number.
                oPayableIds.Add(aMyPayables(1, anArrayCounter))
            End If
        Next

        'Assign the list of payableId's into the Payableid propert on the newOrder (objec OrderToPlace)
        'The newOrder object includes only those payableId's that are incl. in thsi order.
        newOrder.PayableIds = oPayableIds
        newOrder.PaymentMethodCode = 0 'None; 1 = Card; 2 = Link

        ' Row 12 of this column gives the customer id, and a value of 0 falls back to column 0.
        ' Example: row 12 holds 0 here and 4711 in column 0, so the order goes to customer 4711.
        ' CLng throws on an empty or non-numeric cell.
        If CLng(aMyOrders(12, iArrayOrderCounter)) = 0 Then
            lBankAccountId = CLng(aMyOrders(12, 0))
        Else
            lBankAccountId = CLng(aMyOrders(12, iArrayOrderCounter))
        End If
        newOrder.SantCustomerId = lBankAccountId

        bErrorAskingEndPoint = True

        If bLog Then
            oBabelLog.Heading = "Ordremodul - CreateNewOrder: "
            oBabelLog.AddLogEvent("Skal kjøre oClient.PostAsJsonAsync(orders/Orders, #newOrder#)", vbLog.vbLogging.enumLogLevel.Normal)
        End If

        ' The whole order is written to the log field by field before it is sent, so a rejected
        ' request can be matched to its content.
        If bLog Then
            sMessage = ""
            sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToPlace.Id", newOrder.Id)
            sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToPlace.PayeeFrontend", newOrder.PayeeFrontend)
            sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToPlace.PaymentMethodCode", newOrder.PaymentMethodCode)
            sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToPlace.SantCustomerId", newOrder.SantCustomerId)
            For Each oPayableId In newOrder.PayableIds
                sMessage = sMessage & vbCrLf & vbCrLf & "Nytt objekt av typen Long i kolleksjonen newOrder.PayableIds"
                sMessage = sMessage & vbCrLf & ConvertoObjectToString("-PayableId", oPayableId)
            Next
            sMessage = sMessage & vbCrLf & "END"

            oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
            oBabelLog.AddLogEvent("Parameter #newOrder# inneholder objekt av typen Orders.Contracts.OrderToPlace: " & vbCrLf & sMessage,
                                  vbLog.vbLogging.enumLogLevel.Normal)
        End If

        oResponse = oClient.PostAsJsonAsync("orders/Orders", newOrder).Result
        If bShowMessage Then
            MsgBox("Statuskode: " & oResponse.StatusCode.ToString)
        End If

        If oResponse.IsSuccessStatusCode Then
            If bShowMessage Then
                MsgBox("Vellykket kjøring av orders/Orders, #newOrder#")
            End If
            If bLog Then
                oBabelLog.Heading = "Ordremodul: "
                oBabelLog.AddLogEvent("Vellykket kjøring av orders/Orders, #newOrder#)/" & vbCrLf &
                                      "Returstatuskode: " & oResponse.StatusCode.ToString, vbLog.vbLogging.enumLogLevel.Normal)
            End If
        Else
            If bLog Then
                oBabelLog.Heading = "Ordremodul - CreateNewOrder: "
                oBabelLog.AddLogEvent("Fått feil ved kjøring av orders/Orders, #newOrder#" & vbCrLf &
                                      "Returstatuskode: " & oResponse.StatusCode.ToString & vbCrLf &
                                      "Skal forsøke å hente ut flere detaljer via ValidationError.", vbLog.vbLogging.enumLogLevel.Normal)
            End If
            Dim oValidationError = oResponse.Content.ReadAsAsync(Of ValidationError)().Result
            Throw New Exception("CreateNewOrder - Feil etter PostAsJsonAsync orders/Orders." & vbCrLf &
                                "Feilkode " & Str(oResponse.StatusCode) & " Feilmelding " & oValidationError.Message)
        End If
        bErrorAskingEndPoint = False

        ' The created order comes back in the response body, and its Id and RefNr are kept as
        ' text.
        oOrder = oResponse.Content.ReadAsAsync(Of ReadOrder)().Result
        sSantOrderId = CStr(oOrder.Id)
        sOrderRef = CStr(oOrder.RefNr)

        'Now, insert Frameworx id(s) in order
        For anArrayCounter = 0 To aMyOrders.GetUpperBound(1)
            ' Every NY_ORDRE column gets the same new id, which is why the caller's loop places at
            ' most one order per run.
            If aMyOrders(0, anArrayCounter) = "NY_ORDRE" Then
                aMyOrders(0, anArrayCounter) = sSantOrderId
            End If
        Next
        'Now we can get the correct order-nr into the Payables table
        For anArrayCounter = 0 To aMyPayables.GetUpperBound(1)
            If aMyPayables(0, anArrayCounter) = "NY_ORDRE" Then
                aMyPayables(0, anArrayCounter) = sSantOrderId
            End If
        Next
        newOrder = Nothing
        oResponse = Nothing
        oOrder = Nothing

        bReturnValue = True
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Fetches the order named in row 0 of one column and reconciles it. With bUpdateTheOrder
    ''' False, or with the order in state 1, it builds an OrderToReconcile and PUTs it to
    ''' orders/Orders/BT when an update is requested. An order in state 5 with a matching paid total
    ''' goes to orders/Orders/BAcard, and any other state is only logged. In both reconcile paths
    ''' the item amounts are added to aArticles by fee code, even when nothing is sent. It returns
    ''' True or throws.
    ''' </summary>
    Public Function UpdateOrderAsPaid(ByVal Token As String, ByVal iArrayOrderCounter As Integer, ByVal bUpdateTheOrder As Boolean) As Boolean
        Dim oPaymentPaidByBaOrCard As New OrderToReconcilePaidByBaOrCard()
        Dim oExternalPayable As ReadOrderPayable
        Dim oPayableToReconcile As OrderPayableToReconcile
        Dim oArticle As ReadOrderPayableItem
        Dim oArticleToReconcile As OrderPayableItemToReconcile
        Dim oArticlesToReconcile As Collection(Of OrderPayableItemToReconcile)
        Dim oPayablesToReconcile As Collection(Of OrderPayableToReconcile)
        Dim oResponse As HttpResponseMessage
        Dim oValidationError As Object
        Dim bArticleItemExists As Boolean
        Dim bFirstPayablesItemNotProcessed As Boolean
        Dim bFirstArticleNotProcessed As Boolean
        Dim bWriteOrderPayable As Boolean
        ' This local hides the class field of the same name. It holds the fees for this order
        ' only, and the field is reached as Me.nCardFee.
        Dim nCardFee As Double = 0
        Dim sMessage As String
        Dim Jx As Integer
        Dim iTempVariableForLoggingArrays As Integer
        Dim oExistingOrder As ReadOrder
        Dim sTempEndPoint As String

        Dim newOrderToReconcile = New Orders.Contracts.OrderToReconcile()

        bFirstPayablesItemNotProcessed = True
        bFirstArticleNotProcessed = True
        bWriteOrderPayable = False

        If bShowMessage Then
            MsgBox("Kommet inn i UpdateOrderAsPaid")
        End If

        'Need to access the original new order
        If bShowMessage Then
            MsgBox("Skal oppdatere ordren " & aMyOrders(0, iArrayOrderCounter))
        End If
        If bLog Then
            oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
            oBabelLog.AddLogEvent("Skal kjøre GetAsync(orders/orders/" & aMyOrders(0, iArrayOrderCounter) & ")", vbLog.vbLogging.enumLogLevel.Normal)
        End If
        sTempEndPoint = "GetAsync(orders/orders/" & aMyOrders(0, iArrayOrderCounter) & ")"
        bErrorAskingEndPoint = True
        ' A failed GET throws with the ValidationError message, so the branches below always have
        ' an order to work with.
        oResponse = oClient.GetAsync("orders/orders/" & aMyOrders(0, iArrayOrderCounter)).Result
        If bShowMessage Then
            MsgBox("Statuskode: " & oResponse.StatusCode.ToString)
        End If
        If oResponse.IsSuccessStatusCode Then
            If bLog Then
                oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                oBabelLog.AddLogEvent("Vellykket kjøring av orders/orders/" & aMyOrders(0, iArrayOrderCounter) & vbCrLf &
                                      "Returstatuskode: " & oResponse.StatusCode.ToString, vbLog.vbLogging.enumLogLevel.Normal)
            End If
            'OK, fant en samsvarende order
            If bShowMessage Then
                MsgBox("Har vellykket hentet ut orderen for å bygge opp objektet.")
            End If
            oExistingOrder = oResponse.Content.ReadAsAsync(Of ReadOrder)().Result
        Else
            If bLog Then
                oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                oBabelLog.AddLogEvent("Fått feil ved kjøring av orders/orders/" & aMyOrders(0, iArrayOrderCounter) & vbCrLf &
                                      "Returstatuskode: " & oResponse.StatusCode.ToString & vbCrLf &
                                      "Skal forsøke å hente ut flere detaljer via ValidationError.", vbLog.vbLogging.enumLogLevel.Normal)
            End If
            oValidationError = oResponse.Content.ReadAsAsync(Of ValidationError)().Result
            Throw New Exception("Ordremodul - UpdateOrderAsPaidFeilkode " & Str(oResponse.StatusCode) & "Endepunkt: orders/orders/" & aMyOrders(0, iArrayOrderCounter) & " Feilmelding " & oValidationError.Message)
        End If
        bErrorAskingEndPoint = False

        'Orderstatus 5 Is Already locked to other processes
        If Not bUpdateTheOrder OrElse oExistingOrder.StateCode = 1 Then
            ' Entered for every column that is not to be updated, whatever its state, and for
            ' state 1 orders. States 5 and others reach the later branches only when
            ' bUpdateTheOrder is True.
            If bShowMessage Then
                MsgBox("Orderen er åpen!")
            End If

            'Changed the test 09.10 2018 - Payments from MIDEREL may be completed by use of a card
            'This will overrule any card fee paid through the Miderel sytem
            If Convert.ToDouble(oExistingOrder.TotalAmount) >= CDbl(aMyOrders(2, iArrayOrderCounter)) / 100 Or Not bUpdateTheOrder Then
                ' The amount check passes when the order's TotalAmount is at least the row 2
                ' payment divided by 100, and it always passes when no update is sent. Example: a
                ' TotalAmount of 1250.00 passes with row 2 at 125000, but row 2 at 130000 fails
                ' and the amount-mismatch exception below is thrown.
                If bShowMessage Then
                    MsgBox("Beløp og status på ordren er OK!" & vbCrLf & "Skal fylle opp egenskapene til orderen.")
                End If
                If bLog Then
                    oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                    oBabelLog.AddLogEvent("Beløp og status på ordren er OK!" & vbCrLf & "Skal fylle opp egenskapene til orderen.", vbLog.vbLogging.enumLogLevel.Normal)
                End If

                newOrderToReconcile.Id = oExistingOrder.Id
                ' Row 3 holds yyyyMMdd and is cut by position into a dashed date: 20240315 becomes
                ' 2024-03-15.
                newOrderToReconcile.PaymentReceived = Left(aMyOrders(3, iArrayOrderCounter), 4) & "-" & Mid(aMyOrders(3, iArrayOrderCounter), 5, 2) & "-" & Right(aMyOrders(3, iArrayOrderCounter), 2)

                nCardFee = 0

                ' Fee, rounding and deviation in rows 6 to 8 are in hundredths and are summed
                ' before dividing by 100, and TotalPaid adds them to the payment. Example: row 2
                ' at 125000 with rows 6 to 8 holding 2500, -40 and 0 gives a fee of 24.60 and a
                ' TotalPaid of 1274.60.
                nCardFee = nCardFee + CDbl(aMyOrders(6, iArrayOrderCounter))
                nCardFee = nCardFee + CDbl(aMyOrders(7, iArrayOrderCounter))
                nCardFee = nCardFee + CDbl(aMyOrders(8, iArrayOrderCounter))
                nCardFee = nCardFee / 100

                newOrderToReconcile.TotalPaid = CDbl(aMyOrders(2, iArrayOrderCounter)) / 100 + nCardFee
                newOrderToReconcile.PayeeCremulName = aMyOrders(1, iArrayOrderCounter)
                newOrderToReconcile.PayeeCremulAddress = aMyOrders(11, iArrayOrderCounter)
                newOrderToReconcile.PayeeBankAccount = aMyOrders(5, iArrayOrderCounter)

                ' Partial reconciliation is chosen only when the order total is larger than the
                ' payment and the column carries ORDERPAYABLE. An equal amount, or a column
                ' without the marker, is reconciled by total. Example: a total of 1250.00 against
                ' row 2 at 100000 with ORDERPAYABLE gives ReconciledByPartial.
                If Convert.ToDouble(oExistingOrder.TotalAmount) > CDbl(aMyOrders(2, iArrayOrderCounter)) / 100 And aMyOrders(10, iArrayOrderCounter) = "ORDERPAYABLE" Then
                    ' Full total is tot paid
                    ' we need to set only once on the OrderToReconcile as it represent the only
                    '       set only if our balance is bigger than what was paid
                    newOrderToReconcile.StateCode = SantOrders.OrderState.ReconciledByPartial
                Else
                    newOrderToReconcile.StateCode = SantOrders.OrderState.ReconciledByTotal
                End If
                newOrderToReconcile.PelnoVikId = aMyOrders(4, iArrayOrderCounter)
                ' The PelnoVik date is the day the update runs, not the payment date from row 3.
                newOrderToReconcile.PelnoVikIdDate = Format(Date.Today, "yyyy-MM-dd")

                ' Rounding, deviation and reimbursement are sent in whole currency units with
                ' their sign reversed, so a row 7 value of 40 becomes -0.40.
                newOrderToReconcile.Rounding = CDbl(aMyOrders(7, iArrayOrderCounter)) / -100
                newOrderToReconcile.AcceptedDevience = CDbl(aMyOrders(8, iArrayOrderCounter)) / -100
                newOrderToReconcile.Reimbursement = CDbl(aMyOrders(9, iArrayOrderCounter)) / -100 ' 0 thru December 4th

                'Lag en ny order_payable
                oPayablesToReconcile = New Collection(Of OrderPayableToReconcile)()
                ' With ORDERPAYABLE, only the payables of the order whose Id appears in row 1 of
                ' aMyPayables are sent; without the marker, every payable of the order is sent.
                ' CLng on row 1 needs each payables cell it scans to be numeric.
                For Each oExternalPayable In oExistingOrder.ReadOrderPayables
                    bWriteOrderPayable = False
                    If aMyOrders(10, iArrayOrderCounter) = "ORDERPAYABLE" Then

                        For iTempVariableForLoggingArrays = 0 To aMyPayables.GetUpperBound(1)
                            If oExternalPayable.Id = CLng(aMyPayables(1, iTempVariableForLoggingArrays)) Then
                                bWriteOrderPayable = True
                                Exit For
                            End If
                        Next
                    Else
                        bWriteOrderPayable = True
                    End If

                    If bWriteOrderPayable Then
                        'We should include the current payable in the order
                        oPayableToReconcile = New OrderPayableToReconcile
                        oPayableToReconcile.Id = oExternalPayable.Id
                        oPayableToReconcile.SourcePayableId = oExternalPayable.SourcePayableId
                        If bFirstPayablesItemNotProcessed Then
                            bFirstPayablesItemNotProcessed = False
                            oPayableToReconcile.TotalPaid = oExternalPayable.TotalAmount
                        Else
                            oPayableToReconcile.TotalPaid = oExternalPayable.TotalAmount
                        End If

                        oArticlesToReconcile = New Collection(Of OrderPayableItemToReconcile)
                        For Each oArticle In oExternalPayable.ReadOrderPayableItems
                            oArticleToReconcile = New OrderPayableItemToReconcile()

                            oArticleToReconcile.Id = oArticle.Id

                            bArticleItemExists = False
                            If aArticles Is Nothing Then
                                bArticleItemExists = False
                            Else
                                ' A linear search for the fee code. A match adds the item amount
                                ' to that column's total and ends the search.
                                For Jx = 0 To aArticles.GetUpperBound(1)
                                    If aArticles(0, Jx) = oArticle.FeeCode Then
                                        aArticles(1, Jx) = aArticles(1, Jx) + CDbl(oArticle.Amount)
                                        bArticleItemExists = True
                                        Exit For
                                    End If
                                Next Jx
                            End If
                            ' When no column matched, the search loop has left Jx at the old upper
                            ' bound plus one, which is exactly the new column once ReDim Preserve
                            ' grows the second dimension by one. Example: with two existing codes
                            ' and a third code not found, Jx ends at 2 and the code is written to
                            ' column 2. On an empty list Jx is still 0, which matches the single
                            ' column ReDim creates. ReDim Preserve can change only the last
                            ' dimension, so codes run along dimension 1.
                            If Not bArticleItemExists Then
                                If aArticles Is Nothing Then
                                    ReDim aArticles(1, 0)
                                Else
                                    ReDim Preserve aArticles(1, aArticles.GetUpperBound(1) + 1)
                                End If
                                aArticles(0, Jx) = oArticle.FeeCode
                                aArticles(1, Jx) = CDbl(oArticle.Amount)
                            End If

                            If bFirstArticleNotProcessed Then
                                bFirstArticleNotProcessed = False
                                oArticleToReconcile.TotalPaid = oArticle.Amount
                            Else
                                oArticleToReconcile.TotalPaid = oArticle.Amount
                            End If

                            oArticlesToReconcile.Add(oArticleToReconcile)
                        Next
                        oPayableToReconcile.OrderPayableItemsToReconcile = oArticlesToReconcile
                        oPayablesToReconcile.Add(oPayableToReconcile)
                    End If
                Next
                newOrderToReconcile.OrderPayablesToReconcile = oPayablesToReconcile

                ' Without bUpdateTheOrder the reconcile object is built and the articles are
                ' counted, but nothing is sent; the else branch only logs that the order is seen
                ' as already paid.
                If bUpdateTheOrder Then
                    If bShowMessage Then
                        MsgBox("Har oppdatert orderen med data, skal nå forsøke å sette orderen " & aMyOrders(0, iArrayOrderCounter) & " som betalt.")
                    End If
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                        oBabelLog.AddLogEvent("Har oppdatert orderen med data, skal nå forsøke å sette orderen " & aMyOrders(0, iArrayOrderCounter) & " som betalt.", vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                    bErrorAskingEndPoint = True
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                        oBabelLog.AddLogEvent("Skal kjøre PutAsJsonAsync(orders/Orders/BT, #OrderToReconcile#).Result", vbLog.vbLogging.enumLogLevel.Normal)
                    End If

                    If bLog Then
                        sMessage = "#Orders.Contracts.OrderToReconcile#"
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.AcceptedDevience", newOrderToReconcile.AcceptedDevience)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.PelnoVikId", newOrderToReconcile.PelnoVikId)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.PelnoVikIdDate", newOrderToReconcile.PelnoVikIdDate)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.ExternalComment", newOrderToReconcile.ExternalComment)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.Id", newOrderToReconcile.Id)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.InternalComment", newOrderToReconcile.InternalComment)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.PayeeBankAccount", newOrderToReconcile.PayeeBankAccount)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.PayeeCremulAddress", newOrderToReconcile.PayeeCremulAddress)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.PayeeCremulName", newOrderToReconcile.PayeeCremulName)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.PaymentReceived", newOrderToReconcile.PaymentReceived)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.Reimbursement", newOrderToReconcile.Reimbursement)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.Rounding", newOrderToReconcile.Rounding)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.StateCode", newOrderToReconcile.StateCode)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcile.TotalPaid", newOrderToReconcile.TotalPaid)
                        For Each oPayableToReconcile In newOrderToReconcile.OrderPayablesToReconcile
                            sMessage = sMessage & vbCrLf & vbCrLf & "Nytt objekt av typen Orders.Contracts.OrderPayableToReconcile i kolleksjonen OrderToReconcile.OrderPayablesToReconcile"
                            sMessage = sMessage & vbCrLf & ConvertoObjectToString("-OrderPayableToReconcile.Id", oPayableToReconcile.Id)
                            sMessage = sMessage & vbCrLf & ConvertoObjectToString("-OrderPayableToReconcile.SourcePayableId", oPayableToReconcile.SourcePayableId)
                            sMessage = sMessage & vbCrLf & ConvertoObjectToString("-OrderPayableToReconcile.TotalPaid", oPayableToReconcile.TotalPaid)

                            For Each oArticleToReconcile In oPayableToReconcile.OrderPayableItemsToReconcile
                                sMessage = sMessage & vbCrLf & vbCrLf & "Nytt objekt av typen Orders.Contracts.OrderPayableItemToReconcile i kolleksjonen oOrderPayableToReconcile.OrderPayableItemsToReconcile"
                                sMessage = sMessage & vbCrLf & ConvertoObjectToString("--oOrderPayableItemToReconcile.Id", oArticleToReconcile.Id)
                                sMessage = sMessage & vbCrLf & ConvertoObjectToString("--oOrderPayableItemToReconcile.TotalPaid", oArticleToReconcile.TotalPaid)
                            Next
                        Next

                        sMessage = sMessage & vbCrLf & "END"

                        oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                        oBabelLog.AddLogEvent("Parameter #OrderToReconcile# inneholder objekt av typen Orders.Contracts.OrderToReconcile: " & vbCrLf & sMessage, vbLog.vbLogging.enumLogLevel.Normal)
                    End If

                    ' A rejected PUT clears the endpoint flag before throwing, so DoTheUpdate's
                    ' handler skips its detailed log entry for this failure; the details are
                    ' logged here instead.
                    oResponse = oClient.PutAsJsonAsync("orders/Orders/BT", newOrderToReconcile).Result
                    If bShowMessage Then
                        MsgBox("Statuskode: " & oResponse.StatusCode.ToString)
                    End If
                    If oResponse.IsSuccessStatusCode Then
                        If bShowMessage Then
                            MsgBox("Orderen " & aMyOrders(0, iArrayOrderCounter) & " er oppdatert som betalt.")
                        End If
                        If bLog Then
                            oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                            oBabelLog.AddLogEvent("Vellykket kjøring av orders/Orders/BT, #OrderToReconcile#)   Ordre: " & aMyOrders(0, iArrayOrderCounter) & vbCrLf &
                                          "Returstatuskode: " & oResponse.StatusCode.ToString, vbLog.vbLogging.enumLogLevel.Normal)
                        End If
                        bErrorAskingEndPoint = False
                    Else
                        If bShowMessage Then
                            MsgBox("ERROR - NBNBNBNB Oppdatering av orderen " & aMyOrders(0, iArrayOrderCounter) & " feilet.")
                        End If
                        If bLog Then
                            oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                            oBabelLog.AddLogEvent("Fått feil ved kjøring av orders/Orders/BT, #OrderToReconcile#)" & vbCrLf &
                                                  "Returstatuskode: " & oResponse.StatusCode.ToString & vbCrLf &
                                                  "Skal forsøke å hente ut flere detaljer via ValidationError.", vbLog.vbLogging.enumLogLevel.Normal)
                        End If

                        oValidationError = oResponse.Content.ReadAsAsync(Of ValidationError)().Result
                        If bShowMessage Then
                            MsgBox("Feil etter PutAsJsonAsync orders/Orders." & vbCrLf &
                                                  "Feilkode " & Str(oResponse.StatusCode) & " Feilmelding " & oValidationError.Message)
                        End If
                        If bLog Then
                            oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                            oBabelLog.AddLogEvent("Feil etter PutAsJsonAsync orders/Orders." & vbCrLf &
                                                  "Feilkode " & Str(oResponse.StatusCode) & " Feilmelding " & oValidationError.Message,
                                                  vbLog.vbLogging.enumLogLevel.Normal)
                        End If
                        bErrorAskingEndPoint = False
                        Throw New Exception("Feil etter kjøring av orders/Orders/BT, #OrderToReconcile#)." & vbCrLf &
                                         "Feilkode " & Str(oResponse.StatusCode) & " Feilmelding " & oValidationError.Message)
                    End If
                Else
                    If bShowMessage Then
                        MsgBox("NBNBNB PelnoVik oppfatter ordren som allerede betalt." & vbCrLf & "Ordre: " & aMyOrders(0, iArrayOrderCounter))
                    End If
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                        oBabelLog.AddLogEvent("NBNBNB PelnoVik oppfatter ordren som allerede betalt." & vbCrLf & "Ordre: " & aMyOrders(0, iArrayOrderCounter), vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                End If

            Else
                If bShowMessage Then
                    If bUpdateTheOrder Then
                        MsgBox("bUpdateTheOrder er TRUE")
                    Else
                        MsgBox("bUpdateTheOrder er FALSE")
                    End If
                    If bShowMessage Then
                        MsgBox("Feil i beløpet. ")
                        MsgBox("Feil i oppdatering av ordre " & aMyOrders(0, iArrayOrderCounter) & " - BELØPSAVVIK" & vbCrLf & "Beløp i ordremodul er: " & oExistingOrder.TotalAmount.ToString & vbCrLf & "Beløp på betaling er: " & aMyOrders(2, iArrayOrderCounter))
                    End If
                End If
                ' Thrown when an update is requested and the payment is larger than the order
                ' total. The message carries the order total and the raw row 2 value in
                ' hundredths.
                Throw New Exception("Feil i oppdatering av ordre " & aMyOrders(0, iArrayOrderCounter) & " - BELØPSAVVIK" & vbCrLf & "Beløp i ordremodul er: " & oExistingOrder.TotalAmount.ToString & vbCrLf & "Beløp på betaling er: " & aMyOrders(2, iArrayOrderCounter))
            End If
        ElseIf oExistingOrder.StateCode = 5 Then

            ' Reached only with bUpdateTheOrder True, because a False flag always takes the first
            ' branch.
            If bShowMessage Then
                MsgBox("Orderen er ikke åpen. Statuscode = 5")
            End If

            'The order is already paid by another process
            If bLog Then
                oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                oBabelLog.AddLogEvent("Orderen " & aMyOrders(0, iArrayOrderCounter) & " er ikke åpen? Statuscode = 5", vbLog.vbLogging.enumLogLevel.Normal)
            End If

            ' A state 5 order is reconciled only when its TotalPaid equals the row 2 payment
            ' divided by 100, compared exactly. Example: a TotalPaid of 1250 matches row 2 at
            ' 125000, while 1250.01 ends in the exception below.
            If oExistingOrder.TotalPaid = CDbl(aMyOrders(2, iArrayOrderCounter)) / 100 Then
                oPaymentPaidByBaOrCard.Id = oExistingOrder.Id
                oPaymentPaidByBaOrCard.PaymentReceived = (Left(aMyOrders(3, iArrayOrderCounter), 4) & "-" & Mid(aMyOrders(3, iArrayOrderCounter), 5, 2) & "-" & Right(aMyOrders(3, iArrayOrderCounter), 2))
                oPaymentPaidByBaOrCard.PelnoVikId = CLng(aMyOrders(4, iArrayOrderCounter))
                oPaymentPaidByBaOrCard.PelnoVikIdDate = Format(Date.Today, "yyyy-MM-dd")
                ' Adds this order's card fee, in hundredths, to the running CardFee total before
                ' the request is sent, so it is counted even if the PUT below fails.
                Me.nCardFee += oExistingOrder.PaymentFee * 100

                'Collect all articles that has been paid in the same batch
                For Each oExternalPayable In oExistingOrder.ReadOrderPayables

                    ' Unlike the BT path, every payable of the order is counted here, with no
                    ' ORDERPAYABLE filter, using the same add-or-append scheme on aArticles.
                    For Each oArticle In oExternalPayable.ReadOrderPayableItems
                        bArticleItemExists = False
                        If aArticles Is Nothing Then
                            bArticleItemExists = False
                        Else
                            For Jx = 0 To aArticles.GetUpperBound(1)
                                If aArticles(0, Jx) = oArticle.FeeCode Then
                                    aArticles(1, Jx) = aArticles(1, Jx) + CDbl(oArticle.Amount)
                                    bArticleItemExists = True
                                    Exit For
                                End If
                            Next Jx
                        End If
                        If bArticleItemExists = False Then
                            If aArticles Is Nothing Then
                                ReDim aArticles(1, 0)
                            Else
                                ReDim Preserve aArticles(1, aArticles.GetUpperBound(1) + 1)
                            End If
                            aArticles(0, Jx) = oArticle.FeeCode
                            aArticles(1, Jx) = CDbl(oArticle.Amount)
                        End If

                    Next
                Next

                ' This PUT to orders/Orders/BAcard is the only request sent for state 5. Its body
                ' carries the order id, the payment date, today's date and the PelnoVik id, which
                ' CLng converts from row 4.
                If bUpdateTheOrder Then
                    If bShowMessage Then
                        MsgBox("Skal kjøre oClient.PutAsJsonAsync(orders/Orders/BAcard")
                    End If
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                        oBabelLog.AddLogEvent("Statecode = 5 - Skal kjøre PutAsJsonAsync(orders/Orders/BAcard, #OrderToReconcilePaidByBaOrCard#).Result", vbLog.vbLogging.enumLogLevel.Normal)
                    End If
                    If bLog Then
                        oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                        oBabelLog.AddLogEvent("Parameter #OrderToReconcilePaidByBaOrCard# inneholder: " & oPaymentPaidByBaOrCard.ToString, vbLog.vbLogging.enumLogLevel.Normal)
                    End If

                    If bLog Then
                        sMessage = ""
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcilePaidByBaOrCard.AcceptedDevience", oPaymentPaidByBaOrCard.AcceptedDevience)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcilePaidByBaOrCard.PelnoVikId", oPaymentPaidByBaOrCard.PelnoVikId)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcilePaidByBaOrCard.PelnoVikIdDate", oPaymentPaidByBaOrCard.PelnoVikIdDate)

                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcilePaidByBaOrCard.Id", oPaymentPaidByBaOrCard.Id)

                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcilePaidByBaOrCard.PaymentReceived", oPaymentPaidByBaOrCard.PaymentReceived)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcilePaidByBaOrCard.Reimbursement", oPaymentPaidByBaOrCard.Reimbursement)
                        sMessage = sMessage & vbCrLf & ConvertoObjectToString("OrderToReconcilePaidByBaOrCard.Rounding", oPaymentPaidByBaOrCard.Rounding)

                        sMessage = sMessage & vbCrLf & "END"

                        oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                        oBabelLog.AddLogEvent("Parameter #OrderToReconcilePaidByBaOrCard# inneholder objekt av typen Orders.Contracts.OrderToReconcilePaidByBaOrCard: " & vbCrLf & sMessage, vbLog.vbLogging.enumLogLevel.Normal)
                    End If

                    bErrorAskingEndPoint = True
                    oResponse = oClient.PutAsJsonAsync("orders/Orders/BAcard", oPaymentPaidByBaOrCard).Result
                    If bShowMessage Then
                        MsgBox("Statuskode: " & oResponse.StatusCode.ToString)
                    End If
                    If oResponse.IsSuccessStatusCode Then
                        'OK, order is paid
                        If bLog Then
                            oBabelLog.Heading = "Ordremodul: "
                            oBabelLog.AddLogEvent("Vellykket kjøring av orders/Orders/BAcard, #OrderToReconcilePaidByBaOrCard#)" & vbCrLf &
                                                  "Returstatuskode: " & oResponse.StatusCode.ToString, vbLog.vbLogging.enumLogLevel.Normal)
                        End If
                    Else
                        If bLog Then
                            oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                            oBabelLog.AddLogEvent("Fått feil ved kjøring av orders/Orders/BAcard, #OrderToReconcilePaidByBaOrCard#" & vbCrLf &
                                                  "Returstatuskode: " & oResponse.StatusCode.ToString & vbCrLf &
                                                  "Skal forsøke å hente ut flere detaljer via ValidationError.", vbLog.vbLogging.enumLogLevel.Normal)
                        End If
                        oValidationError = oResponse.Content.ReadAsAsync(Of ValidationError)().Result
                        Throw New Exception("Feil etter orders/Orders/BAcard, #OrderToReconcilePaidByBaOrCard#." & vbCrLf &
                                            "Feilkode " & oResponse.StatusCode.ToString & " Feilmelding " & oValidationError.Message)

                    End If
                    bErrorAskingEndPoint = False
                End If
            Else
                ' A paid total that differs from the payment stops the run, and the message
                ' reports the order's RefNr and both amounts.
                Throw New Exception("UpdateOrderAsPaid - kortinnbetalinger" & vbCrLf &
                                    "Innbetalt beløp på ordre stemmer ikke overens med betalt beløp på orderen." & vbCrLf &
                                    "Ordrenr: " & oExistingOrder.RefNr & vbCrLf &
                                    "Beløp ordre: " & CDbl(oExistingOrder.TotalPaid).ToString &
                                    "Beløp betalt: " & aMyOrders(2, iArrayOrderCounter))
            End If
        Else
            ' Any other state, with an update requested, is logged and passed over, and the
            ' function still returns True.
            If bShowMessage Then
                MsgBox("Ordre er ikke åpen. Ukjent statuskode.")
            End If
            If bLog Then
                oBabelLog.Heading = "Ordremodul - UpdateOrderAsPaid: "
                oBabelLog.AddLogEvent("Ordre er ikke åpen. Ukjent statuskode.", vbLog.vbLogging.enumLogLevel.Normal)
            End If
        End If

        oExistingOrder = Nothing
        oResponse = Nothing
        newOrderToReconcile = Nothing
        oPayableToReconcile = Nothing
        oArticleToReconcile = Nothing
        Return True
    End Function
#End Region

#Region "Convert"
    ''' <summary>
    ''' Formats one log line as name = value, with Nothing printed as #NOTHING#. When CStr cannot
    ''' convert the value, the line carries the value's ToString and the conversion error instead,
    ''' so a failed conversion does not stop the caller from building its log text.
    ''' </summary>
    Friend Function ConvertoObjectToString(ByVal sProperty As String, ByVal oValue As Object) As String
        Dim sReturnValue As String
        sReturnValue = ""

        Try

            If oValue Is Nothing Then
                oValue = "#NOTHING#"
            End If

            sReturnValue = sProperty & " = "
            sReturnValue = sReturnValue & CStr(oValue)
        Catch ex As Exception
            sReturnValue = " #ERROR# " & " Egenskap: " & sProperty & " " & " Verdi: " & oValue.ToString & vbCrLf & "Feilmelding: " & ex.Message
        End Try

        Return sReturnValue
    End Function
    ''' <summary>
    ''' Turns yyyyMMdd text into a Date by position, so 20240315 gives 15 March 2024. DateSerial
    ''' carries out-of-range parts into the next unit, so 20241301 gives 1 January 2025, and a
    ''' non-numeric part makes CInt throw.
    ''' </summary>
    Private Function StringToDate(ByRef sString As String) As Date
        Dim Datoen As Date

        Datoen = DateSerial(CInt(Left(sString, 4)), CInt(Mid(sString, 5, 2)), CInt(Right(sString, 2)))
        StringToDate = Datoen
    End Function
#End Region

End Class
