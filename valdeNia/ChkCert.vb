' When ChkCert is constructed it looks for a certificate by a fixed issuer name, first in the
' local machine store and then in the current user store. The first match is exposed through CtrW,
' which stays Nothing when neither store holds one.
Imports System.Security.Cryptography
Imports System.Security

Class ChkCert

    Public CtrW As CertificateWrapper

    Public Sub New()

        Certificate()

    End Sub

    Private Sub Certificate()

        Dim store As New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreLocation.LocalMachine)

        store.Open(X509Certificates.OpenFlags.OpenExistingOnly)
        Dim collection As X509Certificates.X509Certificate2Collection
        ' The third argument True makes Find return only certificates that pass validation.
        collection = store.Certificates.Find(System.Security.Cryptography.X509Certificates.X509FindType.FindByIssuerName, "XLEDGER.NET", True)

        If collection.Count = 0 Then
            store.Close()
            ' try with CurrentUser
            store = New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
            store.Open(X509Certificates.OpenFlags.OpenExistingOnly)
            collection = store.Certificates.Find(System.Security.Cryptography.X509Certificates.X509FindType.FindByIssuerName, "XLEDGER.NET", True)

        End If

        store.Close()

        Try
            ' With an empty collection Item(0) throws, and the catch leaves CtrW as Nothing
            ' instead of failing the constructor.
            CtrW = New CertificateWrapper(collection.Item(0))

        Catch ex As System.Exception

        End Try

    End Sub

End Class
