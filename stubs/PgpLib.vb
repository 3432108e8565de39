' Stand-in for the DidiSoft.Pgp library (OpenPGP, not served): the members that the parts call,
' handing on to BouncyCastle, so that files are really encrypted and signed. The key store is a
' file of OpenPGP key rings (public, then secret), kept in the order they were imported; its
' password is not used, the secret keys keep their own.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports Org.BouncyCastle.Bcpg
Imports Org.BouncyCastle.Bcpg.OpenPgp
Imports Org.BouncyCastle.Security

Namespace DidiSoft.Pgp

    ' The values are OpenPGP's own algorithm numbers (RFC 4880).
    Public Enum CypherAlgorithm
        AES_256 = 9
    End Enum

    Public Enum HashAlgorithm
        SHA256 = 8
    End Enum

    Public Enum CompressionAlgorithm
        UNCOMPRESSED = 0
        ZIP = 1
    End Enum

    Public Class KeyPairInformation
    End Class

    Public Class KeyStore

        Private ReadOnly sFile As String
        Private ReadOnly aPublic As New List(Of PgpPublicKeyRing)
        Private ReadOnly aSecret As New List(Of PgpSecretKeyRing)

        ' Opens the key store file, or starts an empty one that is written on the first import.
        Public Sub New(ByVal fileName As String, ByVal password As String)
            sFile = fileName
            If File.Exists(sFile) Then
                Using oStream As Stream = File.OpenRead(sFile)
                    AddRings(oStream)
                End Using
            End If
        End Sub

        ' A file of one or more keys, armored or binary.
        Public Function ImportPublicKey(ByVal keyFile As String) As KeyPairInformation
            Return Import(keyFile)
        End Function

        Public Function ImportPrivateKey(ByVal keyFile As String) As KeyPairInformation
            Return Import(keyFile)
        End Function

        Private Function Import(ByVal keyFile As String) As KeyPairInformation
            Dim iCount As Integer
            Using oStream As Stream = File.OpenRead(keyFile)
                iCount = AddRings(oStream)
            End Using
            If iCount = 0 Then Throw New PgpException("No key in " & keyFile)
            Save()
            Return New KeyPairInformation()
        End Function

        ' The armored public key ring of the key for userId.
        Public Function ExportPublicKeyAsString(ByVal userId As String) As String
            Dim oBuffer As New MemoryStream()
            Using oArmor As New ArmoredOutputStream(oBuffer)
                PublicRing(userId).Encode(oArmor)
            End Using
            Return Encoding.ASCII.GetString(oBuffer.ToArray())
        End Function

        ' The last imported encryption key whose user id holds userId ("" fits any).
        Friend Function EncryptionKey(ByVal userId As String) As PgpPublicKey
            Dim oKey As PgpPublicKey = PublicRing(userId).GetPublicKeys().LastOrDefault(Function(k) k.IsEncryptionKey)
            If oKey Is Nothing Then Throw New PgpException("No encryption key for " & userId)
            Return oKey
        End Function

        Friend Function SigningKey(ByVal userId As String) As PgpSecretKey
            For i As Integer = aSecret.Count - 1 To 0 Step -1
                If Fits(aSecret(i).GetPublicKey(), userId) Then
                    Dim oKey As PgpSecretKey = aSecret(i).GetSecretKeys().FirstOrDefault(Function(k) k.IsSigningKey)
                    If oKey IsNot Nothing Then Return oKey
                End If
            Next
            Throw New PgpException("No private key for " & userId)
        End Function

        Private Function PublicRing(ByVal userId As String) As PgpPublicKeyRing
            For i As Integer = aPublic.Count - 1 To 0 Step -1
                If Fits(aPublic(i).GetPublicKey(), userId) Then Return aPublic(i)
            Next
            Throw New PgpException("No public key for " & userId)
        End Function

        Private Shared Function Fits(ByVal oKey As PgpPublicKey, ByVal userId As String) As Boolean
            Return oKey.GetUserIds().Any(Function(u) u.IndexOf(userId, StringComparison.OrdinalIgnoreCase) >= 0)
        End Function

        ' A key ring read again replaces the earlier copy and counts as the newest. A secret key
        ' ring brings its public keys too.
        Private Function AddRings(ByVal oStream As Stream) As Integer
            Dim iCount As Integer
            Dim oFactory As New PgpObjectFactory(PgpUtilities.GetDecoderStream(oStream))
            Dim oObject As PgpObject = oFactory.NextPgpObject()
            Do While oObject IsNot Nothing
                If TypeOf oObject Is PgpSecretKeyRing Then
                    Dim oSecret As PgpSecretKeyRing = oObject
                    aSecret.RemoveAll(Function(r) r.GetPublicKey().KeyId = oSecret.GetPublicKey().KeyId)
                    aSecret.Add(oSecret)
                    oObject = New PgpPublicKeyRing(oSecret.GetPublicKeys().Select(Function(k) k.GetEncoded()).SelectMany(Function(b) b).ToArray())
                End If
                If TypeOf oObject Is PgpPublicKeyRing Then
                    Dim oPublic As PgpPublicKeyRing = oObject
                    aPublic.RemoveAll(Function(r) r.GetPublicKey().KeyId = oPublic.GetPublicKey().KeyId)
                    aPublic.Add(oPublic)
                    iCount += 1
                End If
                oObject = oFactory.NextPgpObject()
            Loop
            Return iCount
        End Function

        Private Sub Save()
            Using oStream As Stream = File.Create(sFile)
                For Each oRing As PgpPublicKeyRing In aPublic
                    oRing.Encode(oStream)
                Next
                For Each oRing As PgpSecretKeyRing In aSecret
                    oRing.Encode(oStream)
                Next
            End Using
        End Sub

    End Class

    Public Class PGPLib

        Public Property Cypher As CypherAlgorithm = CypherAlgorithm.AES_256
        Public Property Hash As HashAlgorithm = HashAlgorithm.SHA256
        Public Property Compression As CompressionAlgorithm = CompressionAlgorithm.ZIP

        ' Encrypts dataFile for the public key of userId in keyStore, as one OpenPGP message.
        Public Sub EncryptFile(ByVal dataFile As String, ByVal keyStore As KeyStore, ByVal userId As String, ByVal outputFile As String, ByVal asciiArmor As Boolean, ByVal withIntegrityCheck As Boolean)
            Dim oGenerator As New PgpEncryptedDataGenerator(CType(Cypher, SymmetricKeyAlgorithmTag), withIntegrityCheck, New SecureRandom())
            oGenerator.AddMethod(keyStore.EncryptionKey(userId))
            WriteMessage(outputFile, asciiArmor,
                         Sub(oOut)
                             Using oEncrypted As Stream = oGenerator.Open(oOut, New Byte(65535) {})
                                 WriteCompressed(oEncrypted, dataFile, Nothing)
                             End Using
                         End Sub)
        End Sub

        ' Signs dataFile with the private key of userId in keyStore: the file's content and its
        ' signature in one OpenPGP message.
        Public Sub SignFile(ByVal dataFile As String, ByVal keyStore As KeyStore, ByVal userId As String, ByVal privateKeyPassword As String, ByVal outputFile As String, ByVal asciiArmor As Boolean)
            Dim oKey As PgpSecretKey = keyStore.SigningKey(userId)
            Dim oSigner As New PgpSignatureGenerator(oKey.PublicKey.Algorithm, CType(Hash, HashAlgorithmTag))
            oSigner.InitSign(PgpSignature.BinaryDocument, oKey.ExtractPrivateKey(privateKeyPassword.ToCharArray()))
            Dim oSubpackets As New PgpSignatureSubpacketGenerator()
            oSubpackets.AddSignerUserId(False, oKey.PublicKey.GetUserIds().FirstOrDefault())
            oSigner.SetHashedSubpackets(oSubpackets.Generate())
            WriteMessage(outputFile, asciiArmor, Sub(oOut) WriteCompressed(oOut, dataFile, oSigner))
        End Sub

        Private Shared Sub WriteMessage(ByVal outputFile As String, ByVal asciiArmor As Boolean, ByVal WriteBody As Action(Of Stream))
            Using oFile As Stream = File.Create(outputFile)
                If asciiArmor Then
                    Using oArmor As New ArmoredOutputStream(oFile)
                        WriteBody(oArmor)
                    End Using
                Else
                    WriteBody(oFile)
                End If
            End Using
        End Sub

        ' The file as a literal data packet inside a compressed one, with the one-pass signature
        ' before it and the signature after it when oSigner is given.
        Private Sub WriteCompressed(ByVal oOut As Stream, ByVal dataFile As String, ByVal oSigner As PgpSignatureGenerator)
            Dim oCompressor As New PgpCompressedDataGenerator(CType(Compression, CompressionAlgorithmTag))
            Using oCompressed As Stream = oCompressor.Open(oOut)
                If oSigner IsNot Nothing Then oSigner.GenerateOnePassVersion(False).Encode(oCompressed)
                Dim oInfo As New FileInfo(dataFile)
                Using oLiteral As Stream = New PgpLiteralDataGenerator().Open(oCompressed, PgpLiteralData.Binary, oInfo.Name, oInfo.Length, oInfo.LastWriteTimeUtc),
                      oData As Stream = oInfo.OpenRead()
                    Dim aBuffer(65535) As Byte
                    Dim iRead As Integer = oData.Read(aBuffer, 0, aBuffer.Length)
                    Do While iRead > 0
                        oLiteral.Write(aBuffer, 0, iRead)
                        If oSigner IsNot Nothing Then oSigner.Update(aBuffer, 0, iRead)
                        iRead = oData.Read(aBuffer, 0, aBuffer.Length)
                    Loop
                End Using
                If oSigner IsNot Nothing Then oSigner.Generate().Encode(oCompressed)
            End Using
        End Sub

    End Class

End Namespace
