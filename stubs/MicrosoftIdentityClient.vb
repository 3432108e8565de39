' Stand-in for the sign-in library Microsoft.Identity.Client (MSAL), a plain one: no identity
' platform is asked. It has the members that the core's DAL.Pelbevia_GetAccessToken calls; the
' access token it gives a client is its client id and secret ("id:secret" in Base64), from which
' the ERP's stand-in (stubs/Servers/ErpRestServer.vb) tells the right secret from a wrong one.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Threading.Tasks

Namespace Microsoft.Identity.Client

    Public Class ConfidentialClientApplicationBuilder

        Private sClientId As String
        Private sClientSecret As String

        Public Shared Function Create(ByVal clientId As String) As ConfidentialClientApplicationBuilder
            Return New ConfidentialClientApplicationBuilder With {.sClientId = clientId}
        End Function

        Public Function WithClientSecret(ByVal clientSecret As String) As ConfidentialClientApplicationBuilder
            sClientSecret = clientSecret
            Return Me
        End Function

        Public Function WithAuthority(ByVal authorityUri As Uri, ByVal validateAuthority As Boolean) As ConfidentialClientApplicationBuilder
            Return Me
        End Function

        Public Function WithRedirectUri(ByVal redirectUri As String) As ConfidentialClientApplicationBuilder
            Return Me
        End Function

        Public Function Build() As ConfidentialClientApplication
            Return New ConfidentialClientApplication(sClientId, sClientSecret)
        End Function

    End Class

    Public Class ConfidentialClientApplication

        Private sToken As String

        Friend Sub New(ByVal sClientId As String, ByVal sClientSecret As String)
            sToken = Convert.ToBase64String(Encoding.UTF8.GetBytes(sClientId & ":" & sClientSecret))
        End Sub

        Public Function AcquireTokenForClient(ByVal scopes As IEnumerable(Of String)) As AcquireTokenForClientParameterBuilder
            Return New AcquireTokenForClientParameterBuilder(sToken)
        End Function

    End Class

    Public Class AcquireTokenForClientParameterBuilder

        Private sToken As String

        Friend Sub New(ByVal sAccessToken As String)
            sToken = sAccessToken
        End Sub

        Public Function ExecuteAsync() As Task(Of AuthenticationResult)
            Return Task.FromResult(New AuthenticationResult(sToken))
        End Function

    End Class

    Public Class AuthenticationResult

        Private sToken As String

        Friend Sub New(ByVal sAccessToken As String)
            sToken = sAccessToken
        End Sub

        Public ReadOnly Property AccessToken() As String
            Get
                Return sToken
            End Get
        End Property

    End Class

End Namespace
