' The security and file jobs of the main program: PGP and the secure envelope of a profile's run
' (vbSecurity, as Start.ImportExport calls them after the export), decrypting a file, unpacking a
' secure envelope and anonymizing ISO 20022 files (Action menu). The keys and the certificate in
' data/ were made for these tests. A run's export stops at the licence (no key is made), so the
' run's steps are called as ImportExport calls them, behind it.
Imports System.IO
Imports System.Windows.Forms
Imports Org.BouncyCastle.Bcpg.OpenPgp
Imports Xunit

Public Class SecurityTests
    Implements IDisposable

    Private ReadOnly sWorkingFolder As String = Environment.CurrentDirectory

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = sWorkingFolder
    End Sub

    Private Shared ReadOnly sData As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")

    ' A new folder, the process's working folder while the test runs (the key store is a file
    ' there), with a pain.001 payment file from Nordlys AS to Ola Hansen.
    Private Shared Function NewFolder() As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "sec" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sFolder)
        Environment.CurrentDirectory = sFolder
        File.WriteAllText(Path.Combine(sFolder, "pain001.xml"),
            "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf &
            "<Document xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.001.001.03""><CstmrCdtTrfInitn>" &
            "<GrpHdr><MsgId>M1</MsgId><CreDtTm>2024-05-20T10:00:00</CreDtTm><NbOfTxs>1</NbOfTxs><CtrlSum>125.00</CtrlSum><InitgPty><Nm>Nordlys AS</Nm></InitgPty></GrpHdr>" &
            "<PmtInf><PmtInfId>P1</PmtInfId><PmtMtd>TRF</PmtMtd><ReqdExctnDt>2024-05-20</ReqdExctnDt><Dbtr><Nm>Nordlys AS</Nm></Dbtr>" &
            "<DbtrAcct><Id><IBAN>NO8330001234567</IBAN></Id></DbtrAcct><DbtrAgt><FinInstnId><BIC>DNBANOKK</BIC></FinInstnId></DbtrAgt>" &
            "<CdtTrfTxInf><PmtId><EndToEndId>E1</EndToEndId></PmtId><Amt><InstdAmt Ccy=""NOK"">125.00</InstdAmt></Amt>" &
            "<Cdtr><Nm>Ola Hansen</Nm></Cdtr><CdtrAcct><Id><Othr><Id>99991111111</Id></Othr></Id></CdtrAcct></CdtTrfTxInf></PmtInf>" &
            "</CstmrCdtTrfInitn></Document>")
        Return sFolder
    End Function

    ' The output setup as the setup's security screen saves it.
    Private Shared Function SecuritySetup(ByVal sPassword As String) As valdeNia.FileSetup
        Dim oSetup As New valdeNia.FileSetup
        oSetup.secEncrypt = True
        oSetup.secSign = True
        oSetup.secCypher = "AES_256"
        oSetup.secHash = "SHA256"
        oSetup.secCompression = "ZIP"
        oSetup.secFileNameBankPublicKey = Path.Combine(sData, "bank.asc")
        oSetup.secOurPrivateKey = Path.Combine(sData, "our.sec.asc")
        oSetup.secUserID = "betaling@nordlys.test"
        oSetup.secPassword = PelnoVik.vb_Utils.BBEncrypt(sPassword, 8197, False)
        Return oSetup
    End Function

    ' PGP (AddPGPSecurity, as ImportExport calls it for an output setup that encrypts and signs):
    ' the file is encrypted for the bank's public key, then signed with our private key.
    <Fact>
    Public Sub PGP_EncryptsForTheBankAndSignsWithOurKey()
        Dim sFolder As String = NewFolder()
        Dim sFile As String = Path.Combine(sFolder, "pain001.xml")
        Dim sPlain As String = File.ReadAllText(sFile)
        Dim aExport(19, 0) As String
        aExport(0, 0) = " 2"
        aExport(1, 0) = CStr(valdeNia.BabelFiles.FileType.Pain001)
        aExport(3, 0) = sFile

        PelnoVik.vbSecurity.AddPGPSecurity(aExport, 0, SecuritySetup("Hemmelig passord"))

        ' The file is now our signed message holding the bank's encrypted one.
        Dim oSigned As PgpObjectFactory = Unpack(PgpUtilities.GetDecoderStream(New MemoryStream(File.ReadAllBytes(sFile))))
        Dim oOnePass As PgpOnePassSignature = CType(oSigned.NextPgpObject(), PgpOnePassSignatureList)(0)
        Dim oLiteral As PgpLiteralData = oSigned.NextPgpObject()
        Dim aEncrypted() As Byte = Org.BouncyCastle.Utilities.IO.Streams.ReadAll(oLiteral.GetInputStream())
        Dim oOurKey As PgpPublicKey = New PgpSecretKeyRingBundle(PgpUtilities.GetDecoderStream(New MemoryStream(File.ReadAllBytes(Path.Combine(sData, "our.sec.asc"))))).GetSecretKey(oOnePass.KeyId).PublicKey
        oOnePass.InitVerify(oOurKey)
        oOnePass.Update(aEncrypted)
        Assert.True(oOnePass.Verify(CType(oSigned.NextPgpObject(), PgpSignatureList)(0)))

        Dim oEncrypted As PgpPublicKeyEncryptedData = CType(New PgpObjectFactory(PgpUtilities.GetDecoderStream(New MemoryStream(aEncrypted))).NextPgpObject(), PgpEncryptedDataList)(0)
        Dim oBankKey As PgpSecretKey = New PgpSecretKeyRingBundle(PgpUtilities.GetDecoderStream(New MemoryStream(File.ReadAllBytes(Path.Combine(sData, "bank.sec.asc"))))).GetSecretKey(oEncrypted.KeyId)
        Dim oPlain As PgpLiteralData = Unpack(oEncrypted.GetDataStream(oBankKey.ExtractPrivateKey(Nothing))).NextPgpObject()
        Assert.Equal(sPlain, New StreamReader(oPlain.GetInputStream()).ReadToEnd())

        ' A wrong passphrase for our key: the signing stops with the library's error.
        File.WriteAllText(aExport(3, 0), sPlain)
        Assert.Throws(Of PgpException)(Sub() PelnoVik.vbSecurity.AddPGPSecurity(aExport, 0, SecuritySetup("Feil passord")))
    End Sub

    ' The run's backup (Start.Backup, as ImportExport calls it after the export): the input file
    ' moves and the output file is copied into the output setup's backup folder, under names
    ' that tell the date, the setup, in or out, and the file's number. The setups name their
    ' files with Windows' separator, as the program's users do.
    <Fact>
    Public Sub Backup_KeepsTheRunsInputAndOutputFilesInTheBackupFolder()
        Dim sFolder As String = NewFolder()
        Dim sBackup As String = Path.Combine(sFolder, "backup")
        Dim oProfile As New valdeNia.Profile
        For i As Integer = 1 To 2
            Dim oSetup As valdeNia.FileSetup = oProfile.FileSetups.Add()
            oSetup.FileSetup_ID = i
            oSetup.FileSetupOut = 3 - i
            oSetup.BackupIn = (i = 1)
            oSetup.BackupOut = (i = 2)
        Next
        oProfile.FileSetups(1).FromAccountingSystem = True
        Dim aImport(13, 0) As String, aExport(19, 0) As String
        aImport(1, 0) = sFolder & "\pain001.xml" : aImport(2, 0) = "1" : aImport(3, 0) = "0" : aImport(5, 0) = " 1" : aImport(6, 0) = ""
        aExport(0, 0) = " 2" : aExport(3, 0) = sFolder & "\bank.xml" : aExport(8, 0) = "1" : aExport(9, 0) = ""
        File.WriteAllText(aExport(3, 0), "to the bank")

        ' With no backup folder in the setup or the profile nothing is kept, and the input stays.
        Assert.False(PelnoVik.Start.Backup(aImport, aExport, oProfile, True, False, Nothing, True, True))
        Assert.True(File.Exists(Path.Combine(sFolder, "pain001.xml")))

        oProfile.FileSetups(2).BackupPath = sBackup
        Assert.True(PelnoVik.Start.Backup(aImport, aExport, oProfile, True, False, Nothing, True, True))

        Dim aNames() As String = Directory.GetFiles(sBackup).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f.Substring(14)).ToArray()
        Assert.Matches("^" & Format(Now, "yyyyMMdd") & "_\d{4}_01IA1__pain001\.xml$", aNames(0))
        Assert.Matches("^\d{8}_\d{4}_02OB1__bank\.xml$", aNames(1))
        Assert.False(File.Exists(Path.Combine(sFolder, "pain001.xml")))
        Assert.True(File.Exists(Path.Combine(sFolder, "bank.xml")))
    End Sub

    ' The secure envelope (AddSecureEnvelope, as ImportExport calls it): the file, packed, in a
    ' signed ApplicationRequest under its own name; "Unpack secure envelope" (Action menu) gives
    ' it back beside it as <name>_Unpacked.
    <Fact>
    Public Sub SecureEnvelope_MadeByTheRunIsUnpackedByTheMenu()
        Dim sFolder As String = NewFolder()
        Dim sFile As String = Path.Combine(sFolder, "pain001.xml")
        Dim sPlain As String = File.ReadAllText(sFile)
        Dim oSetup As valdeNia.FileSetup = EnvelopeSetup()

        Assert.True(PelnoVik.vbSecurity.AddSecureEnvelope(sFile, 0, oSetup, True, False, Nothing))
        Dim sEnvelope As String = File.ReadAllText(sFile)
        Assert.Matches("^<ApplicationRequest .*<CustomerId>NORDLYS01</CustomerId>.*<TargetId>1234567890</TargetId>.*<Content>.*</Content><Signature>.*<SignatureValue>.+</SignatureValue>", sEnvelope)
        Assert.DoesNotContain("Ola Hansen", sEnvelope)

        Assert.Equal("62102 languagestring is missing.", RunMenu(Function(f) f.mnuExtractSecureEnvelope, sFile))
        Assert.Equal(sPlain, File.ReadAllText(Path.Combine(sFolder, "pain001_Unpacked.xml")))

        ' A file that is no envelope: the menu says so (62101) and writes nothing.
        File.WriteAllText(Path.Combine(sFolder, "plain.xml"), sPlain)
        Assert.Equal("62101 languagestring is missing.", RunMenu(Function(f) f.mnuExtractSecureEnvelope, Path.Combine(sFolder, "plain.xml")))
        Assert.False(File.Exists(Path.Combine(sFolder, "plain_Unpacked.xml")))
    End Sub

    ' Decrypt (Action menu) writes the payload of a bank's enveloped file beside it, as Decrypted_<name>.
    <Fact>
    Public Sub Decrypt_WritesThePayloadOfTheBanksEnvelope()
        Dim sFolder As String = NewFolder()
        Dim sOCR As String = "NY000010" & New String("0"c, 72) & vbCrLf & "NY000089" & New String("0"c, 72) & vbCrLf
        Dim sFile As String = Path.Combine(sFolder, "ocr.xml")
        File.WriteAllText(sFile, "<ApplicationResponse xmlns=""http://bxd.fi/xmldata/""><CustomerId>NORDLYS01</CustomerId><Compressed>true</Compressed>" &
            "<CompressionMethod>GZIP</CompressionMethod><Content>" & Convert.ToBase64String(PelnoVik.vbSecurity.GZIPCompress(Text.Encoding.ASCII.GetBytes(sOCR))) & "</Content></ApplicationResponse>")

        valdeNia.bb_utils.ExportDecryptedFile(sFile, Path.Combine(sFolder, "Decrypted_ocr.xml"), False)
        Assert.Equal(sOCR, File.ReadAllText(Path.Combine(sFolder, "Decrypted_ocr.xml")))

        ' A file with no Content is left alone.
        valdeNia.bb_utils.ExportDecryptedFile(Path.Combine(sFolder, "pain001.xml"), Path.Combine(sFolder, "Decrypted_pain001.xml"), False)
        Assert.False(File.Exists(Path.Combine(sFolder, "Decrypted_pain001.xml")))
    End Sub

    ' Anonymize ISO 20022 files (Action menu) replaces the fields that Mapping\AnonymizeISO20022.xml
    ' names in a copy of the file, <name>_Anonymized.
    <Fact>
    Public Sub Anonymize_ReplacesNamesAndAccountsInACopy()
        Dim sFolder As String = NewFolder()

        Assert.Equal("62103 languagestring is missing.", RunMenu(Function(f) f.mnuAnonymizeISO20022, Path.Combine(sFolder, "pain001.xml")))

        Dim sCopy As String = File.ReadAllText(Path.Combine(sFolder, "pain001_Anonymized.xml"))
        Assert.DoesNotContain("Nordlys", sCopy)
        Assert.DoesNotContain("Ola Hansen", sCopy)
        Assert.DoesNotContain("99991111111", sCopy)
        Assert.DoesNotContain("NO8330001234567", sCopy)
        Assert.Contains("<Cdtr><Nm>Navn</Nm></Cdtr><CdtrAcct><Id><Othr><Id>86011117947</Id>", sCopy)
        Assert.Contains("<InstdAmt Ccy=""NOK"">125.00</InstdAmt>", sCopy)

        ' A file that is no ISO 20022 file gets no copy.
        File.WriteAllText(Path.Combine(sFolder, "telepay.txt"), "AH200TBII0515")
        Assert.Null(RunMenu(Function(f) f.mnuAnonymizeISO20022, Path.Combine(sFolder, "telepay.txt")))
        Assert.False(File.Exists(Path.Combine(sFolder, "telepay_Anonymized.txt")))
    End Sub

    ' Runs an item of the main window's menu (the window is made, not opened: its Load reads the
    ' licence), picks sFile in the file dialog it opens, and gives the message it then shows.
    Private Shared Function RunMenu(ByVal Item As Func(Of PelnoVik.frmStart, ToolStripMenuItem), ByVal sFile As String) As String
        Dim sShown As String = Nothing
        Dim oItem As ToolStripMenuItem = Item(New PelnoVik.frmStart)
        UiScript.Run(AddressOf oItem.PerformClick,
            Function(f As Form) As Boolean
                Dim oOpen As Button = UiScript.All(Of Button)(f).FirstOrDefault(Function(b) b.Text = "Open")
                If oOpen Is Nothing Then Return False
                UiScript.All(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sFile
                f.BeginInvoke(New Action(AddressOf oOpen.PerformClick))
                Return True
            End Function,
            Function(f As Form) As Boolean
                If f.GetType().Name <> "MessageBoxForm" Then Return False
                sShown = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                f.DialogResult = DialogResult.OK
                Return True
            End Function)
        Return sShown
    End Function

    ' The file setup of a signed, compressed secure envelope of customer NORDLYS01.
    Private Shared Function EnvelopeSetup() As valdeNia.FileSetup
        Dim oSetup As New valdeNia.FileSetup
        oSetup.secSecureEnvelope = True
        oSetup.secUserID = "NORDLYS01"
        oSetup.secCompression = "GZIP"
        oSetup.secFileNamePublicKey = Path.Combine(sData, "envelope.pfx")
        oSetup.secPassword = PelnoVik.vb_Utils.BBEncrypt("Hemmelig passord", 8197, False)
        Return oSetup
    End Function

    ' The packets inside the compressed packet that the stream begins with.
    Private Shared Function Unpack(ByVal oStream As Stream) As PgpObjectFactory
        Dim oCompressed As PgpCompressedData = New PgpObjectFactory(oStream).NextPgpObject()
        Return New PgpObjectFactory(oCompressed.GetDataStream())
    End Function

    ' A file without an extension, in a folder whose name has a dot, is unpacked beside it as
    ' <name>_Unpacked.
    <Fact>
    Public Sub SecureEnvelope_WithoutExtension_InAFolderWithADot_IsUnpackedBesideIt()
        Dim sFolder As String = NewFolder()
        Dim sPlain As String = File.ReadAllText(Path.Combine(sFolder, "pain001.xml"))
        Dim oSetup As valdeNia.FileSetup = EnvelopeSetup()
        Assert.True(PelnoVik.vbSecurity.AddSecureEnvelope(Path.Combine(sFolder, "pain001.xml"), 0, oSetup, True, False, Nothing))
        Dim sSub As String = Directory.CreateDirectory(Path.Combine(sFolder, "ola.nordmann")).FullName
        File.Move(Path.Combine(sFolder, "pain001.xml"), Path.Combine(sSub, "pain001"))

        Assert.Equal("62102 languagestring is missing.", RunMenu(Function(f) f.mnuExtractSecureEnvelope, Path.Combine(sSub, "pain001")))
        Assert.Equal(sPlain, File.ReadAllText(Path.Combine(sSub, "pain001_Unpacked")))
    End Sub

End Class
