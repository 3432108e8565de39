''' <summary>
''' Wraps an optional X509Certificate2 for display and lookup: the parameterless constructor leaves
''' it Nothing, and the other constructor stores the given certificate. ToString gives an empty
''' string without a certificate. Otherwise it gives the subject followed by the expiration date,
''' and a subject longer than 70 characters is cut to 67 plus "...", so a 75-character subject shows
''' as 70 characters. SerialNumber falls back to "0".
''' </summary>
Public Class CertificateWrapper

    Private _cert As System.Security.Cryptography.X509Certificates.X509Certificate2

    Public ReadOnly Property Certificate() As System.Security.Cryptography.X509Certificates.X509Certificate2
        Get
            Return _cert
        End Get
    End Property

    ' Used for initialize a new instance
    Public Sub New()

    End Sub

    ' Used to create a cached instance with an existing certificate
    Public Sub New(ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate2)
        _cert = cert
    End Sub

    Public Overrides Function ToString() As String
        If _cert Is Nothing Then
            Return String.Empty
        Else
            Dim name As String = _cert.Subject
            If name.Length > 70 Then
                name = name.Substring(0, 67) & "..."
            End If

            Return String.Format("{0} [Expires: {1}]", name, _cert.GetExpirationDateString())
        End If
    End Function

    Public ReadOnly Property SerialNumber() As String
        Get
            If _cert Is Nothing Then
                Return "0"
            Else
                Return _cert.SerialNumber
            End If
        End Get
    End Property
End Class
