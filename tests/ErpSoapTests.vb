Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Org.BouncyCastle.Asn1.X509
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Generators
Imports Org.BouncyCastle.Crypto.Operators
Imports Org.BouncyCastle.Crypto.Parameters
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.X509.Extension
Imports Xunit

''' <summary>
''' The DAL's SOAP lookups over HTTPS, against the stand-in of stubs/Servers at the ERP_SoapServer
''' address of tests/app.config: XLedger's (company ZalriTec, through the config's client endpoints)
''' and the NAV page of the EvriTor companies (the profile's Url=). The server's certificate and
''' XLedger's client certificate come from a certificate authority that the test makes and trusts.
''' </summary>
Public Class ErpSoapTests
    Implements IDisposable

    Private ReadOnly oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly oAuthority As New TestAuthority
    Private ReadOnly oServer As Servers.ErpSoapServer

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("nb-NO")
        oServer = New Servers.ErpSoapServer("pelnovik", "erp-secret", oAuthority.ServerCertificate(), oAuthority.Certificate)
        oServer.Start(ConfigurationManager.AppSettings("ERP_SoapServer"))
        oServer.Add(New Servers.ErpRestServer.Entry With {.Name = "Fjordkraft AS", .CustomerNo = "C100", .DocumentNo = "10023",
            .Amount = 1250.5D, .CurrencyCode = "NOK", .Address = "Kaigata 3", .City = "Bergen", .PostCode = "5016",
            .Reference = "0001002300", .DueDate = New Date(2024, 3, 15)})
        oServer.Add(New Servers.ErpRestServer.Entry With {.Name = "Havbruk AS", .CustomerNo = "C200", .DocumentNo = "10024",
            .Amount = 300D, .DueDate = New Date(2024, 3, 20)})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oServer.Stop()
        oAuthority.Dispose()
        Threading.Thread.CurrentThread.CurrentCulture = oCulture
    End Sub

    Private Shared Function Row(ByVal oDal As valdeNia.DAL) As String
        Assert.True(oDal.Reader_ReadRecord())
        Return String.Join(" ", From s In {"InvoiceNo", "Amount", "CustomerNo", "Name"} Select oDal.Reader_GetString("BBRET_" & s))
    End Function

    ' The client certificate that the lookup finds in the user's store (its issuer named as
    ' XLedger's, and valid) is the one the export service takes.
    <Fact>
    Public Sub XLedgerLookup_FindsTheOpenTransactionOfTheInvoiceNo()
        oAuthority.AddClientCertificate()
        Dim oDal As valdeNia.DAL = ErpTests.NewERPDal("PWD=erp-secret;Company=ZalriTec")
        oDal.SQL = "GetCustomerTransactionsData,""InvoiceNo"",""10023"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.Equal("10023 125050 C100 Fjordkraft AS", Row(oDal))
        Assert.False(oDal.Reader_ReadRecord())
    End Sub

    Private Shared Function NavDal(ByVal sCompany As String) As valdeNia.DAL
        Return ErpTests.NewERPDal("Url=" & ConfigurationManager.AppSettings("ERP_SoapServer") & "/WS/Page/BB_GetInvoiceItems;PWD=erp-secret;Company=" & sCompany)
    End Function

    <Fact>
    Public Sub NavLookup_FindsTheInvoiceOfTheCustomersName()
        Dim oDal As valdeNia.DAL = NavDal("EvriTor_BCNY")
        oDal.SQL = "BBGet_InvoiceItems,""Customer_Name"",""Fjordkraft AS"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.Equal("10023 125050 C100 Fjordkraft AS", Row(oDal))
        Assert.False(oDal.Reader_ReadRecord())
    End Sub

    ' The US company's connector: an invoice without currency is in dollars.
    <Fact>
    Public Sub NavUsLookup_FindsTheInvoiceOfTheDocumentNo()
        Dim oDal As valdeNia.DAL = NavDal("EvriTor US")
        oDal.SQL = "BBGet_InvoiceItems,""Document_No"",""10024"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.Equal("10024 30000 C200 Havbruk AS", Row(oDal))
        Assert.Equal("USD", oDal.Reader_GetString("BBRET_Currency"))
        Assert.False(oDal.Reader_ReadRecord())
    End Sub

End Class

''' <summary>
''' A certificate authority made for one test, named as XLedger's (the name its client looks for),
''' and trusted, while the test runs, in Mono's store of the user's trusted roots (the one that
''' cert-sync --user fills, and that Mono's TLS and certificate checks read). It issues the server's
''' certificate for 127.0.0.1 and a client certificate.
''' </summary>
Friend Class TestAuthority
    Implements IDisposable

    Private Shared ReadOnly oRandom As New SecureRandom
    Private ReadOnly oKeys As AsymmetricCipherKeyPair = NewKeys()
    Private ReadOnly sName As String = "CN=XLEDGER.NET test authority " & Guid.NewGuid.ToString("N")
    Friend ReadOnly Certificate As X509Certificate2
    Private ReadOnly oTrust As Object
    Private ReadOnly oTrusted As Object
    Private oClient As X509Certificate2
    Private oClientKey As RSACryptoServiceProvider

    Friend Sub New()
        Dim aCertificate() As Byte = Issue(sName, oKeys, Nothing).GetEncoded()
        Certificate = New X509Certificate2(aCertificate)
        oTrusted = MonoCertificate(aCertificate)
        oTrust = Type.GetType("Mono.Security.X509.X509StoreManager, Mono.Security").GetProperty("NewCurrentUser").GetValue(Nothing).TrustedRoot
        oTrust.Import(oTrusted)
    End Sub

    Private Shared Function MonoCertificate(ByVal aCertificate() As Byte) As Object
        Return Activator.CreateInstance(Type.GetType("Mono.Security.X509.X509Certificate, Mono.Security"), New Object() {aCertificate})
    End Function

    Private Shared Function NewKeys() As AsymmetricCipherKeyPair
        Dim oGenerator As New RsaKeyPairGenerator
        oGenerator.Init(New KeyGenerationParameters(oRandom, 2048))
        Return oGenerator.GenerateKeyPair()
    End Function

    ' A certificate of the authority for the subject's keys (the authority's own when oPurpose is
    ' Nothing), for the IP address given.
    Private Function Issue(ByVal sSubject As String, ByVal oSubjectKeys As AsymmetricCipherKeyPair, ByVal oPurpose As KeyPurposeID, Optional ByVal sAddress As String = Nothing) As Org.BouncyCastle.X509.X509Certificate
        Dim oGenerator As New Org.BouncyCastle.X509.X509V3CertificateGenerator
        oGenerator.SetSerialNumber(Org.BouncyCastle.Math.BigInteger.ValueOf(Date.UtcNow.Ticks))
        oGenerator.SetIssuerDN(New X509Name(sName))
        oGenerator.SetSubjectDN(New X509Name(sSubject))
        oGenerator.SetNotBefore(Date.UtcNow.AddDays(-1))
        oGenerator.SetNotAfter(Date.UtcNow.AddDays(1))
        oGenerator.SetPublicKey(oSubjectKeys.Public)
        oGenerator.AddExtension(X509Extensions.BasicConstraints, True, New BasicConstraints(oPurpose Is Nothing))
        oGenerator.AddExtension(X509Extensions.SubjectKeyIdentifier, False, X509ExtensionUtilities.CreateSubjectKeyIdentifier(oSubjectKeys.Public))
        If oPurpose Is Nothing Then
            oGenerator.AddExtension(X509Extensions.KeyUsage, True, New KeyUsage(KeyUsage.KeyCertSign Or KeyUsage.CrlSign))
        Else
            oGenerator.AddExtension(X509Extensions.AuthorityKeyIdentifier, False, X509ExtensionUtilities.CreateAuthorityKeyIdentifier(oKeys.Public))
            oGenerator.AddExtension(X509Extensions.KeyUsage, True, New KeyUsage(KeyUsage.DigitalSignature Or KeyUsage.KeyEncipherment))
            oGenerator.AddExtension(X509Extensions.ExtendedKeyUsage, False, New ExtendedKeyUsage(oPurpose))
        End If
        If sAddress IsNot Nothing Then
            oGenerator.AddExtension(X509Extensions.SubjectAlternativeName, False, New GeneralNames(New GeneralName(GeneralName.IPAddress, sAddress)))
        End If
        Return oGenerator.Generate(New Asn1SignatureFactory("SHA256WithRSA", oKeys.Private, oRandom))
    End Function

    ''' <summary>The server's certificate for 127.0.0.1, with its key.</summary>
    Friend Function ServerCertificate() As X509Certificate2
        Dim oServerKeys As AsymmetricCipherKeyPair = NewKeys()
        Dim oStore As Org.BouncyCastle.Pkcs.Pkcs12Store = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build()
        oStore.SetKeyEntry("server", New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(oServerKeys.Private),
            {New Org.BouncyCastle.Pkcs.X509CertificateEntry(Issue("CN=127.0.0.1", oServerKeys, KeyPurposeID.id_kp_serverAuth, "127.0.0.1"))})
        Using oPfx As New System.IO.MemoryStream
            oStore.Save(oPfx, "server".ToCharArray(), oRandom)
            Return New X509Certificate2(oPfx.ToArray(), "server")
        End Using
    End Function

    ''' <summary>
    ''' A client certificate in the user's personal store, its key kept where Mono's store looks for
    ''' it (the key container named by the certificate's hash); and the machine's personal store,
    ''' which the client opens first, made where Mono has none.
    ''' </summary>
    Friend Sub AddClientCertificate()
        ' Mono's TLS takes a client certificate's key only when each private number fills its place
        ' (a shorter one reaches its TLS library with a leading zero, which that refuses).
        Dim oClientKeys As AsymmetricCipherKeyPair
        Dim oNumbers As RsaPrivateCrtKeyParameters
        Do
            oClientKeys = NewKeys()
            oNumbers = CType(oClientKeys.Private, RsaPrivateCrtKeyParameters)
        Loop Until oNumbers.Exponent.BitLength > 2040 AndAlso oNumbers.DP.BitLength > 1016 AndAlso oNumbers.DQ.BitLength > 1016 AndAlso oNumbers.QInv.BitLength > 1016
        Dim aCertificate() As Byte = Issue("CN=PelnoVik client", oClientKeys, KeyPurposeID.id_kp_ClientAuth).GetEncoded()
        Using oMachine As New X509Store(StoreLocation.LocalMachine)
            oMachine.Open(OpenFlags.ReadWrite)
        End Using
        oClient = New X509Certificate2(aCertificate)
        Using oStore As New X509Store(StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.ReadWrite)
            oStore.Add(oClient)
        End Using
        oClientKey = New RSACryptoServiceProvider(New CspParameters With {.KeyContainerName = BitConverter.ToString(MonoCertificate(aCertificate).Hash).Replace("-", "")})
        oClientKey.ImportParameters(DotNetUtilities.ToRSAParameters(oNumbers))
        oClientKey.PersistKeyInCsp = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If oClient IsNot Nothing Then
            Using oStore As New X509Store(StoreLocation.CurrentUser)
                oStore.Open(OpenFlags.ReadWrite)
                oStore.Remove(oClient)
            End Using
            oClientKey.PersistKeyInCsp = False
            oClientKey.Clear()
        End If
        oTrust.Remove(oTrusted)
    End Sub

End Class
