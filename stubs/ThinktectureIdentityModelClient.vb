' Stand-in for Thinktecture.IdentityModel.Client (an OAuth2 client library not served here): the
' members that BB_Special.EvdemexUpdate calls. It makes the real token request, a resource owner
' password grant posted as a form to the token endpoint, with the client id and secret sent as
' Basic authentication.
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace Thinktecture.IdentityModel.Client

    Public Class OAuth2Client

        Public Enum ClientAuthenticationStyle
            BasicAuthentication
        End Enum

        Private oAddress As Uri
        Private sClientId As String
        Private sClientSecret As String

        Public Sub New(ByVal address As Uri, ByVal clientId As String, ByVal clientSecret As String, ByVal style As ClientAuthenticationStyle)
            oAddress = address
            sClientId = clientId
            sClientSecret = clientSecret
        End Sub

        Public Async Function RequestResourceOwnerPasswordAsync(ByVal userName As String, ByVal password As String, ByVal scope As String) As Task(Of TokenResponse)
            Dim aFields As New Dictionary(Of String, String)
            aFields.Add("grant_type", "password")
            aFields.Add("username", userName)
            aFields.Add("password", password)
            aFields.Add("scope", scope)
            Using oHttp As New HttpClient
                Dim sCredentials As String = WebUtility.UrlEncode(sClientId) & ":" & WebUtility.UrlEncode(sClientSecret)
                oHttp.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(sCredentials)))
                Dim oResponse As HttpResponseMessage = Await oHttp.PostAsync(oAddress, New FormUrlEncodedContent(aFields))
                Return New TokenResponse(oResponse.StatusCode, Await oResponse.Content.ReadAsStringAsync())
            End Using
        End Function

    End Class

    ''' <summary>The answer of the token endpoint: the access token, or the HTTP status of a refusal (0 when none).</summary>
    Public Class TokenResponse

        Private sAccessToken As String
        Private iHttpErrorStatusCode As HttpStatusCode = 0

        Public Sub New(ByVal iStatus As HttpStatusCode, ByVal sRaw As String)
            If iStatus = HttpStatusCode.OK Then
                sAccessToken = CStr(Newtonsoft.Json.Linq.JObject.Parse(sRaw)("access_token"))
            Else
                iHttpErrorStatusCode = iStatus
            End If
        End Sub

        Public ReadOnly Property AccessToken() As String
            Get
                Return sAccessToken
            End Get
        End Property

        Public ReadOnly Property HttpErrorStatusCode() As HttpStatusCode
            Get
                Return iHttpErrorStatusCode
            End Get
        End Property

    End Class

    Public Module HttpClientExtensions

        <Extension()>
        Public Sub SetBearerToken(ByVal client As HttpClient, ByVal token As String)
            client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Bearer", token)
        End Sub

    End Module

End Namespace
