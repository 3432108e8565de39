' Prepares outgoing files for transfer by encrypting or signing them in place. AddPGPSecurity does
' this with a PGP library, while AddSecureEnvelope and AddSecureEnvelope_SHA1 wrap a file's bytes
' as base64 in an ApplicationRequest XML document and sign it with XML-DSig, using a certificate
' from a file or from the Windows certificate stores. Each of these moves the input to a ".tmp"
' sibling first, so the original name is freed for the output, and the envelope methods stage the
' unsigned XML in a ".wrapped" sibling. The envelope methods hand the reloaded document to one of
' several SignXml variants, which differ in signature method, digest and transforms, and then add
' an X509 KeyInfo inside the appended Signature element. IsFileLocked and GetLockingProcesses,
' which runs an external handle tool through RunHandle, report files that cannot be moved.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.IO
Imports DidiSoft.Pgp
Imports System.Xml
Imports System.Security.Cryptography.Xml
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Configuration

Module vbSecurity

	''' <summary>
	''' Encrypts and/or signs one export file in place, chosen by secEncrypt and secSign on the file
	''' setup. Each step renames the current file to "&lt;name&gt;.tmp" and writes its PGP output
	''' back to the original name, so when both flags are set the final file is a signature over the
	''' already encrypted data. The input path comes from row 3 of aExportInformation for column
	''' iRun, or from FileNameIn1 when row 0 of that column equals 149; with Option Strict Off that
	''' comparison converts the string element.
	''' </summary>
	Public Function AddPGPSecurity(ByRef aExportInformation(,) As String, ByRef iRun As Short, ByRef oFilesetup As valdeNia.FileSetup) As Boolean
		Dim pgp As New PGPLib
		Dim sFilenameToPGP As String = ""
		Dim sNameTMP As String = ""
		Dim sNameTMP2 As String = ""
		Dim sNameEncrypted As String = ""
		Dim sNameSigned As String = ""

		' The keystore is opened from "local.keystore" relative to the current directory; the keys
		' imported below are added to this store before each PGP call reads it.
		Dim keys As New KeyStore("local.keystore", "KEYSTORE_PASSWORD_PLACEHOLDER")

		If aExportInformation(0, iRun) = 149 Then
			' ISO-file
			sFilenameToPGP = oFilesetup.FileNameIn1
		Else
			sFilenameToPGP = aExportInformation(3, iRun)
		End If

		' The temporary name is derived only when the source file is present; for a missing file
		' sNameTMP remains an empty string.
		If Dir(sFilenameToPGP, vbNormal) <> "" Then
			sNameTMP = sFilenameToPGP & ".tmp"
		End If

		If oFilesetup.secEncrypt = True Then

			' A leftover temp file is deleted first because Rename fails when the destination
			' already exists.
			If Dir(sNameTMP, vbNormal) <> "" Then
				Kill(sNameTMP)
			End If
			Rename(sFilenameToPGP, sNameTMP)
			keys.ImportPublicKey(oFilesetup.secFileNameBankPublicKey)
            ' Enum.Parse maps each setup string to the library enum by member name, so the
            ' configured text must match a member name exactly; an unknown value throws
            ' ArgumentException before any file is written. Option Strict Off lets the Object
            ' result be assigned without a cast.
            pgp.Cypher = System.Enum.Parse(GetType(CypherAlgorithm), oFilesetup.secCypher)
            pgp.Hash = System.Enum.Parse(GetType(DidiSoft.Pgp.HashAlgorithm), oFilesetup.secHash)
            pgp.Compression = System.Enum.Parse(GetType(CompressionAlgorithm), oFilesetup.secCompression)
            ' Reads the renamed temp file and writes the encrypted result under the original file
            ' name, for the public key just imported from secFileNameBankPublicKey.
            pgp.EncryptFile(sNameTMP, keys, "", sFilenameToPGP, True, False)
        End If

        If oFilesetup.secSign = True Then

            ' Signing repeats the rename, so its input is whatever the encryption step left at the
            ' original name; the temp file from the first step is removed here to make room.
            If Dir(sNameTMP, vbNormal) <> "" Then
                Kill(sNameTMP)
            End If
            Rename(sFilenameToPGP, sNameTMP)
            keys.ImportPrivateKey(oFilesetup.secOurPrivateKey) 'Our privatekey
            ' The private key file is imported into the same keystore, secUserID selects the
            ' signing key, and the passphrase is the stored secPassword passed through BBDecrypt.
            ' The signed output again replaces the original name.
            pgp.SignFile(sNameTMP, keys, oFilesetup.secUserID, BBDecrypt(oFilesetup.secPassword, 8197, False), sFilenameToPGP, False)
        End If


	End Function
	''' <summary>
	''' Builds a signed XML envelope around one file and writes it over sFilenameToCrypt, returning
	''' True when a certificate was found and False otherwise. The steps are: pick the certificate,
	''' warn about expiry, move the input to "&lt;name&gt;.tmp", build an ApplicationRequest holding
	''' the base64 content, save it as "&lt;name&gt;.wrapped", reload and sign it with
	''' SignXmlSHA256_FromSHA1, add an X509 KeyInfo, strip namespace declarations, and save. Because
	''' sFilenameToCrypt is ByRef, the recovery rename made below is visible to the caller.
	''' </summary>
	Public Function AddSecureEnvelope(ByRef sFilenameToCrypt As String, ByRef iRun As Short, ByRef oFilesetup As valdeNia.FileSetup, ByVal bSilent As Boolean, ByVal bLog As Boolean, ByVal oBabelLog As vbLog.vbLogging) As Boolean

		' Made 21.08.2011 due to Miderel
		' Tested with a client 05.09.2011
		Dim sNameTMP As String = ""
		Dim sNameTMP2 As String = ""
		Dim sNameEncrypted As String = ""
		Dim sNameSigned As String = ""

        Dim xmlDoc As New XmlDocument()
        Dim xmlElem As XmlElement
        Dim xmlElemInner As XmlElement
        Dim xmlComment As XmlComment
        Dim xmlNameSpace As String = ""
        Dim xmlNameSpaceInstance As String = ""
        Dim sTimeStamp As String = ""
        Dim sLibraryVersion As String = ""

        ' New 07.04.2017
        Dim oCertObj As X509Certificate2
        Dim bMyCert As Boolean = False
        Dim sCurrentPosition As String = ""

        sCurrentPosition = "At top for AddSecureEnvelope"

        sCurrentPosition = "Handles Certificate"
        ' New code 07.04.2017
        ' Uses a certificate delivered in the configurationfile, or
        ' It uses a certificate from the certificates store
        If System.IO.File.Exists(oFilesetup.secFileNamePublicKey) Then
            ' Load the certificate into an X509Certificate object.
            Dim certFile As String = oFilesetup.secFileNamePublicKey
            Dim certPassword As String = ""
            certPassword = BBDecrypt(oFilesetup.secPassword, 8197, False)
            ' The file must also hold the private key, since PrivateKey is used for signing later.
            ' Its password is the decrypted secPassword, and a wrong password makes the
            ' constructor throw a CryptographicException.
            oCertObj = New X509Certificate2(certFile, certPassword, X509KeyStorageFlags.Exportable)
            bMyCert = True
        Else
            Dim store As X509Store
            Dim i As X509Certificate2Enumerator

            ' Searches the current user's personal store first and takes the first certificate
            ' whose issuer distinguished name contains the fixed issuer text; the match is a
            ' case-sensitive substring test.
            store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadOnly)

            i = store.Certificates.GetEnumerator()
            While i.MoveNext
                ' oCertObj is assigned before the test, so after a failed search it holds the last
                ' certificate enumerated; only bMyCert decides whether it is used.
                oCertObj = i.Current
                If oCertObj.IssuerName.Name.IndexOf("Miderel Corporate") > -1 Then
                    bMyCert = True
                    Exit While
                End If
            End While
            store.Close()

            ' The local machine personal store is searched the same way, but only when the current
            ' user store gave no match.
            If Not bMyCert Then
                store = New X509Store(StoreName.My, StoreLocation.LocalMachine)
                store.Open(OpenFlags.ReadOnly)
                i = store.Certificates.GetEnumerator()
                While i.MoveNext
                    oCertObj = i.Current
                    If oCertObj.IssuerName.Name.IndexOf("Miderel Corporate") > -1 Then
                        bMyCert = True
                        Exit While
                    End If
                End While
                store.Close()
            End If
        End If
        ' End new code 07.04.2017

        If bMyCert Then

            ' Check if certificate is expired
            If DateDiff("d", CDate(Date.Today), oCertObj.NotAfter) < 0 Then
                ' DateDiff in days is negative once NotAfter lies before today, and the second
                ' branch covers 0 to 29 days left. For example, 20 days remaining shows the
                ' "expires soon" message. Both cases only warn, and the envelope is still built
                ' with that certificate.
                If Not bSilent Then
                    MsgBox("Sertifikatet er utløpt." & vbCrLf & "Utløpsdato: " & oCertObj.NotAfter, MsgBoxStyle.OkOnly)
                End If
                If bLog Then
                    oBabelLog.Heading = "PelnoVik Warning: Sertifikat"
                    oBabelLog.AddLogEvent("Sertifikatet er utløpt." & vbCrLf & "Utløpsdato: " & oCertObj.NotAfter, vbLog.vbLogEventTypeEnum.Warning)
                End If
            ElseIf DateDiff("d", CDate(Date.Today), oCertObj.NotAfter) < 30 Then
                If Not bSilent Then
                    MsgBox("Sertifikatet utløper snart." & vbCrLf & "Utløpsdato: " & oCertObj.NotAfter, MsgBoxStyle.OkOnly)
                End If
                If bLog Then
                    oBabelLog.Heading = "PelnoVik Warning: Sertifikat"
                    oBabelLog.AddLogEvent("Sertifikatet utløper snart." & vbCrLf & "Utløpsdato: " & oCertObj.NotAfter, vbLog.vbLogEventTypeEnum.Warning)
                End If
            End If

            sCurrentPosition = "Handles files"
            ' As in AddPGPSecurity, the temp name is set only when the input file exists.
            If Dir(sFilenameToCrypt, vbNormal) <> "" Then
                sNameTMP = sFilenameToCrypt & ".tmp"
            End If

            ' Removing an old temp file first lets the move below succeed, since File.Move throws
            ' when the destination already exists.
            If Dir(sNameTMP, vbNormal) <> "" Then
                Kill(sNameTMP)
            End If
            ' Test to check if the file is locked
            Dim sTestFileLock As String = ConfigurationSettings.AppSettings("TESTFILELOCK")
            ' Any non-empty TESTFILELOCK app setting turns on a diagnostic. A line is appended to
            ' test.txt in the startup folder, and IsFileLocked is called while that writer is
            ' still open, so the lock report and the handle-tool lookup can be exercised without a
            ' real export file.
            If Not EmptyString(sTestFileLock) Then
                Dim strPath As String = System.Windows.Forms.Application.StartupPath
                Dim sFile As String = strPath & "\test.txt"
                Dim sTesttext As String = "testingtesting"
                Dim oFs As StreamWriter
                oFs = My.Computer.FileSystem.OpenTextFileWriter(sFile, True, System.Text.Encoding.ASCII)
                oFs.WriteLine(sTesttext)
                If IsFileLocked(sFile) Then
                    Dim sLockingProcess As String = GetLockingProcesses(sFile, System.Windows.Forms.Application.StartupPath)
                    sLockingProcess = "Program locking the file: " & sLockingProcess
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Error: Fil låst"
                        oBabelLog.AddLogEvent("Filen er låst." & vbCrLf & sLockingProcess, vbLog.vbLogEventTypeEnum.Error)
                    End If
                End If
                ' The writer is closed only after the check, which keeps test.txt held open while
                ' IsFileLocked runs.
                oFs.Close()
            End If

            ' "normal" situation
            Dim sTestCopy As String = ""
            sTestCopy = ConfigurationSettings.AppSettings("COPYSECUREENVELOPEFILE")
            ' With COPYSECUREENVELOPEFILE set, a failed move falls back to copying. Without it,
            ' File.Move runs unguarded and any failure propagates out of this method.
            If Not EmptyString(sTestCopy) Then
                Try
                    ' IsFileLocked returns True for a locked or missing file; in that case no move
                    ' happens and no exception reaches the Catch.
                    If Not IsFileLocked(sFilenameToCrypt) Then
                        File.Move(sFilenameToCrypt, sNameTMP)
                    End If
                Catch ex As Exception
                    ' The names of locking processes come from the external handle tool and are
                    ' only written to the log.
                    Dim sLockingProcess As String = GetLockingProcesses(sFilenameToCrypt, System.Windows.Forms.Application.StartupPath)
                    sLockingProcess = "Program locking the file: " & sLockingProcess
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Error: Fil låst"
                        oBabelLog.AddLogEvent("Filen " & sFilenameToCrypt & " er låst." & vbCrLf & sLockingProcess, vbLog.vbLogEventTypeEnum.Error)
                    End If
                    ' The file is locked, so a copy is made and sent under a recovery name
                    File.Copy(sFilenameToCrypt, sNameTMP)
                    ' The envelope is then written to a new name: the original name plus ".", the
                    ' current second and ".RECOVERED". For a file pay.xml at second 7 this gives
                    ' pay.xml.7.RECOVERED. The parameter is ByRef, so the caller sees the new
                    ' name, and the locked original keeps its content.
                    sFilenameToCrypt = sFilenameToCrypt & "." & Second(Now()).ToString & ".RECOVERED"
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Error: Laget RECOVERY fil som kan sendes banken"
                        oBabelLog.AddLogEvent("Filen " & sFilenameToCrypt & " er laget for sending til bank. IKKE BRUK filen med ordinært filnavn !", vbLog.vbLogEventTypeEnum.Error)
                    End If
                End Try
            Else
                ' After this plain move the input no longer exists under its own name until the
                ' signed envelope is saved there.
                File.Move(sFilenameToCrypt, sNameTMP)
            End If

            sCurrentPosition = "Before adding elements to .wrapped filed"
            ' The request root is created without a namespace; the default and xsi namespace
            ' declarations are added to it as ordinary attributes.
            xmlElem = xmlDoc.CreateElement("ApplicationRequest")

            ' The version text is the ProductVersion of valdeNia.dll in the application folder,
            ' with each ".0." collapsed to "."; GetVersionInfo throws FileNotFoundException if the
            ' DLL is absent.
            sLibraryVersion = Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".")
            xmlComment = xmlDoc.CreateComment("Created by PelnoVik from Northwind Systems, version " & sLibraryVersion)

            xmlNameSpace = "http://bxd.fi/xmldata/"
            xmlNameSpaceInstance = "http://www.w3.org/2001/XMLSchema-instance/"
            xmlElem.SetAttribute("xmlns", xmlNameSpace)
            xmlElem.SetAttribute("xmlns:xsi", xmlNameSpaceInstance)
            sCurrentPosition = "Adds CustomerID"
            ' Children are appended in a fixed order, which the saved file keeps: CustomerId,
            ' Command, Timestamp, Environment, TargetId, the optional Compression and
            ' CompressionMethod, SoftwareId, FileType, Content. CustomerId carries secUserID
            ' unchanged.
            xmlElemInner = xmlDoc.CreateElement("CustomerId")
            xmlElemInner.InnerText = oFilesetup.secUserID
            xmlElem.AppendChild(xmlElemInner)

            sCurrentPosition = "Adds Command"
            xmlElemInner = xmlDoc.CreateElement("Command")
            xmlElemInner.InnerText = "UploadFile"
            xmlElem.AppendChild(xmlElemInner)

            sCurrentPosition = "Adds Timestampe"
            ' The timestamp is local time: the date, a literal T, then HH:mm:ss (for example
            ' 14:03:07), with no zone offset. Each part comes from its own Now call.
            sTimeStamp = Format(Now(), "yyyy-MM-dd")
            sTimeStamp = sTimeStamp & "T"
            sTimeStamp = sTimeStamp & (Format(Now(), "HH") & ":" & Format(Now(), "mm") & ":" & Format(Now(), "ss")) ' Just changed 15.12.2010

            xmlElemInner = xmlDoc.CreateElement("Timestamp")
            xmlElemInner.InnerText = sTimeStamp
            xmlElem.AppendChild(xmlElemInner)

            sCurrentPosition = "Adds Environment"
            xmlElemInner = xmlDoc.CreateElement("Environment")
            ' Environment is fixed to PRODUCTION; no setting changes it.
            xmlElemInner.InnerText = "PRODUCTION"
            xmlElem.AppendChild(xmlElemInner)

            ' Pick out only serialnumber:
            sCurrentPosition = "Adds TargetID"
            xmlElemInner = xmlDoc.CreateElement("TargetId")
            ' TargetId comes from the certificate subject. The subject text goes through xDelim
            ' with a comma delimiter and index 1, and then any "SERIALNUMBER=" text is removed, so
            ' a field written as SERIALNUMBER=value is reduced to its value.
            sTimeStamp = oCertObj.Subject ' 01.04.2017 changed from: oXMLReconcile2.
            sTimeStamp = xDelim(sTimeStamp, ",", 1, "", "", "")
            sTimeStamp = Replace(sTimeStamp, "SERIALNUMBER=", "")
            xmlElemInner.InnerText = sTimeStamp
            xmlElem.AppendChild(xmlElemInner)

            ' Compression elements are written only when secCompression equals "GZIP" exactly; any
            ' other value sends the content uncompressed and adds no compression elements.
            If oFilesetup.secCompression = "GZIP" Then
                sCurrentPosition = "Adds Compression node"
                xmlElemInner = xmlDoc.CreateElement("Compression")
                xmlElemInner.InnerText = "true"
                xmlElem.AppendChild(xmlElemInner)

                sCurrentPosition = "Adds compression type"
                xmlElemInner = xmlDoc.CreateElement("CompressionMethod")
                xmlElemInner.InnerText = "GZIP"
                xmlElem.AppendChild(xmlElemInner)
            End If

            sCurrentPosition = "Adds SoftwareId"
            xmlElemInner = xmlDoc.CreateElement("SoftwareId")
            ' SoftwareId repeats the same collapsed DLL version used in the comment text above.
            xmlElemInner.InnerText = "PelnoVik, version " & Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".")
            xmlElem.AppendChild(xmlElemInner)

            sCurrentPosition = "Adds FileType"
            xmlElemInner = xmlDoc.CreateElement("FileType")
            xmlElemInner.InnerText = "NDCAPXMLI"
            xmlElem.AppendChild(xmlElemInner)

            Dim bytes As Byte()
            If oFilesetup.secCompression = "GZIP" Then
                sCurrentPosition = "Adds GZIP"
                ' The whole temp file is read into memory. With GZIP it is compressed by
                ' GZIPCompress before encoding, so Content holds base64 of the gzip stream rather
                ' than of the raw file. Base64 turns every three bytes into four characters, so a
                ' 300-byte input becomes 400 characters.
                bytes = File.ReadAllBytes(sNameTMP)
                bytes = GZIPCompress(bytes)
                sTimeStamp = Convert.ToBase64String(bytes)
                bytes = Nothing ' Get it out of memory
            Else
                sTimeStamp = Convert.ToBase64String(File.ReadAllBytes(sNameTMP))
                ' Base64Binary, see https://www.w3schools.com/schema/schema_dtypes_binary.asp
            End If

            sCurrentPosition = "Adds Content"
            xmlElemInner = xmlDoc.CreateElement("Content")
            xmlElemInner.InnerText = sTimeStamp

            xmlElem.AppendChild(xmlElemInner)
            xmlDoc.AppendChild(xmlElem)

            ' Clearing these variables drops the method's own references to the large base64 text;
            ' the document still holds it until it is saved.
            sTimeStamp = Nothing
            xmlElemInner = Nothing ' Get it out of memory
            xmlElem = Nothing ' Get it out of memory

            sCurrentPosition = "Before saving wrapped file"
            ' A .wrapped file left by an earlier run is removed before saving.
            If File.Exists(sFilenameToCrypt & ".wrapped") Then
                File.Delete(sFilenameToCrypt & ".wrapped")
            End If

            sCurrentPosition = "Saves wrapped file"
            ' The unsigned envelope is saved here and reloaded into a separate document for
            ' signing; the .wrapped file is deleted at the end of the method.
            xmlDoc.Save(sFilenameToCrypt & ".wrapped")

            ' Signing it
            sCurrentPosition = "Dims parameters for Securitytag"
            Dim cspParams As New CspParameters()
            cspParams.KeyContainerName = "XML_DSIG_RSA_KEY"
            ' rsaPubKey stays the provider bound to the named key container, while rsaPrivKey is
            ' replaced below by the certificate's own private key.
            Dim rsaPubKey As New RSACryptoServiceProvider(cspParams)
            Dim rsaPrivKey As New RSACryptoServiceProvider(cspParams)
            ' The cast requires the certificate's private key to be a CSP-based RSA key, and
            ' another key type makes DirectCast throw InvalidCastException. A certificate with no
            ' private key gives Nothing, and signing then fails in ComputeSignature.
            rsaPrivKey = DirectCast(oCertObj.PrivateKey, RSACryptoServiceProvider)

            Dim xmlSignedDoc As New XmlDocument()
            sCurrentPosition = "Loads wrapped file"
            ' Signing runs on the document parsed from the saved text, not on the one built in
            ' memory above.
            xmlSignedDoc.Load(sFilenameToCrypt & ".wrapped")
            xmlSignedDoc.PreserveWhitespace = True

            sCurrentPosition = "Signs wrapped file with SignXML function"
            GC.Collect()

            ' Appends the Signature element as the last child of the root, signed with RSA-SHA256
            ' over an enveloped transform.
            SignXmlSHA256_FromSHA1(xmlSignedDoc, rsaPubKey, rsaPrivKey)
            Console.WriteLine("XML file signed.")

            ' Moving here to avoid problems with the TempXML file being locked
            sCurrentPosition = "Adds KeyInfo"
            ' KeyInfo is added after signing and sits outside SignedInfo, so adding it does not
            ' change what was signed. LastChild.LastChild resolves to the Signature only because
            ' the root is the document's last child and the signature was the last node appended
            ' to the root.
            Dim xmlKeyInfo As XmlElement = xmlSignedDoc.CreateElement("KeyInfo", "http://www.w3.org/2000/09/xmldsig#")
            xmlKeyInfo = xmlSignedDoc.LastChild.LastChild.AppendChild(xmlKeyInfo)

            ' X509Data, X509IssuerName and X509SerialNumber are created in no namespace, so the
            ' serializer emits xmlns="" on them under the signature's default namespace;
            ' RemoveEmptyXmlnsSignatureAndX509JPS strips those declarations later.
            ' X509IssuerSerial and X509Certificate use the rsa-sha256 identifier as their
            ' namespace instead.
            Dim xmlX509Data As XmlElement = xmlSignedDoc.CreateElement("X509Data")
            Dim xmlX509IssuerSerial As XmlElement = xmlSignedDoc.CreateElement("X509IssuerSerial", "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256")

            Dim xmlX509IssuerName As XmlElement = xmlSignedDoc.CreateElement("X509IssuerName", vbNullString)
            xmlX509IssuerName.InnerText = oCertObj.Issuer
            xmlX509IssuerSerial.AppendChild(xmlX509IssuerName)

            xmlX509IssuerName = xmlSignedDoc.CreateElement("X509SerialNumber")
            sTimeStamp = oCertObj.SerialNumber
            ' The certificate serial is hex text converted to decimal: "1A2B" becomes 6699.
            ' Convert.ToInt32 accepts at most eight hex digits, so a longer serial throws
            ' OverflowException, and eight digits with the top bit set give a negative number.
            sTimeStamp = Convert.ToInt32(sTimeStamp, 16).ToString()
            xmlX509IssuerName.InnerText = sTimeStamp
            xmlX509IssuerSerial.AppendChild(xmlX509IssuerName)

            xmlX509Data.AppendChild(xmlX509IssuerSerial)

            xmlX509IssuerSerial = xmlSignedDoc.CreateElement("X509Certificate", "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256")

            ' X509Certificate carries the DER-encoded public certificate in base64, without the
            ' private key.
            xmlX509IssuerSerial.InnerText = Convert.ToBase64String(oCertObj.Export(X509ContentType.Cert))
            xmlX509Data.AppendChild(xmlX509IssuerSerial)

            xmlKeyInfo.AppendChild(xmlX509Data)
            xmlKeyInfo = Nothing ' Get it out of memory
            xmlX509Data = Nothing ' Get it out of memory
            xmlX509IssuerName = Nothing ' Get it out of memory
            xmlX509IssuerSerial = Nothing ' Get it out of memory
            ' The result is set to True here, but exceptions from the remaining steps still
            ' propagate to the caller.
            AddSecureEnvelope = True

            Dim bCloseTag As Boolean = False ' Set to true if tag is called SIGN
            Dim bCloseTagSEC As Boolean = False ' Set to true if tag is called SEC

            '********************************************************
            ' Remove namespace from End tag of [Signature]
            ' Remove namespace from End tag of [X509IssuerSerial]
            '********************************************************
            RemoveEmptyXmlnsSignatureAndX509JPS(xmlSignedDoc)

            sCurrentPosition = "Saves the signed file"
            ' The signed envelope is written to sFilenameToCrypt, which is either the original
            ' file name or the .RECOVERED name set above.
            xmlSignedDoc.Save(sFilenameToCrypt)
            xmlSignedDoc = Nothing ' Get it out of memory
        Else
            ' 07.04.2017 - no certificate found
            If Not bSilent Then
                ' With no certificate found, the input file is neither moved nor changed, and the
                ' method returns False.
                MsgBox("Finner ikke noe sertifikat utstedt av Miderel!", MsgBoxStyle.OkOnly)
            End If
            If bLog Then
                oBabelLog.Heading = "PelnoVik Warning: Sertifikat"
                oBabelLog.AddLogEvent("Finner ikke noe sertifikat utstedt av Miderel!", vbLog.vbLogEventTypeEnum.Warning)
            End If
            AddSecureEnvelope = False
        End If

        ' The temp copy of the input is removed only when the output path can be opened
        ' exclusively; any exception is swallowed, which leaves the temp file in place. This
        ' cleanup and the .wrapped deletion run only when no exception escaped earlier, because
        ' the method has no outer Try.
        If File.Exists(sNameTMP) Then

            Try
                If Not IsFileLocked(sFilenameToCrypt) Then
                    File.Delete(sNameTMP)
                End If
            Catch
                ' just leave it
            End Try
        End If
        If File.Exists(sFilenameToCrypt & ".wrapped") Then
            File.Delete(sFilenameToCrypt & ".wrapped")
        End If

    End Function
    ''' <summary>
    ''' Builds the same envelope layout as AddSecureEnvelope, with these differences. The
    ''' certificate file is loaded through Import with the default key set, and the input is always
    ''' renamed with no lock handling. Both keys come from the certificate, and the document is
    ''' normalized and signed by SignXml with its default algorithms. All KeyInfo children are
    ''' created in the signature namespace, so no text rewrite follows. Failures are caught: the
    ''' output, temp and .wrapped files are deleted, and the error is raised again with the last
    ''' recorded step.
    ''' </summary>
    Public Function AddSecureEnvelope_SHA1(ByRef sFilenameToCrypt As String, ByRef iRun As Short, ByRef oFilesetup As valdeNia.FileSetup, ByVal bSilent As Boolean, ByVal bLog As Boolean, ByVal oBabelLog As vbLog.vbLogging) As Boolean

        ' Made 21.08.2011 due to Miderel
        ' Tested with a client 05.09.2011
        Dim sNameTMP As String = ""
        Dim sNameTMP2 As String = ""
        Dim sNameEncrypted As String = ""
        Dim sNameSigned As String = ""

        Dim xmlDoc As New XmlDocument()
        Dim xmlElem As XmlElement
        Dim xmlElemInner As XmlElement
        Dim xmlComment As XmlComment
        Dim xmlNameSpace As String = ""
        Dim xmlNameSpaceInstance As String = ""
        Dim sTimeStamp As String = ""
        Dim sLibraryVersion As String = ""

        ' New 07.04.2017
        Dim oCertObj As X509Certificate2
        Dim bMyCert As Boolean = False
        Dim sCurrentPosition As String = ""

        Try

            ' sCurrentPosition records the last step reached, and the catch block puts it in front
            ' of the error description when it re-raises.
            sCurrentPosition = "At top for AddSecureEnvelope"

            sCurrentPosition = "Handles Certificate"
            ' New code 07.04.2017
            ' Uses a certificate delivered in the configurationfile, or
            ' It uses a certificate from the certificates store
            If System.IO.File.Exists(oFilesetup.secFileNamePublicKey) Then
                ' Load the certificate into an X509Certificate object.
                Dim certFile As String = oFilesetup.secFileNamePublicKey
                Dim certPassword As Object = ""
                certPassword = BBDecrypt(oFilesetup.secPassword, 8197, False)
                oCertObj = New X509Certificate2()
                ' certPassword is declared As Object, so under Option Strict Off this Import call
                ' is bound at run time to the string overload.
                oCertObj.Import(certFile, certPassword, X509KeyStorageFlags.DefaultKeySet)
                bMyCert = True
            Else
                Dim store As X509Store
                Dim i As X509Certificate2Enumerator

                store = New X509Store(StoreName.My, StoreLocation.CurrentUser)
                store.Open(OpenFlags.ReadOnly)

                i = store.Certificates.GetEnumerator()
                While i.MoveNext
                    oCertObj = i.Current
                    If oCertObj.IssuerName.Name.IndexOf("Miderel Corporate") > -1 Then
                        bMyCert = True
                        Exit While
                    End If
                End While
                store.Close()

                If Not bMyCert Then
                    store = New X509Store(StoreName.My, StoreLocation.LocalMachine)
                    store.Open(OpenFlags.ReadOnly)
                    i = store.Certificates.GetEnumerator()
                    While i.MoveNext
                        oCertObj = i.Current
                        If oCertObj.IssuerName.Name.IndexOf("Miderel Corporate") > -1 Then
                            bMyCert = True
                            Exit While
                        End If
                    End While
                    store.Close()
                End If
            End If
            ' End new code 07.04.2017

            If bMyCert Then

                ' Check if certificate is expired
                If DateDiff("d", CDate(Date.Today), oCertObj.NotAfter) < 0 Then
                    If Not bSilent Then
                        MsgBox("Sertifikatet er utløpt." & vbCrLf & "Utløpsdato: " & oCertObj.NotAfter, MsgBoxStyle.OkOnly)
                    End If
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Warning: Sertifikat"
                        oBabelLog.AddLogEvent("Sertifikatet er utløpt." & vbCrLf & "Utløpsdato: " & oCertObj.NotAfter, vbLog.vbLogEventTypeEnum.Warning)
                    End If
                ElseIf DateDiff("d", CDate(Date.Today), oCertObj.NotAfter) < 30 Then
                    If Not bSilent Then
                        MsgBox("Sertifikatet utløper snart." & vbCrLf & "Utløpsdato: " & oCertObj.NotAfter, MsgBoxStyle.OkOnly)
                    End If
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Warning: Sertifikat"
                        oBabelLog.AddLogEvent("Sertifikatet utløper snart." & vbCrLf & "Utløpsdato: " & oCertObj.NotAfter, vbLog.vbLogEventTypeEnum.Warning)
                    End If
                End If

                sCurrentPosition = "Handles files"
                If Dir(sFilenameToCrypt, vbNormal) <> "" Then
                    sNameTMP = sFilenameToCrypt & ".tmp"
                End If

                If Dir(sNameTMP, vbNormal) <> "" Then
                    Kill(sNameTMP)
                End If
                ' Rename is unguarded here; a missing source or an existing target sends control
                ' to the catch block below.
                Rename(sFilenameToCrypt, sNameTMP)

                sCurrentPosition = "Before adding elements to .wrapped filed"
                xmlElem = xmlDoc.CreateElement("ApplicationRequest")

                sLibraryVersion = Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".")
                xmlComment = xmlDoc.CreateComment("Created by PelnoVik from Northwind Systems, version " & sLibraryVersion)

                xmlNameSpace = "http://bxd.fi/xmldata/"
                xmlNameSpaceInstance = "http://www.w3.org/2001/XMLSchema-instance/"
                xmlElem.SetAttribute("xmlns", xmlNameSpace)
                xmlElem.SetAttribute("xmlns:xsi", xmlNameSpaceInstance)
                sCurrentPosition = "Adds CustomerID"
                xmlElemInner = xmlDoc.CreateElement("CustomerId")
                xmlElemInner.InnerText = oFilesetup.secUserID
                xmlElem.AppendChild(xmlElemInner)

                sCurrentPosition = "Adds Command"
                xmlElemInner = xmlDoc.CreateElement("Command")
                xmlElemInner.InnerText = "UploadFile"
                xmlElem.AppendChild(xmlElemInner)

                sCurrentPosition = "Adds Timestampe"
                sTimeStamp = Format(Now(), "yyyy-MM-dd")
                sTimeStamp = sTimeStamp & "T"
                sTimeStamp = sTimeStamp & (Format(Now(), "HH") & ":" & Format(Now(), "mm") & ":" & Format(Now(), "ss")) ' Just changed 15.12.2010

                xmlElemInner = xmlDoc.CreateElement("Timestamp")
                xmlElemInner.InnerText = sTimeStamp
                xmlElem.AppendChild(xmlElemInner)

                sCurrentPosition = "Adds Environment"
                xmlElemInner = xmlDoc.CreateElement("Environment")
                xmlElemInner.InnerText = "PRODUCTION"
                xmlElem.AppendChild(xmlElemInner)

                ' Pick out only serialnumber:
                sCurrentPosition = "Adds TargetID"
                xmlElemInner = xmlDoc.CreateElement("TargetId")
                sTimeStamp = oCertObj.Subject ' 01.04.2017 changed from: oXMLReconcile2.
                sTimeStamp = xDelim(sTimeStamp, ",", 1, "", "", "")
                sTimeStamp = Replace(sTimeStamp, "SERIALNUMBER=", "")
                xmlElemInner.InnerText = sTimeStamp
                xmlElem.AppendChild(xmlElemInner)

                If oFilesetup.secCompression = "GZIP" Then
                    sCurrentPosition = "Adds Compression node"
                    xmlElemInner = xmlDoc.CreateElement("Compression")
                    xmlElemInner.InnerText = "true"
                    xmlElem.AppendChild(xmlElemInner)

                    sCurrentPosition = "Adds compression type"
                    xmlElemInner = xmlDoc.CreateElement("CompressionMethod")
                    xmlElemInner.InnerText = "GZIP"
                    xmlElem.AppendChild(xmlElemInner)
                End If

                sCurrentPosition = "Adds SoftwareId"
                xmlElemInner = xmlDoc.CreateElement("SoftwareId")
                xmlElemInner.InnerText = "PelnoVik, version " & Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".")
                xmlElem.AppendChild(xmlElemInner)

                sCurrentPosition = "Adds FileType"
                xmlElemInner = xmlDoc.CreateElement("FileType")
                xmlElemInner.InnerText = "NDCAPXMLI"
                xmlElem.AppendChild(xmlElemInner)

                GC.Collect()
                Dim bytes As Byte()
                If oFilesetup.secCompression = "GZIP" Then
                    sCurrentPosition = "Adds GZIP"
                    bytes = File.ReadAllBytes(sNameTMP)
                    bytes = GZIPCompress(bytes)
                    sTimeStamp = Convert.ToBase64String(bytes)
                Else
                    sTimeStamp = Convert.ToBase64String(File.ReadAllBytes(sNameTMP))
                    ' Base64Binary, see https://www.w3schools.com/schema/schema_dtypes_binary.asp
                End If

                sCurrentPosition = "Adds Content"
                xmlElemInner = xmlDoc.CreateElement("Content")
                xmlElemInner.InnerText = sTimeStamp

                xmlElem.AppendChild(xmlElemInner)
                xmlDoc.AppendChild(xmlElem)
                xmlElem = Nothing

                sCurrentPosition = "Before saving wrapped file"
                If File.Exists(sFilenameToCrypt & ".wrapped") Then
                    File.Delete(sFilenameToCrypt & ".wrapped")
                End If

                sCurrentPosition = "Saves wrapped file"
                xmlDoc.Save(sFilenameToCrypt & ".wrapped")

                ' Signing it
                sCurrentPosition = "Dims parameters for Securitytag"
                Dim cspParams As New CspParameters()
                cspParams.KeyContainerName = "XML_DSIG_RSA_KEY"
                Dim rsaPubKey As New RSACryptoServiceProvider(cspParams)
                ' Unlike AddSecureEnvelope, the public key passed to the signer is the
                ' certificate's own key. It is cast to RSACryptoServiceProvider, which throws
                ' InvalidCastException for a key of another type.
                rsaPubKey = DirectCast(oCertObj.PublicKey.Key, RSACryptoServiceProvider)
                Dim rsaPrivKey As New RSACryptoServiceProvider(cspParams)
                rsaPrivKey = DirectCast(oCertObj.PrivateKey, RSACryptoServiceProvider)

                Dim xmlSignedDoc As New XmlDocument()
                sCurrentPosition = "Loads wrapped file"
                xmlSignedDoc.Load(sFilenameToCrypt & ".wrapped")
                xmlSignedDoc.PreserveWhitespace = True
                ' Normalize merges adjacent text nodes before the signature is computed.
                xmlSignedDoc.Normalize()
                sCurrentPosition = "Signs wrapped file with SignXML function"

                ' SignXml sets no signature or digest method, so SignedXml's defaults for an RSA
                ' key decide both.
                SignXml(xmlSignedDoc, rsaPubKey, rsaPrivKey)

                ' Moving here to avoid problems with the TempXML file being locked
                sCurrentPosition = "Adds KeyInfo"
                Dim xmlKeyInfo As XmlElement = xmlSignedDoc.CreateElement("KeyInfo", "http://www.w3.org/2000/09/xmldsig#")
                ' As in AddSecureEnvelope, LastChild.LastChild is the Signature just appended to
                ' the root.
                xmlKeyInfo = xmlSignedDoc.LastChild.LastChild.AppendChild(xmlKeyInfo)
                ' Every KeyInfo child is created in the XML-DSig namespace, so the serializer
                ' writes them without xmlns declarations and no string rewrite is needed.
                Dim xmlX509Data As XmlElement = xmlSignedDoc.CreateElement("X509Data", "http://www.w3.org/2000/09/xmldsig#")
                Dim xmlX509IssuerSerial As XmlElement = xmlSignedDoc.CreateElement("X509IssuerSerial", "http://www.w3.org/2000/09/xmldsig#")
                Dim xmlX509IssuerName As XmlElement = xmlSignedDoc.CreateElement("X509IssuerName", "http://www.w3.org/2000/09/xmldsig#")
                xmlX509IssuerName.InnerText = oCertObj.Issuer
                xmlX509IssuerSerial.AppendChild(xmlX509IssuerName)
                xmlX509IssuerName = xmlSignedDoc.CreateElement("X509SerialNumber", "http://www.w3.org/2000/09/xmldsig#")
                sTimeStamp = oCertObj.SerialNumber
                ' Uses the same hex-to-decimal conversion and eight-digit limit as
                ' AddSecureEnvelope.
                sTimeStamp = Convert.ToInt32(sTimeStamp, 16).ToString()
                xmlX509IssuerName.InnerText = sTimeStamp
                xmlX509IssuerSerial.AppendChild(xmlX509IssuerName)
                xmlX509Data.AppendChild(xmlX509IssuerSerial)

                xmlX509IssuerSerial = xmlSignedDoc.CreateElement("X509Certificate", "http://www.w3.org/2000/09/xmldsig#")
                xmlX509IssuerSerial.InnerText = Convert.ToBase64String(oCertObj.Export(X509ContentType.Cert))
                xmlX509Data.AppendChild(xmlX509IssuerSerial)
                xmlKeyInfo.AppendChild(xmlX509Data)

                sCurrentPosition = "Saves the signed file"
                xmlSignedDoc.Save(sFilenameToCrypt)
                AddSecureEnvelope_SHA1 = True
            Else
                ' 07.04.2017 - no certificate found
                If Not bSilent Then
                    MsgBox("Finner ikke noe sertifikat utstedt av Miderel!", MsgBoxStyle.OkOnly)
                End If
                If bLog Then
                    oBabelLog.Heading = "PelnoVik Warning: Sertifikat"
                    oBabelLog.AddLogEvent("Finner ikke noe sertifikat utstedt av Miderel!", vbLog.vbLogEventTypeEnum.Warning)
                End If
                AddSecureEnvelope_SHA1 = False
            End If

        Catch ex As Exception

            ' Everything at the output, temp and .wrapped paths is deleted, so no half-written
            ' envelope is left under the original name.
            If File.Exists(sFilenameToCrypt) Then
                File.Delete(sFilenameToCrypt)
            End If
            If File.Exists(sNameTMP) Then
                File.Delete(sNameTMP)
            End If
            If File.Exists(sFilenameToCrypt & ".wrapped") Then
                File.Delete(sFilenameToCrypt & ".wrapped")
            End If
            Console.WriteLine(ex.Message)
            ' Err.Raise keeps the original error number, uses AddSecureEnvelope as the source, and
            ' puts the last recorded step in front of the description.
            Err.Raise(Err.Number, "AddSecureEnvelope", sCurrentPosition & vbCrLf & Err.Description)
        End Try

        ' This is reached on success or on the no-certificate path. The temp copy is deleted
        ' without the lock check that AddSecureEnvelope makes.
        If File.Exists(sNameTMP) Then
            File.Delete(sNameTMP)
        End If
        If File.Exists(sFilenameToCrypt & ".wrapped") Then
            File.Delete(sFilenameToCrypt & ".wrapped")
        End If

    End Function
    ''' <summary>
    ''' Signs the whole document with RSA-SHA256, exclusive canonicalization for SignedInfo, and a
    ''' SHA-256 digest over an enveloped transform followed by exclusive canonicalization. The
    ''' imported Signature then becomes the root's last child. Only the document and the public key
    ''' are checked; a Nothing private key fails when ComputeSignature runs.
    ''' </summary>
    Public Sub SignXml256(ByVal xmlDoc As XmlDocument, ByVal rsaPublicKey As RSA, ByVal rsaPrivateKey As RSA)
        ' Check arguments.

        If xmlDoc Is Nothing Then
            ' The parameter name is passed as the exception message, not as ParamName.
            Throw New ArgumentException("xmlDoc")
        End If
        If rsaPublicKey Is Nothing Then
            Throw New ArgumentException("Key")
        End If


        '*** Create a SignedXml object.
        Dim signedXml As New SignedXml(xmlDoc)

        signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"
        ' Added 01.09.2011:
        signedXml.SignedInfo.CanonicalizationMethod = "http://www.w3.org/2001/10/xml-exc-c14n#"
        '***

        '    ' Add the key to the SignedXml document.
        Dim keyInfo As New KeyInfo()
        '    ' Detta er også en funksjon for sender
        keyInfo.AddClause(New RSAKeyValue(rsaPublicKey))
        signedXml.SigningKey = rsaPrivateKey

        ' Create a reference to be signed.
        Dim reference As New Reference()
        ' An empty URI makes the reference cover the entire containing document.
        reference.Uri = ""

        GC.Collect()
        ' Add an enveloped transformation to the reference.
        Dim env As New XmlDsigEnvelopedSignatureTransform()
        ' Transforms run in the order added: the enveloped transform removes the Signature element
        ' before canonicalization, so verifying the signature in place still reproduces the
        ' digest.
        reference.AddTransform(env)
        ' Add an exclusive canonicalization transform to the reference. added 01.09.2011
        ' Same as done during receive. Seems to be identical with the receives files.
        reference.AddTransform(New XmlDsigExcC14NTransform())
        reference.DigestMethod = "http://www.w3.org/2001/04/xmlenc#sha256"

        GC.Collect()
        signedXml.AddReference(reference)
        GC.Collect()
        ' Compute the signature.
        signedXml.ComputeSignature()
        Dim xmldigitalSignature As XmlElement = signedXml.GetXml()

        ' ImportNode copies the returned Signature into xmlDoc before it is appended, so the
        ' append does not depend on which document owns the node GetXml returns.
        xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmldigitalSignature, True))
    End Sub
    ''' <summary>
    ''' Makes the same enveloped whole-document signature as SignXml256 but leaves the signature
    ''' method, canonicalization and digest at SignedXml defaults. keyInfo is declared As Object, so
    ''' AddClause is late-bound under Option Strict Off.
    ''' </summary>
    Public Sub SignXml(ByVal xmlDoc As XmlDocument, ByVal rsaPublicKey As RSACryptoServiceProvider, ByVal rsaPrivateKey As RSACryptoServiceProvider)
        ' Check arguments.

        If xmlDoc Is Nothing Then
            Throw New ArgumentException("xmlDoc")
        End If
        If rsaPublicKey Is Nothing Then
            Throw New ArgumentException("Key")
        End If


        '*** Create a SignedXml object.
        Dim signedXml As New SignedXml(xmlDoc)

        '    ' Add the key to the SignedXml document.
        Dim keyInfo As Object = New KeyInfo()
        '    ' Detta er også en funksjon for sender
        keyInfo.addclause(New RSAKeyValue(rsaPublicKey))
        signedXml.SigningKey = rsaPrivateKey

        ' Create a reference to be signed.
        Dim reference As New Reference()
        reference.Uri = ""

        GC.Collect()
        ' Add an enveloped transformation to the reference.
        Dim env As New XmlDsigEnvelopedSignatureTransform()
        reference.AddTransform(env)

        GC.Collect()
        signedXml.AddReference(reference)
        GC.Collect()
        ' Compute the signature.
        signedXml.ComputeSignature()
        Dim xmldigitalSignature As XmlElement = signedXml.GetXml()

        xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmldigitalSignature, True))
    End Sub
    ''' <summary>
    ''' Signs with the RSA-SHA256 method while giving the reference digest under a custom identifier
    ''' in the XML-DSig namespace. SignedXml does not recognise that identifier, so
    ''' CryptoConfig.AddAlgorithm maps it to SHA256CryptoServiceProvider. This must happen before
    ''' ComputeSignature, which is where the digest name is resolved; registering it later would
    ''' make that lookup fail.
    ''' </summary>
    Public Sub SignXmlSHA256_FromSHA1(ByVal xmlDoc As XmlDocument, ByVal rsaPublicKey As RSACryptoServiceProvider, ByVal rsaPrivateKey As RSACryptoServiceProvider)

        If xmlDoc Is Nothing Then
            Throw New ArgumentException("xmlDoc")
        End If
        If rsaPublicKey Is Nothing Then
            Throw New ArgumentException("Key")
        End If


        '*** Create a SignedXml object.
        Dim signedXml As New SignedXml(xmlDoc)

        signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"

        '    ' Add the key to the SignedXml document.
        Dim keyInfo As Object = New KeyInfo()
        keyInfo.addclause(New RSAKeyValue(rsaPublicKey))
        signedXml.SigningKey = rsaPrivateKey

        ' Create a reference to be signed.
        Dim reference As New Reference()
        reference.Uri = ""

        ' Add an enveloped transformation to the reference.
        Dim env As New XmlDsigEnvelopedSignatureTransform()
        reference.AddTransform(env)

        ' Added 08.02.2012
        reference.DigestMethod = "http://www.w3.org/2000/09/xmldsig#sha256"

        signedXml.AddReference(reference)

        ' The registration is process-wide, so later signatures in the same process also resolve
        ' this identifier.
        CryptoConfig.AddAlgorithm(GetType(Security.Cryptography.SHA256CryptoServiceProvider), "http://www.w3.org/2000/09/xmldsig#sha256")

        ' Compute the signature.
        signedXml.ComputeSignature()
        Dim xmldigitalSignature As XmlElement = signedXml.GetXml()

        xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmldigitalSignature, True))
    End Sub

    ''' <summary>
    ''' Walks the element and all its descendant elements depth-first, removing an xmlns attribute
    ''' only when it exists with an empty value; text and other non-element children are skipped.
    ''' Only attributes are removed, so iterating ChildNodes during the recursion is not disturbed.
    ''' </summary>
    Public Sub RemoveEmptyXmlns(ByVal element As XmlElement)
        'To remove all empty xmlns attribute value from the ChildNodes of a xml element
        If element.Attributes("xmlns") IsNot Nothing AndAlso element.GetAttribute("xmlns") = "" Then
            element.RemoveAttribute("xmlns")
        End If

        For Each child As XmlNode In element.ChildNodes
            If TypeOf child Is XmlElement Then
                RemoveEmptyXmlns(DirectCast(child, XmlElement))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rewrites namespace declarations by plain text replacement on OuterXml, then reloads the
    ''' document from the result. The Signature declaration is removed only where the Signature
    ''' directly follows &lt;/Content&gt;, and xmlns="" is removed from the X509Data, X509IssuerName
    ''' and X509SerialNumber start tags. Each match must be exact, so a tag with different quoting,
    ''' spacing or attribute order is left unchanged. After LoadXml the edited elements inherit the
    ''' nearest enclosing default namespace, and node objects taken from the document earlier no
    ''' longer belong to it.
    ''' </summary>
    Public Sub RemoveEmptyXmlnsSignatureAndX509JPS(ByVal xmlDoc As XmlDocument)
        Dim signatureString As String = xmlDoc.OuterXml
        '  <Signature xmlns="http://www.w3.org/2000/09/xmldsig#">
        signatureString = signatureString.Replace("</Content><Signature xmlns=""http://www.w3.org/2000/09/xmldsig#"">", "</Content><Signature>")

        ' Remove empty "xmlns" in X509Data
        ' <X509Data xmlns="">

        signatureString = signatureString.Replace("<X509Data xmlns="""">", "<X509Data>")
        signatureString = signatureString.Replace("<X509IssuerName xmlns="""">", "<X509IssuerName>")
        signatureString = signatureString.Replace("<X509SerialNumber xmlns="""">", "<X509SerialNumber>")
        xmlDoc.LoadXml(signatureString)
    End Sub
    ''' <summary>
    ''' The inner Using disposes the GZipStream before ToArray, which flushes the compressed data
    ''' and the gzip trailer into memory; reading earlier would give an incomplete stream. ToArray
    ''' still works after the GZipStream has closed the MemoryStream. An empty array yields a gzip
    ''' stream with only a header and trailer.
    ''' </summary>
    Public Function GZIPCompress(ByVal raw() As Byte) As Byte()
        Using memory As New MemoryStream()
            Using gzip As New System.IO.Compression.GZipStream(memory, System.IO.Compression.CompressionMode.Compress, False)
                gzip.Write(raw, 0, raw.Length)
            End Using
            Return memory.ToArray()
        End Using

    End Function

    ''' <summary>
    ''' Makes an enveloped whole-document signature with RSA-SHA1 as the signature method, leaving
    ''' the reference digest at the SignedXml default.
    ''' </summary>
    Public Sub SignXmlSHA1(ByVal xmlDoc As XmlDocument, ByVal rsaPublicKey As RSACryptoServiceProvider, ByVal rsaPrivateKey As RSACryptoServiceProvider)

        '*** Create a SignedXml object.
        Dim signedXml As New SignedXml(xmlDoc)

        signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha1"

        '    ' Add the key to the SignedXml document.
        Dim keyInfo As New KeyInfo()
        '    ' Detta er også en funksjon for sender
        keyInfo.AddClause(New RSAKeyValue(rsaPublicKey))
        signedXml.SigningKey = rsaPrivateKey

        ' Create a reference to be signed.
        Dim reference As New Reference()
        reference.Uri = ""

        ' Add an enveloped transformation to the reference.
        Dim env As New XmlDsigEnvelopedSignatureTransform()
        reference.AddTransform(env)

        GC.Collect()

        signedXml.AddReference(reference)

        ' Compute the signature.
        signedXml.ComputeSignature()

        Dim xmldigitalSignature As XmlElement = signedXml.GetXml()
        xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmldigitalSignature, True))

    End Sub
    ''' <summary>
    ''' Follows the same steps as SignXmlSHA1 but with the RSA-SHA256 signature method; the
    ''' reference digest is not set, so it stays at the SignedXml default.
    ''' </summary>
    Public Sub SignXmlSHA256FromSHA1(ByVal xmlDoc As XmlDocument, ByVal rsaPublicKey As RSACryptoServiceProvider, ByVal rsaPrivateKey As RSACryptoServiceProvider)

        '*** Create a SignedXml object.
        Dim signedXml As New SignedXml(xmlDoc)

        signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"

        '    ' Add the key to the SignedXml document.
        Dim keyInfo As New KeyInfo()
        '    ' Detta er også en funksjon for sender
        keyInfo.AddClause(New RSAKeyValue(rsaPublicKey))
        signedXml.SigningKey = rsaPrivateKey

        ' Create a reference to be signed.
        Dim reference As New Reference()
        reference.Uri = ""

        ' Add an enveloped transformation to the reference.
        Dim env As New XmlDsigEnvelopedSignatureTransform()
        reference.AddTransform(env)

        GC.Collect()

        signedXml.AddReference(reference)

        ' Compute the signature.
        signedXml.ComputeSignature()

        Dim xmldigitalSignature As XmlElement = signedXml.GetXml()
        xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmldigitalSignature, True))

    End Sub
    ''' <summary>
    ''' Makes an enveloped whole-document signature with RSA-SHA256 and a SHA-256 reference digest.
    ''' The public key parameter is typed RSA but is cast to RSACryptoServiceProvider for the key
    ''' clause, so another RSA implementation throws InvalidCastException.
    ''' </summary>
    Public Sub SignXmlSHA256(ByVal xmlDoc As XmlDocument, ByVal rsaPublicKey As RSA, ByVal rsaPrivateKey As RSA)

        '*** Create a SignedXml object.
        Dim signedXml As New SignedXml(xmlDoc)

        signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"

        '    ' Add the key to the SignedXml document.
        Dim keyInfo As New KeyInfo()
        '    ' Detta er også en funksjon for sender
        keyInfo.AddClause(New RSAKeyValue(DirectCast(rsaPublicKey, RSACryptoServiceProvider)))
        signedXml.SigningKey = rsaPrivateKey

        ' Create a reference to be signed.
        Dim reference As New Reference()
        reference.Uri = ""

        reference.DigestMethod = "http://www.w3.org/2001/04/xmlenc#sha256"

        ' Add an enveloped transformation to the reference.
        Dim env As New XmlDsigEnvelopedSignatureTransform()
        reference.AddTransform(env)


        GC.Collect()

        signedXml.AddReference(reference)

        ' Compute the signature.
        signedXml.ComputeSignature()

        Dim xmldigitalSignature As XmlElement = signedXml.GetXml()
        xmlDoc.DocumentElement.AppendChild(xmlDoc.ImportNode(xmldigitalSignature, True))

    End Sub
    ' 01.04.2017
    Public Sub SignXmlWithSHA256(xmlDocument As XmlDocument, cert As X509Certificate2)
        ' Signs the document with the certificate's private key, using RSA-SHA256, exclusive
        ' canonicalization for SignedInfo, and a SHA-256 reference digest over inclusive C14N
        ' followed by the enveloped transform. A KeyInfo carrying the certificate as X509Data is
        ' attached. The Signature element is appended to the root directly, without ImportNode.
        Dim signedXml As SignedXml = New SignedXml(xmlDocument)
        Dim reference As Reference = New Reference()
        reference.Uri = ""

        ' cert.PrivateKey is Nothing for a certificate without a private key, and ComputeSignature
        ' then throws.
        Dim rsaKey As RSA = cert.PrivateKey
        signedXml.SigningKey = rsaKey
        signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"
        ' Added 01.09.2011:
        signedXml.SignedInfo.CanonicalizationMethod = "http://www.w3.org/2001/10/xml-exc-c14n#"

        ' Default digest is SHA1
        ' Must be SHA256
        reference.DigestMethod = "http://www.w3.org/2001/04/xmlenc#sha256"

        Dim c14 As XmlDsigC14NTransform = Nothing
        c14 = New XmlDsigC14NTransform()

        ' Transforms apply in the order added, so inclusive canonicalization runs before the
        ' enveloped signature is removed.
        reference.AddTransform(c14)

        Dim envV As XmlDsigEnvelopedSignatureTransform = Nothing
        envV = New XmlDsigEnvelopedSignatureTransform()
        ' See also "1.3 Digital signatures in XML files" in
        ' http://www.nets.eu/ebanking/filetransfer/XMLversion2.8eng.pdf
        reference.AddTransform(envV)

        signedXml.AddReference(reference)

        Dim value As KeyInfo = New KeyInfo()
        value.AddClause(New KeyInfoX509Data(cert))
        signedXml.KeyInfo = value

        signedXml.ComputeSignature()

        Dim xmlDigitalSignature As XmlElement = signedXml.GetXml()

        xmlDocument.DocumentElement.AppendChild(xmlDigitalSignature)
    End Sub

    ''' <summary>
    ''' Takes the key from cert.GetRSAPrivateKey, which also returns CNG-backed keys. It signs with
    ''' RSA-SHA256, exclusive canonicalization, and a SHA-256 digest after the enveloped and
    ''' exclusive C14N transforms. No KeyInfo is attached, and the two RSA parameters are not read.
    ''' </summary>
    Private Sub SignScottBrady(xml As XmlDocument, cert As X509Certificate2, rsaPublicKey As RSA, rsaPrivateKey As RSA)
        Dim signedXml As SignedXml = New SignedXml(xml)
        signedXml.SigningKey = cert.GetRSAPrivateKey()
        signedXml.SignedInfo.SignatureMethod = "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256"
        ' Added 01.09.2011:
        signedXml.SignedInfo.CanonicalizationMethod = "http://www.w3.org/2001/10/xml-exc-c14n#"

        Dim reference As Reference = New Reference()
        reference.Uri = String.Empty
        reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        reference.AddTransform(New XmlDsigExcC14NTransform())
        ' Default digest is SHA1 (If not set to SHA256)
        reference.DigestMethod = "http://www.w3.org/2001/04/xmlenc#sha256"
        signedXml.AddReference(reference)

        signedXml.ComputeSignature()
        Dim xmlDigitalSignature As XmlElement = signedXml.GetXml()
        xml.DocumentElement.AppendChild(xmlDigitalSignature)

    End Sub

    ''' <summary>
    ''' Builds a Signature element by hand instead of through SignedXml. The SHA-256 hash covers the
    ''' UTF-8 bytes of OuterXml before any signature nodes exist, so it is taken over the document
    ''' as passed in, without canonicalization. That same hash becomes the DigestValue and is also
    ''' the input to SignHash, whose result becomes SignatureValue. The element is appended as the
    ''' root's last child.
    ''' </summary>
    Public Sub SignXmlDocumentWithSHA256(ByVal xmlDoc As XmlDocument, ByVal rsaPrivateKey As RSACryptoServiceProvider)

        ' Hash the XML of the document.
        Dim hash As SHA256Managed = New SHA256Managed()
        Dim hashValue As Byte() = hash.ComputeHash(System.Text.UTF8Encoding.UTF8.GetBytes(xmlDoc.OuterXml))
        ' Don't forget to use OID here; otherwise it won't work.
        Dim signature As Byte() = rsaPrivateKey.SignHash(hashValue, CryptoConfig.MapNameToOID("SHA256"))

        ' Create nodes.
        Dim SigElem As XmlElement = xmlDoc.CreateElement("Signature")
        ' The signature elements are created in no namespace, and the XML-DSig namespace appears
        ' only as an attribute on Signature.
        SigElem.SetAttribute("xmlns", "http://www.w3.org/2000/09/xmldsig#")
        Dim SignedInfoElem As XmlElement = xmlDoc.CreateElement("SignedInfo")

        Dim CanMethodElem As XmlElement = xmlDoc.CreateElement("CanonicalizationMethod")
        ' This canonicalization identifier is only written into SignedInfo; the hashed text above
        ' was not canonicalized.
        CanMethodElem.SetAttribute("Algorithm", "http://www.w3.org/TR/2001/REC-xml-c14n-20010315#WithComments")
        SignedInfoElem.AppendChild(CanMethodElem)

        CanMethodElem = xmlDoc.CreateElement("SignatureMethod")
        CanMethodElem.SetAttribute("Algorithm", "http://www.w3.org/2001/04/xmldsig-more#rsa-sha256")
        SignedInfoElem.AppendChild(CanMethodElem)

        CanMethodElem = xmlDoc.CreateElement("Reference")
        CanMethodElem.SetAttribute("URI", "")

        Dim TransConElem As XmlElement = xmlDoc.CreateElement("Transforms")
        Dim TransElem As XmlElement = xmlDoc.CreateElement("Transform")
        TransElem.SetAttribute("Algorithm", "http://www.w3.org/2000/09/xmldsig#enveloped-signature")
        TransConElem.AppendChild(TransElem)
        CanMethodElem.AppendChild(TransConElem)

        TransConElem = xmlDoc.CreateElement("DigestMethod")
        TransConElem.SetAttribute("Algorithm", "http://www.w3.org/2001/04/xmlenc#sha256")
        CanMethodElem.AppendChild(TransConElem)

        Dim DigValElem As XmlElement = xmlDoc.CreateElement("DigestValue")
        DigValElem.InnerText = Convert.ToBase64String(hashValue)
        CanMethodElem.AppendChild(DigValElem)

        SignedInfoElem.AppendChild(CanMethodElem)

        ' Create reference
        Dim reference As New Reference()
        reference.Uri = ""
        Dim Env As XmlDsigEnvelopedSignatureTransform = New XmlDsigEnvelopedSignatureTransform()
        reference.AddTransform(Env)

        ' Add signature info
        SigElem.AppendChild(SignedInfoElem)

        ' Add body of signature.
        Dim KeyInfoNode As New KeyInfo
        KeyInfoNode.AddClause(New RSAKeyValue(rsaPrivateKey))

        Dim SignatureValueElement As XmlElement = xmlDoc.CreateElement("SignatureValue")
        SignatureValueElement.InnerText = Convert.ToBase64String(signature)
        SigElem.AppendChild(SignatureValueElement)

        ' Append the element to the XML document.
        Dim root As XmlElement = xmlDoc.DocumentElement
        root.AppendChild(SigElem)
    End Sub
    ''' <summary>
    ''' Runs the handle tool expected at handlepath\Handle.exe against filePath and returns its
    ''' output without the three fixed banner lines and without CRLF pairs, so the remaining lines
    ''' run together into one string. A banner line is removed only if the tool's output matches it
    ''' exactly. If the tool cannot start, RunHandle returns an empty string, and so does this
    ''' function.
    ''' </summary>
    Public Function GetLockingProcesses(ByVal filePath As String, ByVal handlepath As String) As String
        Dim sHandleExe As String = handlepath & "\Handle.exe"

        Dim locks As String = RunHandle(sHandleExe, filePath)

        locks = Replace(locks, "Nthandle v5.0 - Handle viewer", "")
        locks = Replace(locks, "Copyright (C) 1997-2022 Mark Russinovich", "")
        locks = Replace(locks, "Sysinternals - www.sysinternals.com", "")
        locks = Replace(locks, vbCrLf, "")
        Return locks

    End Function

    Private Function RunHandle(ByVal handleExePath As String, ByVal filePath As String) As String
        Dim output As String = String.Empty
        Try
            ' Redirecting standard output requires UseShellExecute to be False. The path is
            ' wrapped in double quotes so that a path with spaces stays one argument.
            Dim info As New System.Diagnostics.ProcessStartInfo() With {
                 .FileName = handleExePath,
                 .Arguments = Chr(34) & filePath & Chr(34),
                 .RedirectStandardOutput = True,
                 .UseShellExecute = False,
                 .CreateNoWindow = True
            }

            Using proc As System.Diagnostics.Process = System.Diagnostics.Process.Start(info)
                Using sr As System.IO.StreamReader = proc.StandardOutput
                    ' ReadToEnd returns once the tool closes its output, which serves as the wait
                    ' for the process; the exit code is not checked.
                    output = sr.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            ' Start failures, such as a missing executable, are written to the console, and the
            ' empty output is returned instead of an error being raised.
            Console.WriteLine("Error running handle.exe: " + ex.Message)
        End Try

        Return output
    End Function
    ''' <summary>
    ''' Tries to open the file for read/write with no sharing and releases it at once. Any
    ''' IOException counts as locked, and because FileNotFoundException derives from IOException, a
    ''' missing file also returns True. Other exceptions, such as UnauthorizedAccessException for a
    ''' read-only or denied file, are not caught and propagate.
    ''' </summary>
    Public Function IsFileLocked(ByVal filePath As String) As Boolean
        Try
            ' The empty Using block only opens the handle and releases it immediately.
            Using fs As IO.FileStream = IO.File.Open(filePath, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
            End Using
        Catch e As IOException
            Return True
        End Try

        Return False
    End Function
End Module
