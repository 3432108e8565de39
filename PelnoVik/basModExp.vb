Option Strict Off

Imports System.Runtime.InteropServices

''' <summary>
''' This module declares the entry points of diCrPKI.dll and wraps a few of them so they return
''' Visual Basic strings. String parameters are marshalled with VBByRefStr, so the library writes
''' into the caller's string in place. Any string meant to receive output must therefore be
''' allocated to the stated length first. The wrappers follow one pattern: call once with an empty
''' buffer and zero length to learn the size, allocate that many characters, then call again. A
''' result of zero or less from the sizing call is treated as failure.
''' </summary>
Module basModExp

    '=========================================================================
    '
    ' Visual Basic declarations for the CryptoSys PKI library (diCrPKI.dll)
    '
    '=========================================================================
    ' General constants


    ' ENCRYPT/DECRYPT options for TDEA functions
    Public Const ENCRYPT As Integer = -1
    ''' <summary>
    ''' ENCRYPT and DECRYPT are -1 and 0, the values of True and False in Visual Basic, so a Boolean
    ''' converted with CInt selects the direction directly.
    ''' </summary>
    Public Const DECRYPT As Integer = 0

    '  ENCRYPT/DECRYPT options for PKI_DirCipher function
    Public Const PKI_DIR_ENCRYPT As Integer = -1 '  (This value chosen to align with MS usage)
    Public Const PKI_DIR_DECRYPT As Integer = 0 '   Required to be ZERO

    ' Define size (in bytes) of hash digest values returned from PKI_Hash functions
    Public Const PKI_MAX_HASH_BYTES As Integer = 64
    Public Const PKI_SHA1_BYTES As Integer = 20
    Public Const PKI_SHA224_BYTES As Integer = 28
    Public Const PKI_SHA256_BYTES As Integer = 32
    Public Const PKI_SHA384_BYTES As Integer = 48
    Public Const PKI_SHA512_BYTES As Integer = 64
    Public Const PKI_MD5_BYTES As Integer = 16
    Public Const PKI_MD2_BYTES As Integer = 16

    ' Define size (in characters) of hash digest HEX/BASE64 strings
    Public Const PKI_MAX_HASH_CHARS As Integer = 128
    ''' <summary>
    ''' Each character count is twice the matching byte count because hex uses two digits per byte.
    ''' For example, SHA-1 has 20 bytes, which gives 40 characters.
    ''' </summary>
    Public Const PKI_SHA1_CHARS As Integer = 40
    Public Const PKI_SHA224_CHARS As Integer = 56
    Public Const PKI_SHA256_CHARS As Integer = 64
    Public Const PKI_SHA384_CHARS As Integer = 96
    Public Const PKI_SHA512_CHARS As Integer = 128
    Public Const PKI_MD5_CHARS As Integer = 32
    Public Const PKI_MD2_CHARS As Integer = 32
    ''' <summary>
    ''' This is the character maximum, not the byte maximum. A buffer of 128 characters holds the
    ''' hex form of the largest digest, which is 64 bytes of SHA-512.
    ''' </summary>
    Public Const PKI_MAX_HASH_LEN As Integer = PKI_MAX_HASH_CHARS

    ' Define block sizes and key sizes for common ciphers
    ' Fundamentally, AES block size is now 128 bits
    Public Const PKI_BLK_TDEA_BYTES As Integer = 8
    ''' <summary>
    ''' The AES block is 16 bytes and the TDEA block is 8 bytes. A 24-byte TDEA key is three 8-byte
    ''' DES keys.
    ''' </summary>
    Public Const PKI_BLK_AES_BYTES As Integer = 16
    ' This is just for TDEA
    Public Const PKI_KEYSIZE_TDEA_BYTES As Integer = 24
    ' Maximum key size for symmetric ciphers
    Public Const PKI_KEYSIZE_MAX_BYTES As Integer = 32

    ' Recommended size (in bytes) of binary seed to RNG
    Public Const PKI_RNG_SEED_BYTES As Integer = 64


    '=========================================================================
    ' All EXTENDED constants (can be used in any PKI_... function)

    ' Default values
    Public Const PKI_DEFAULT As Integer = 0

    ' Signature algorithms (RSA)
    ' These first signature algorithms are legal in PKCS#7/CMS (RFC 2315)
    Public Const PKI_SIG_SHA1RSA As Integer = 0 ' SHA-1 with RSA (aka PKI_SIG_DEFAULT)
    ''' <summary>
    ''' The signature algorithm numbers follow the same sequence as the PKI_HASH_ numbers below: 0
    ''' SHA-1, 1 MD5, 2 MD2, 3 SHA-256, 4 SHA-384, 5 SHA-512, 6 SHA-224. Keep the two lists aligned
    ''' if either changes.
    ''' </summary>
    Public Const PKI_SIG_MD5RSA As Integer = 1 ' MD5 with RSA
    Public Const PKI_SIG_MD2RSA As Integer = 2 ' MD2 with RSA

    ' Extended signature algorithms (not necessarily legal in CMS)
    Public Const PKI_SIG_SHA256RSA As Integer = 3 ' SHA-256 with RSA
    Public Const PKI_SIG_SHA384RSA As Integer = 4 ' SHA-384 with RSA
    Public Const PKI_SIG_SHA512RSA As Integer = 5 ' SHA-512 with RSA
    Public Const PKI_SIG_SHA224RSA As Integer = 6 ' SHA-224 with RSA

    ' PBE algorithms
    ' These first PBE algorithms are legal in PKCS#12
    Public Const PKI_PBE_SHA1_3DES As Integer = 0
    Public Const PKI_PBE_MD5_DES As Integer = 1
    Public Const PKI_PBE_MD2_DES As Integer = 2
    Public Const PKI_PBE_SHA_DES As Integer = 3

    ' Extended PBE algorithm. Must also set live bytes in iOptions
    ' Deprecated constants retained for legacy programs
    Public Const PKI_PBES2_3DES As Integer = 4 ' WARNING: Deprecated. Use  PBE_PBES2 + ...
    Public Const PKI_PBE_PBES2 As Integer = 4096 ' WARNING: Deprecated. Select the required PBE scheme using AES

    ' One-way hash algorithms (does NOT include (deprecated) RIPEMD160)
    ' PKI_HASH must be >= 0 and < 16 to avoid clash with option flags and digest length
    Public Const PKI_HASH_SHA1 As Integer = 0
    ''' <summary>
    ''' The algorithm sits in the low four bits and option flags start at &amp;H10 or above, so they
    ''' can be added without colliding. For example, PKI_HASH_SHA256 + PKI_HASH_MODE_TEXT = 3 +
    ''' 65536 = 65539, and the low bits still give 3.
    ''' </summary>
    Public Const PKI_HASH_MD5 As Integer = 1
    Public Const PKI_HASH_MD2 As Integer = 2
    ' Extended algorithms - might not be available on all systems
    Public Const PKI_HASH_SHA256 As Integer = 3
    Public Const PKI_HASH_SHA384 As Integer = 4
    Public Const PKI_HASH_SHA512 As Integer = 5
    Public Const PKI_HASH_SHA224 As Integer = 6

    ' Options for One-way Hash functions
    ' Note that the default behaviour is as if PKI_HASH_BINARY and PKI_HASH_LOWERHEX were specified
    Public Const PKI_HASH_MODE_TEXT As Integer = 65536 ' input is CST text format - default is BINARY

    ' Options for RSA PrivateKey and PublicKey handling functions
    Public Const PKI_KEYGEN_INDICATE As Integer = &H10 ' Indicate progress in generating prime values
    ''' <summary>
    ''' Flag values repeat across families. &amp;H20 is also PKI_EMSIG_PKCSV1_5 and
    ''' PKI_X509_KEYUSAGE_KEYCERTSIGN, and &amp;H10 is also PKI_PFX_NO_PRIVKEY, PKI_XML_EXCLPRIVATE,
    ''' PKI_EME_OAEP and PKI_BC_TDEA. Combine only the flags listed for the function being called.
    ''' </summary>
    Public Const PKI_KEY_NODELAY As Integer = &H20 ' Do NOT insert a (non-cryptographically secure) delay
    ' when reading or writing key files - default is to insert delay if needed
    ' to avoid brute-force PIN guessing attacks.
    Public Const PKI_KEY_FORMAT_PEM As Integer = &H10000 ' Text file in PEM format (base-64 BER)
    Public Const PKI_KEY_FORMAT_SSL As Integer = &H20000 ' Old OpenSSL/PKCS#1 definition

    ' Options for RSA_IsKeyRSA()
    Public Const PKI_VALID_PUBLICKEY As Integer = &H1
    ''' <summary>
    ''' PKI_VALID_PRIVATEKEY is zero, so passing PKI_DEFAULT to RSA_CheckKey asks for the same
    ''' private-key check.
    ''' </summary>
    Public Const PKI_VALID_PRIVATEKEY As Integer = &H0

    ' Options for PFX functions
    Public Const PKI_PFX_NO_PRIVKEY As Integer = &H10 ' Include only certificate chain

    ' Options for RSA_ToXMLString
    Public Const PKI_XML_RSAKEYVALUE As Integer = &H1 ' Use <RSAKeyValue> format, not MS format
    Public Const PKI_XML_EXCLPRIVATE As Integer = &H10 ' Exclude private key if present
    Public Const PKI_XML_HEXBINARY As Integer = &H100 ' Add HexBinary attribute in MS format XML string

    ' Options for RSA Encryption scheme padding (PKI_EME_)
    Public Const PKI_EME_DEFAULT As Integer = 0
    ''' <summary>
    ''' The default and PKCS#1 v1.5 share the value 0, so leaving the padding option unset selects
    ''' v1.5 encryption padding.
    ''' </summary>
    Public Const PKI_EME_PKCSV1_5 As Integer = 0
    Public Const PKI_EME_OAEP As Integer = &H10

    ' Options for RSA Signature scheme padding (PKI_EMSIG_)
    Public Const PKI_EMSIG_DEFAULT As Integer = PKI_EMSIG_PKCSV1_5
    ''' <summary>
    ''' PKI_EMSIG_DEFAULT above is defined in terms of this constant. Module constants resolve
    ''' regardless of declaration order, so it equals &amp;H20.
    ''' </summary>
    Public Const PKI_EMSIG_PKCSV1_5 As Integer = &H20
    Public Const PKI_EMSIG_DIGESTONLY As Integer = &H1000
    Public Const PKI_EMSIG_DIGINFO As Integer = &H2000
    ''' <summary>
    ''' This flag is added to the options of RSA_EncodeMsg in Create_Autack_Signature.
    ''' </summary>
    Public Const PKI_EMSIG_ISO9796 As Integer = &H100000

    ' Options for X.509 Certificate handling functions
    Public Const PKI_X509_FORMAT_PEM As Integer = &H10000 ' PEM format
    ''' <summary>
    ''' These format values match PKI_KEY_FORMAT_PEM and PKI_KEY_FORMAT_SSL, and &amp;H10000 is also
    ''' PKI_CMS_FORMAT_BASE64. They are the same bits with a meaning that depends on the function.
    ''' </summary>
    Public Const PKI_X509_FORMAT_BIN As Integer = &H20000 ' Raw DER-encoded ASN.1
    Public Const PKI_X509_REQ_KLUDGE As Integer = &H100000 ' Include useless attribute when signing a CSR
    Public Const PKI_X509_LATIN1 As Integer = &H400000 ' Input text is in ISO8859-1 format (interconverts with UTF8)
    Public Const PKI_X509_UTF8 As Integer = &H800000 ' Input text is in UTF-8 format (Default in SMIME v3)
    Public Const PKI_X509_NO_BASIC As Integer = &H2000000 ' Don't include Basic Constraint extension in new cert
    Public Const PKI_X509_CA_TRUE As Integer = &H4000000 ' Set "Is a CA" = TRUE in new cert
    Public Const PKI_X509_VERSION1 As Integer = &H8000000 ' Attempt to create X.509 version 1 cert

    ' Options for the CMS and PKCS#7 functions
    Public Const PKI_CMS_FORMAT_BASE64 As Integer = &H10000 ' Store P7 content in base64 format. Default is binary
    Public Const PKI_CMS_EXCLUDE_CERTS As Integer = &H100 ' Do NOT include any certificates
    Public Const PKI_CMS_EXCLUDE_DATA As Integer = &H200 ' Do NOT include any data
    Public Const PKI_CMS_INCLUDE_ATTRS As Integer = &H800 ' Include authenticated attributes
    Public Const PKI_CMS_ADD_SIGNTIME As Integer = &H1000 ' Add SigningTime attribute
    Public Const PKI_CMS_ADD_SMIMECAP As Integer = &H2000 ' Add SMIME Capabilities attributes
    Public Const PKI_CMS_CERTS_ONLY As Integer = &H400 ' Look in the 'certificates' element only
    Public Const PKI_CMS_NO_OUTER As Integer = &H2000000 ' This string has outer content info removed
    Public Const PKI_CMS_ALT_ALGID As Integer = &H4000000 ' Write alternative ASN1 algorithm identifiers

    ' Keypair generation - Exponent precision in RSA_MakeKeys function
    ' Added v3.6.2 to match CryptoSys PKI v2
    Public Const PKI_RSAEXP_EQ_3 As Integer = &H0 ' The default
    ''' <summary>
    ''' These values are indexes, not the exponent itself. For example, PKI_RSAEXP_EQ_65537 is 4,
    ''' and 0 selects exponent 3.
    ''' </summary>
    Public Const PKI_RSAEXP_EQ_5 As Integer = &H1
    Public Const PKI_RSAEXP_EQ_17 As Integer = &H2
    Public Const PKI_RSAEXP_EQ_257 As Integer = &H3
    Public Const PKI_RSAEXP_EQ_65537 As Integer = &H4

    ' Key Usage Flags for X509_MakeCert function for RSA Personal Certificates
    Public Const PKI_X509_KEYUSAGE_DIGITALSIGNATURE As Integer = &H1
    Public Const PKI_X509_KEYUSAGE_NONREPUDIATION As Integer = &H2
    Public Const PKI_X509_KEYUSAGE_KEYENCIPHERMENT As Integer = &H4
    Public Const PKI_X509_KEYUSAGE_DATAENCIPHERMENT As Integer = &H8
    Public Const PKI_X509_KEYUSAGE_KEYAGREEMENT As Integer = &H10
    Public Const PKI_X509_KEYUSAGE_KEYCERTSIGN As Integer = &H20
    Public Const PKI_X509_KEYUSAGE_CRLSIGN As Integer = &H40
    Public Const PKI_X509_KEYUSAGE_ENCIPHERONLY As Integer = &H80
    Public Const PKI_X509_KEYUSAGE_DECIPHERONLY As Integer = &H100

    ' Return codes from X509_CertIsValidNow()
    Public Const PKI_X509_EXPIRED As Integer = -1
    ''' <summary>
    ''' X509_CertIsValidNow gives 0 for a certificate valid now and -1 for an expired one. Test
    ''' against these constants rather than treating the result as a Boolean, because 0 means valid.
    ''' </summary>
    Public Const PKI_X509_VALID_NOW As Integer = 0

    ' Return codes from X509_VerifyCert()
    Public Const PKI_X509_VERIFY_SUCCESS As Integer = 0
    ''' <summary>
    ''' Success is 0 here as well, so a nonzero result from X509_VerifyCert is the failure case.
    ''' </summary>
    Public Const PKI_X509_VERIFY_FAILURE As Integer = -1

    ' (Optional) Results from CNV_CheckUTF8()
    Public Const PKI_CHRS_NOT_UTF8 As Integer = 0
    ''' <summary>
    ''' The four CNV_CheckUTF8 results run from 0 to 3. Only 0 means the text is not valid UTF-8.
    ''' </summary>
    Public Const PKI_CHRS_ALL_ASCII As Integer = 1
    Public Const PKI_CHRS_ANSI8 As Integer = 2
    Public Const PKI_CHRS_MULTIBYTE As Integer = 3

    ' Options to PKI_QueryCert()
    Public Const PKI_QUERY_GETTYPE As Integer = &H100000
    ' Return codes from PKI_QueryCert()
    Public Const PKI_QUERY_NUMBER As Integer = 1
    Public Const PKI_QUERY_STRING As Integer = 2

    ' Options to RNG initialisation
    Public Const PKI_RNG_STRENGTH_112 As Integer = 0
    Public Const PKI_RNG_STRENGTH_128 As Integer = 1

    ' Block cipher algorithms
    Public Const PKI_BC_TDEA As Integer = &H10
    ' Redefinitions for clarity
    Public Const PKI_BC_DESEDE3 As Integer = PKI_BC_TDEA ' = 3DES
    Public Const PKI_BC_3DES As Integer = PKI_BC_TDEA ' = 3TDEA
    ''' <summary>
    ''' AES-128 is &amp;H20 = 32, twice the TDEA value of 16.
    ''' </summary>
    Public Const PKI_BC_AES128 As Integer = &H20 '=32
    ''' <summary>
    ''' AES-192 is the Or of AES-128 and TDEA: &amp;H20 Or &amp;H10 = &amp;H30 = 48. Because it
    ''' shares bits with both, compare algorithm values for equality. Testing a single bit with And
    ''' would also match AES-192.
    ''' </summary>
    Public Const PKI_BC_AES192 As Integer = PKI_BC_AES128 Or PKI_BC_TDEA
    Public Const PKI_BC_AES256 As Integer = &H40

    ' Encryption modes for symmetric cipher algorithms
    Public Const PKI_MODE_ECB As Integer = &H0
    ''' <summary>
    ''' Mode values step in &amp;H100, above every algorithm value, so an algorithm and a mode do
    ''' not overlap when combined. For example, &amp;H20 Or &amp;H100 = &amp;H120.
    ''' </summary>
    Public Const PKI_MODE_CBC As Integer = &H100
    Public Const PKI_MODE_OFB As Integer = &H200
    Public Const PKI_MODE_CFB As Integer = &H300
    Public Const PKI_MODE_CTR As Integer = &H400

    ' Key-transport algorithms
    Public Const PKI_KT_RSAES_PKCS As Integer = &H0 ' Default
    ''' <summary>
    ''' RSAES-PKCS is 0 and therefore the default. KEM is selected only when &amp;H2000 is set.
    ''' </summary>
    Public Const PKI_KT_RSA_KEM As Integer = &H2000 ' KEM - WARNING experimental.

    ' KDF (Key Derivation Function)
    Public Const PKI_KDF_KDF2 As Integer = &H0


    '==============================
    ' PUBLIC FUNCTIONS
    '==============================

    ' ######################  CMS  ######################################
    ' Engine to make a new data file based on an input file
    ' (Note that the actual data is not used in this function, just its length)
    Declare Function CMS_MakeEnvData Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertList As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSeed As String, _
         ByVal nSeedLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Engine to make a new data file from a string
    ' (Note that the actual data is not used in this function, just its length)
    Declare Function CMS_MakeEnvDataFromString Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDataIn As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertList As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSeed As String, _
         ByVal nSeedLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Read and decrypt data from an enveloped data file
    Declare Function CMS_ReadEnvData Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
       ByVal nOptions As Integer) As Integer

    ' Read and decrypt data from an enveloped data file and return string
    Declare Function CMS_ReadEnvDataToString Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDataOut As String, _
       ByVal nDataLen As Integer, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
       ByVal nOptions As Integer) As Integer

    ' Make signed data file including the data to be signed
    Declare Function CMS_MakeSigData Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertList As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nOptions As Integer) As Integer

    ' Make signed data file including the data to be signed
    Declare Function CMS_MakeSigDataFromString Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDataIn As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertList As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nOptions As Integer) As Integer

    ' Make signed data file including a pre-computed SigValue
    Declare Function CMS_MakeSigDataFromSigValue Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
         ByRef abSigValue As Byte, _
         ByVal nSigLen As Integer, _
         ByRef abData As Byte, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertList As String, _
         ByVal nOptions As Integer) As Integer

    ' Make signed data file without the data to be signed
    Declare Function CMS_MakeDetachedSig Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strHexDigest As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertList As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nOptions As Integer) As Integer

    ' Read data from a signed data file
    Declare Function CMS_ReadSigData Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
       ByVal nOptions As Integer) As Integer

    ' Read data from a signed data file and return as a string
    Declare Function CMS_ReadSigDataToString Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDataOut As String, _
       ByVal nDataLen As Integer, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
       ByVal nOptions As Integer) As Integer

    ' Get the message digest from the signature but do not verify
    Declare Function CMS_GetSigDataDigest Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strHexDigest As String, _
         ByVal nHexDigestLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         ByVal nOptions As Integer) As Integer

    ' Verify a signed data file
    Declare Function CMS_VerifySigData Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strHexDigest As String, _
         ByVal nOptions As Integer) As Integer

    ' Query file for number of signers or to get details of signers
    Declare Function CMS_QuerySigData Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDataOut As String, _
       ByVal nDataLen As Integer, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strQuery As String, _
       ByVal nOptions As Integer) As Integer

    ' Query enveloped-data file to get number of recipients or details
    Declare Function CMS_QueryEnvData Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDataOut As String, _
       ByVal nDataOutLen As Integer, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strQuery As String, _
       ByVal nOptions As Integer) As Integer

    ' ########################  RSA  #####################################
    ' Generate private and public keys
    Declare Function RSA_MakeKeys Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPubKeyFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPvkKeyFile As String, _
         ByVal nBits As Integer, _
         ByVal nExpFermat As Integer, _
         ByVal nTests As Integer, _
         ByVal nCount As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSeed As String, _
         ByVal nSeedLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Read PEM EPK file into EPK string
    Declare Function RSA_ReadEncPrivateKey Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nKeyMaxLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strEpkFileName As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         ByVal nOptions As Integer) As Integer

    ' Read file containing key info into internal string format
    Declare Function RSA_ReadPrivateKeyInfo Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nKeyMaxLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPRIFileName As String, _
         ByVal nOptions As Integer) As Integer

    ' Read PEM or PUB files
    Declare Function RSA_ReadPublicKey Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPublicKey As String, _
         ByVal nKeyMaxLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKeyFileName As String, _
         ByVal nOptions As Integer) As Integer

    ' Save public key from string as key file
    Declare Function RSA_SavePublicKey Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutputFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPublicKey As String, _
         ByVal nOptions As Integer) As Integer

    ' Extract public key from certificate and return as a string
    Declare Function RSA_GetPublicKeyFromCert Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPublicKey As String, _
        ByVal nKeyMaxLen As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFileName As String, _
        ByVal nOptions As Integer) As Integer

    ' Save EPK PEM file
    Declare Function RSA_SaveEncPrivateKey Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutputFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nCount As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         ByVal nOptions As Integer) As Integer

    ' Save (private) key information to a file in XML format
    Declare Function RSA_SavePrivateKeyInfo Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutputFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nOptions As Integer) As Integer

    ' Extract private key from PKCS#12 (aka PFX) file and save as EPK PEM file
    Declare Function RSA_GetPrivateKeyFromPFX Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutputFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPfxFile As String, _
         ByVal nOptions As Integer) As Integer

    ' MS-compatible String represention of Private/Public key
    Declare Function RSA_ToXMLString Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutputLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKeyString As String, _
         ByVal nOptions As Integer) As Integer

    ' Convert MS- or PKCS-style XML text string containing RSA Private/Public key into internal format
    Declare Function RSA_FromXMLString Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
        ByVal nOutputLen As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strXmlString As String, _
        ByVal nOptions As Integer) As Integer

    ' Return strength in bits of key
    Declare Function RSA_KeyBits Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKey As String) As Integer

    ' Return strength in bytes of key
    Declare Function RSA_KeyBytes Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKey As String) As Integer

    ' Check that key is a valid RSA private or public key
    Declare Function RSA_CheckKey Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKey As String, _
         ByVal nOptions As Integer) As Integer

    ' Hash code of internal key string
    Declare Function RSA_KeyHashCode Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKeyString As String) As Integer

    ' Check private key matches public key
    Declare Function RSA_KeyMatch Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPublicKey As String) As Integer

    ' Raw RSA with Public key
    Declare Function RSA_RawPublic Lib "diCrPKI.dll" _
        (ByRef abData As Byte, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPublicKey As String, _
         ByVal nOptions As Integer) As Integer

    ' Raw RSA with Private key
    Declare Function RSA_RawPrivate Lib "diCrPKI.dll" _
        (ByRef abData As Byte, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nOptions As Integer) As Integer


    ' Encode a message using PKCS#1 encoding ready for encryption with raw RSA
    Declare Function RSA_EncodeMsg Lib "diCrPKI.dll" _
        (ByRef abOutput As Byte, _
         ByVal nOutputLen As Integer, _
         ByRef abMessage As Byte, _
         ByVal nMsgLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Decode a PKCS#1 encoded message
    Declare Function RSA_DecodeMsg Lib "diCrPKI.dll" _
        (ByRef abOutput As Byte, _
         ByVal nOutputLen As Integer, _
         ByRef abInput As Byte, _
         ByVal nInputLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' KEM wrap key using RSA
    Declare Function RSA_KemWrap Lib "diCrPKI.dll" _
        (ByRef abOutput As Byte, _
         ByVal nOutBytes As Integer, _
         ByRef abData As Byte, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPublicKey As String, _
         ByVal nOptions As Integer) As Integer

    ' KEM unwrap key using RSA
    Declare Function RSA_KemUnwrap Lib "diCrPKI.dll" _
        (ByRef abOutput As Byte, _
         ByVal nOutBytes As Integer, _
         ByRef abData As Byte, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrivateKey As String, _
         ByVal nOptions As Integer) As Integer


    ' ########################  X.509  ###################################
    ' Make a new self-signed certificate
    Declare Function X509_MakeCertSelf Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strNewCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strEPKFile As String, _
         ByVal nCertNum As Integer, _
         ByVal nYearsValid As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDistName As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strEmail As String, _
         ByVal KeyUsageFlags As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         ByVal nOptions As Integer) As Integer

    ' Generate a new certificate using existing issuer
    Declare Function X509_MakeCert Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strNewCertFile As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strIssuerCertFile As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSubjectPubKeyFile As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strIssuerPvkInfoFile As String, _
        ByVal nCertNum As Integer, _
        ByVal nYearsValid As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDistName As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strEmail As String, _
        ByVal KeyUsageFlags As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
        ByVal nOptions As Integer) As Integer

    ' Create a Certificate Signing Request (CSR) file
    Declare Function X509_CertRequest Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strReqFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strEPKFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDistName As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strReserved As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         ByVal nOptions As Integer) As Integer

    ' Check validity of certificate
    Declare Function X509_VerifyCert Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertToVerify As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strIssuerCert As String, _
         ByVal nOptions As Integer) As Integer

    ' Return thumbprint (hash code) of certificate as a hex string
    Declare Function X509_CertThumb Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strHexHash As String, _
         ByVal nHexHashLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Return TRUE if certificate is valid now
    Declare Function X509_CertIsValidNow Lib "diCrPKI.dll" _
                (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
                 ByVal nOptions As Integer) As Integer

    ' Return date certificate was issued
    Declare Function X509_CertIssuedOn Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutputLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Return date that certificate expires
    Declare Function X509_CertExpiresOn Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutputLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Return serial number of certificate.
    Declare Function X509_CertSerialNumber Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutputLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Returns Name componet fields of the Issuer's Distinguished Name of an X.509 certificate
    Declare Function X509_CertIssuerName Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutputLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDelim As String, _
         ByVal nOptions As Integer) As Integer

    ' Return Name componet fields of the Subject's Distinguished Name of an X.509 certificate
    Declare Function X509_CertSubjectName Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutputLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strDelim As String, _
         ByVal nOptions As Integer) As Integer

    ' Hash of the issuer and serial number of a certificate
    Declare Function X509_HashIssuerAndSN Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutputLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Extract X.509 certificate from PKCS#7 file and save as a file
    Declare Function X509_GetCertFromP7Chain Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutputFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strP7cFile As String, _
         ByVal nIndex As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Extract X.509 certificate from PKCS#12 (aka PFX) file and save as a file
    Declare Function X509_GetCertFromPFX Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutputFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPfxFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strReserved As String, _
         ByVal nOptions As Integer) As Integer

    ' Return KeyUsageFlags of certificate
    Declare Function X509_KeyUsageFlags Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String) As Integer

    ' Returns string-type values
    Declare Function X509_QueryCert Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutChars As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef szQuery As String, _
         ByVal nOptions As Integer) As Integer

    ' Return certificate file as string
    Declare Function X509_ReadStringFromFile Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutChars As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         ByVal nOptions As Integer) As Integer

    ' Save certificate string as file
    Declare Function X509_SaveFileFromString Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strNewCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertString As String, _
         ByVal nOptions As Integer) As Integer

    ' ########################  PFX  #####################################
    ' Make a PKCS#12-compliant file ready for Personal Information Exchange
    Declare Function PFX_MakeFile Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutputFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCertFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKeyFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFriendlyName As String, _
         ByVal nOptions As Integer) As Integer

    ' Verify MAC signature using the password.
    Declare Function PFX_VerifySig Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileName As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         ByVal nOptions As Integer) As Integer

    ' ##########################################################
    '  SYMMETRIC CIPHERS (e.g. 3DES)
    ' ##########################################################
    ' BYTES in ECB or CBC mode
    Declare Function TDEA_BytesMode Lib "diCrPKI.dll" _
      (ByRef abOutput As Byte, _
       ByRef abInput As Byte, _
       ByVal nDataLen As Integer, _
       ByRef abKey As Byte, _
       ByVal bEncrypt As Integer, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strMode As String, _
       ByRef abIV As Byte) As Integer

    ' HEX or ASCII in ECB or CBC mode
    Declare Function TDEA_HexMode Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strInput As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKey As String, _
         ByVal bEncrypt As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strMode As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strIV As String) As Integer

    ' BASE-64 or ASCII in ECB or CBC mode
    Declare Function TDEA_B64Mode Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strInput As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKey As String, _
         ByVal bEncrypt As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strMode As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strIV As String) As Integer

    ' Cipher a file: main driver for encryption and decryption of large files
    Declare Function TDEA_File Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
         ByRef abKey As Byte, _
         ByVal bEncrypt As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strMode As String, _
         ByRef abIV As Byte) As Integer

    ' ####################################################################
    '  EXTENDED SYMMETRIC CIPHERS - including AES
    ' ####################################################################

    ' BYTES in ECB or CBC mode
    Declare Function CIPHER_Bytes Lib "diCrPKI.dll" _
      (ByVal fEncrypt As Integer, _
       ByRef abOutput As Byte, _
       ByRef abData As Byte, _
       ByVal nDataLen As Integer, _
       ByRef abKey As Byte, _
       ByRef abIV As Byte, _
       <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAlgAndMode As String, _
       ByVal nOptions As Integer) As Integer

    ' HEX or ASCII: to/from Hex strings
    Declare Function CIPHER_Hex Lib "diCrPKI.dll" _
        (ByVal fEncrypt As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutChars As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strData As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKey As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strIV As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAlgAndMode As String, _
         ByVal nOptions As Integer) As Integer

    ' Cipher a file: main driver for encryption and decryption in any mode of large files
    Declare Function CIPHER_File Lib "diCrPKI.dll" _
        (ByVal fEncrypt As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileOut As String, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileIn As String, _
        ByRef abKey As Byte, _
        ByRef abIV As Byte, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strAlgAndMode As String, _
        ByVal nOptions As Integer) As Integer

    ' AES keywrap: wrap a symmetric key with a Key Encrypting Key
    Public Declare Function CIPHER_KeyWrap Lib "diCrPKI.dll" (ByRef abOutput As Byte, _
       ByVal nOutBytes As Integer, _
       ByRef abData As Byte, _
       ByVal nDataLen As Integer, _
       ByRef abKek As Byte, _
       ByVal nKekLen As Integer, _
       ByVal nOptions As Integer) As Integer

    ' AES keyunwrap: unwrap a symmetric key with a Key Encrypting Key
    Public Declare Function CIPHER_KeyUnwrap Lib "diCrPKI.dll" (ByRef abOutput As Byte, _
       ByVal nOutBytes As Integer, _
       ByRef abData As Byte, _
       ByVal nDataLen As Integer, _
       ByRef abKek As Byte, _
       ByVal nKekLen As Integer, _
       ByVal nOptions As Integer) As Integer


    ' ##############################################################
    ' EXTENDED SHA & MD HASHING FUNCTIONS
    '   one-way hash functions designed to be collision-free.
    ' ##############################################################
    ' Get Hash digest in Hex format
    Declare Function HASH_HexFromBytes Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
        ByVal nOutChars As Integer, _
        ByRef abMessage As Byte, _
        ByVal nMsgLen As Integer, _
        ByVal nOptions As Integer) As Integer

    ' Get Hash digest in Hex format
    Declare Function HASH_HexFromString Lib "diCrPKI.dll" _
       Alias "HASH_HexFromBytes" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
        ByVal nOutChars As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strMessage As String, _
        ByVal nMsgLen As Integer, _
        ByVal nOptions As Integer) As Integer

    ' Get Hash digest of a file in Hex format.
    Declare Function HASH_HexFromFile Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
        ByVal nOutChars As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileName As String, _
        ByVal nOptions As Integer) As Integer

    ' Get Hash digest of bytes as bytes: for custom conversions
    Declare Function HASH_Bytes Lib "diCrPKI.dll" _
       (ByRef abDigest As Byte, _
        ByVal nDigLen As Integer, _
        ByRef abMessage As Byte, _
        ByVal nMsgLen As Integer, _
        ByVal nOptions As Integer) As Integer

    ' Get Hash digest of file as bytes: for custom conversions
    Declare Function HASH_File Lib "diCrPKI.dll" _
       (ByRef abDigest As Byte, _
        ByVal nDigLen As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileName As String, _
        ByVal nOptions As Integer) As Integer

    ' General Hash function for arbitrarily large strings of HEX digits
    Declare Function HASH_HexFromHex Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
        ByVal nMaxChars As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strMsgHex As String, _
        ByVal nOptions As Integer) As Integer

    ' #######################################################################
    ' EXTENDED KEYED-HASH MESSAGE AUTHENTICATION CODE (HMAC)
    '  keyed-hash message authentication codes or HMACs - bytes version
    '  intended to secure communications between two parties sharing a secret
    ' ######################################################################
    Declare Function HMAC_Bytes Lib "diCrPKI.dll" _
        (ByRef abDigest As Byte, _
         ByVal nDigLen As Integer, _
         ByRef abMessage As Byte, _
         ByVal nMsgLen As Integer, _
         ByRef abKey As Byte, _
         ByVal nKeyLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Hex encoded string version
    Declare Function HMAC_HexFromBytes Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutChars As Integer, _
         ByRef abMessage As Byte, _
         ByVal nMsgLen As Integer, _
         ByRef abKey As Byte, _
         ByVal nKeyLen As Integer, _
         ByVal nOptions As Integer) As Integer

    ' Generalised string version
    Declare Function HMAC_HexFromHex Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutChars As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strMsgHex As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strKeyHex As String, _
         ByVal nOptions As Integer) As Integer


    ' ============================================================
    '  UTILITY FUNCTIONS FOR CONVERSIONS BETWEEN BYTES AND STRINGS
    ' ============================================================
    ' Convert data to HEX digits
    Declare Function CNV_HexStrFromBytes Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strHex As String, _
         ByVal nHexStrLen As Integer, _
         ByRef abData As Byte, _
         ByVal nDataLen As Integer) As Integer

    ' Convert Hex digits to data bytes
    Declare Function CNV_BytesFromHexStr Lib "diCrPKI.dll" _
        (ByRef abData As Byte, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strHex As String) As Integer

    ' Extract only HEX data
    Declare Function CNV_HexFilter Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strInput As String, _
         ByVal nStrLen As Integer) As Integer

    ' Convert data to BASE64 characters
    Declare Function CNV_B64StrFromBytes Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strB64 As String, _
         ByVal nB64StrLen As Integer, _
         ByRef abData As Byte, _
         ByVal nDataLen As Integer) As Integer

    ' Convert BASE64 characters to data bytes
    Declare Function CNV_BytesFromB64Str Lib "diCrPKI.dll" _
        (ByRef abData As Byte, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strB64 As String) As Integer

    ' Extract only BASE64 data (includes '-' and '_' chars for URLs)
    Declare Function CNV_B64Filter Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strInput As String, _
         ByVal nStrLen As Integer) As Integer

    ' Convert from Latin1 format (ISO 8859-1) to UTF-8
    Declare Function CNV_UTF8FromLatin1 Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutChars As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strInput As String) As Integer

    ' Convert from UTF-8 format to Latin1 (ISO 8859-1)
    Declare Function CNV_Latin1FromUTF8 Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strOutput As String, _
         ByVal nOutChars As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strInput As String) As Integer

    ' Check input text string for UTF-8 compliance
    ' Returns one of the PKI_CHRS_ values
    Declare Function CNV_CheckUTF8 Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strInput As String) As Integer

    ' ##################################################################
    '   GENERAL PKI UTILITY FUNCTIONS
    '   Error handling and version checking, etc.
    ' ##################################################################

    ' Get Last Error (internal function code and text string)
    Declare Function PKI_LastError Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strErrMsg As String, _
       ByVal nMaxMsgLen As Integer) As Integer

    ' Get Error Code (internal function code)
    Declare Function PKI_ErrorCode Lib "diCrPKI.dll" () As Integer

    ' Look up an error code to find out what it means
    Declare Function PKI_ErrorLookup Lib "diCrPKI.dll" _
      (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strErrMsg As String, _
       ByVal nMaxMsgLen As Integer, _
       ByVal nErrorCode As Integer) As Integer

    ' Manually initiate any power-up self-tests
    Declare Function PKI_PowerUpTests Lib "diCrPKI.dll" _
        (ByVal nOptions As Integer) As Integer

    ' Return version number * 100
    Declare Function PKI_Version Lib "diCrPKI.dll" _
        (ByVal nReserved1 As Integer, _
         ByVal nReserved2 As Integer) As Integer

    ' Return licence type (not supported in Release version)
    Declare Function PKI_LicenceType Lib "diCrPKI.dll" _
        (ByVal nReserved As Integer) As Integer

    ' Build date and time of dll
    Declare Function PKI_CompileTime Lib "diCrPKI.dll" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCompiledOn As String, _
        ByVal nStrLen As Integer) As Integer

    ' Module name: used to determine if Lib or Link version running
    Declare Function PKI_ModuleName Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strModuleName As String, _
         ByVal nStrLen As Integer, ByVal nOptions As Integer) As Integer

    ' ######################  RANDOMNESS  #############################
    ' (Pseudo) random number generator
    Declare Function RNG_Bytes Lib "diCrPKI.dll" _
        (ByRef abData As Byte, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSeed As String, _
         ByVal nSeedLen As Integer) As Integer

    ' (Pseudo) random number generator
    Declare Function RNG_String Lib "diCrPKI.dll" _
        Alias "RNG_Bytes" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strData As String, _
         ByVal nDataLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSeed As String, _
         ByVal nSeedLen As Integer) As Integer

    ' (Pseudo) random number generator
    Declare Function RNG_Number Lib "diCrPKI.dll" _
      (ByVal nLower As Integer, ByVal nUpper As Integer) As Integer

    'Generate random bytes with user-supplied prompt strings
    Declare Function RNG_BytesWithPrompt Lib "diCrPKI.dll" _
       (ByRef abOutput As Byte, _
        ByVal nOutputLen As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrompt As String, _
        ByVal nOptions As Integer) As Integer

    'Generate random bytes with user-supplied prompt strings. Output as a string
    Declare Function RNG_StringWithPrompt Lib "diCrPKI.dll" _
       Alias "RNG_BytesWithPrompt" _
       (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strData As String, _
        ByVal nDataLen As Integer, _
        <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrompt As String, _
        ByVal nOptions As Integer) As Integer

    ' Initialise internal RNG
    Declare Function RNG_Initialize Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSeedFile As String, _
         ByVal nOptions As Integer) As Integer

    ' Make a PKI seed file suitable for initialising the internal RNG
    Declare Function RNG_MakeSeedFile Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSeedFile As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrompt As String, _
         ByVal nOptions As Integer) As Integer

    ' Update seedfile for use later when initialising the internal RNG
    Declare Function RNG_UpdateSeedFile Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strSeedFile As String, _
         ByVal nOptions As Integer) As Integer

    ' RNG self-test
    Declare Function RNG_Test Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileName As String, _
         ByVal nOptions As Integer) As Integer

    ' #######################################################################
    ' OTHER MISCELLANEOUS UTILITY FUNCTONS
    ' #######################################################################
    ' Prompt user for a password and wait (simple engine)
    Declare Function PWD_Prompt Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         ByVal nPwdLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCaption As String) As Integer

    ' Prompt user for a password and wait (full engine)
    Declare Function PWD_PromptEx Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPassword As String, _
         ByVal nPwdLen As Integer, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strCaption As String, _
         <MarshalAs(UnmanagedType.VBByRefStr)> ByRef strPrompt As String, _
         ByVal nOptions As Integer) As Integer

    ' Wipe file contents and then delete file
    Declare Function WIPE_File Lib "diCrPKI.dll" _
        (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strFileName As String, _
             ByVal nOptions As Integer) As Integer

    ' Securely erase data bytes
    Declare Function WIPE_Data Lib "diCrPKI.dll" _
        (ByRef abData As Byte, _
         ByVal nBytes As Integer) As Integer

    ' Alias for WIPE_Data
    Declare Function WIPE_Bytes Lib "diCrPKI.dll" _
        Alias "WIPE_Data" _
        (ByRef abData As Byte, _
         ByVal nBytes As Integer) As Integer

    ' Wipes a string
    Declare Function WIPE_String Lib "diCrPKI.dll" _
            Alias "WIPE_Data" _
            (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef strData As String, _
             ByVal nStrLen As Integer) As Integer


    '=========================================================================
    '   WRAPPERS RETURNING VISUAL BASIC STRINGS
    '=========================================================================
    Public Function pkiGetLastError() As String
        ' Get last error message and return Visual Basic string
        Dim nLen As Integer
        ' This returns the text of the library's most recent error as a trimmed string.
        Dim strMsg As String
        ' Allocate sufficient string space for MAX length
        nLen = 511
        ' The buffer must exist before the call because the library writes into it in place. A
        ' message longer than 511 characters is limited to the buffer.
        strMsg = New String(" "c, nLen)
        nLen = PKI_LastError(strMsg, nLen)
        ' The returned length trims the padding. For example, a 40-character message comes back as
        ' 40 characters instead of 511.
        strMsg = Left(strMsg, nLen)
        ' Return message
        pkiGetLastError = strMsg
    End Function

    ''' <summary>
    ''' This looks up the message for a given library error code. nErrCode is only read.
    ''' </summary>
    Public Function pkiErrorLookup(ByRef nErrCode As Integer) As String
        ' Get error message from an error code and return as VB string
        Dim nLen As Integer
        Dim strMsg As String
        ' Allocate sufficient string space for MAX length
        nLen = 127
        ' The buffer is 127 characters, so a longer lookup text is limited to 127.
        strMsg = New String(" "c, nLen)
        nLen = PKI_ErrorLookup(strMsg, nLen, nErrCode)
        strMsg = Left(strMsg, nLen)
        pkiErrorLookup = strMsg
    End Function

    ''' <summary>
    ''' This shows the library's password dialog and returns the typed text. The result is Nothing
    ''' when the library reports an error or returns an empty password, so callers must test for
    ''' Nothing as well as for an empty string.
    ''' </summary>
    Public Function pwdPrompt(Optional ByRef sCaption As String = "") As String
        ' Prompt user for a password and wait (simple engine)
        Dim nLen As Integer
        Dim strPwd As String
        Dim strRetVal As String
        ' Passwords are capped at 255 characters by this buffer size.
        nLen = 255
        ' Allocate space
        strPwd = New String(" "c, nLen)
        nLen = PWD_Prompt(strPwd, nLen, sCaption)
        ' A negative result is the error case. It leaves strRetVal unassigned and skips the wipe.
        If nLen < 0 Then
            ' Error
        Else
            ' A zero length skips the copy, so an empty entry returns Nothing.
            If nLen > 0 Then
                ' Left builds a separate string, so the wipe of strPwd that follows does not clear
                ' the returned password.
                strRetVal = Left(strPwd, nLen)
            End If
            ' ASAP wipe string
            WIPE_String(strPwd, nLen)
        End If
        pwdPrompt = strRetVal
    End Function

    ''' <summary>
    ''' This reads an encrypted private key file with the given password and returns the library's
    ''' internal key string. If the key is unreadable or the password is wrong, the sizing call
    ''' returns zero or less and the function returns Nothing.
    ''' </summary>
    Public Function rsaReadPrivateKey(ByRef strEPKFile As String, ByRef strPassword As String) As String
        ' Read an encrypted PEM file and return the key as a string
        Dim nLen As Integer
        Dim nLen2 As Integer
        Dim z As String
        ' The empty string and zero length ask only for the size the key string needs.
        nLen = RSA_ReadEncPrivateKey("", 0, strEPKFile, strPassword, PKI_DEFAULT)
        If nLen <= 0 Then
            ' No valid key or wrong password
        Else
            ' Use a new string so that we don't overwrite real password
            z = New String(" "c, nLen)
            ' The second call fills z, which was allocated to the size reported by the first call.
            nLen2 = RSA_ReadEncPrivateKey(z, nLen, strEPKFile, strPassword, PKI_DEFAULT)
            rsaReadPrivateKey = z
        End If
    End Function

    ''' <summary>
    ''' This reads an unencrypted public key file and returns the internal key string, or Nothing
    ''' when the library reports no valid key.
    ''' </summary>
    Public Function rsaReadPublicKey(ByRef strKeyFile As String) As String
        ' Read an unencrypted key file (either .PUB or unencrypted .PEM) and return the key as a string
        Dim nLen As Integer
        Dim nLen2 As Integer
        Dim z As String
        ' The sizing call uses an empty buffer and zero length.
        nLen = RSA_ReadPublicKey("", 0, strKeyFile, PKI_DEFAULT)
        If nLen <= 0 Then
            ' No valid key
        Else
            z = New String(" "c, nLen)
            ' z was allocated to the reported size before this call fills it.
            nLen2 = RSA_ReadPublicKey(z, nLen, strKeyFile, PKI_DEFAULT)
            rsaReadPublicKey = z
        End If
    End Function

    ''' <summary>
    ''' This reads an unencrypted private key info file and returns the internal key string, or
    ''' Nothing when the sizing call returns zero or less.
    ''' </summary>
    Public Function rsaReadPrivateKeyInfo(ByRef strKeyFile As String) As String
        ' Read a key info file and return the data as a string
        Dim nLen As Integer
        Dim nLen2 As Integer
        Dim z As String
        ' The sizing call uses an empty buffer and zero length.
        nLen = RSA_ReadPrivateKeyInfo("", 0, strKeyFile, PKI_DEFAULT)
        If nLen <= 0 Then
            ' No valid key
        Else
            z = New String(" "c, nLen)
            ' z was allocated to the reported size before this call fills it.
            nLen2 = RSA_ReadPrivateKeyInfo(z, nLen, strKeyFile, PKI_DEFAULT)
            rsaReadPrivateKeyInfo = z
        End If
    End Function

    ''' <summary>
    ''' This extracts the public key from a certificate file and returns it as an internal key
    ''' string, or Nothing when the sizing call returns zero or less.
    ''' </summary>
    Public Function rsaGetPublicKeyFromCert(ByRef strCertFile As String) As String
        ' Get the public key from a certificate file and return the key as a string
        Dim nLen As Integer
        Dim nLen2 As Integer
        Dim z As String
        ' First find out how long the output string needs to be
        nLen = RSA_GetPublicKeyFromCert("", 0, strCertFile, PKI_DEFAULT)
        If nLen <= 0 Then
            ' No valid key
        Else
            z = New String(" "c, nLen)
            ' z was allocated to the reported size before this call fills it.
            nLen2 = RSA_GetPublicKeyFromCert(z, nLen, strCertFile, PKI_DEFAULT)
            rsaGetPublicKeyFromCert = z
        End If
    End Function


    ''' <summary>
    ''' This overwrites the whole string through the library and returns an empty string, so the
    ''' result can be assigned back to the variable. Because strToWipe is ByRef, the caller's
    ''' variable receives the wiped content.
    ''' </summary>
    Public Function wipeString(ByRef strToWipe As String) As String
        Dim nLen As Integer
        ' The full character length is passed so every character of the string is covered.
        nLen = Len(strToWipe)
        WIPE_String(strToWipe, nLen)
        wipeString = ""
    End Function

    ''' <summary>
    ''' The array must have at least one element, because element 0 is passed by reference as the
    ''' start of the buffer. The byte count is UBound + 1, so an array declared 0 To 19 wipes 20
    ''' bytes.
    ''' </summary>
    Public Function wipeBytes(ByRef abToWipe() As Byte)
        WIPE_Data(abToWipe(0), UBound(abToWipe) + 1)
    End Function

    ''' <summary>
    ''' This signs data with an RSA private key using ISO 9796 encoding of a SHA-1 digest. The key
    ''' is taken from strPrivateKey when that is not empty, and otherwise converted from the XML in
    ''' strXmlPrivate. Every early exit returns Nothing.
    ''' </summary>
    Public Function Create_Autack_Signature(ByRef strData As String, _
            Optional ByRef strPrivateKey As String = "", _
            Optional ByRef strXmlPrivate As String = "") As String
        ' Create CryptoSys signature (RSA, SHA-1) of raw data with no preceeding BOM, etc.
        Dim lLen As Integer
        Dim abData() As Byte
        Dim nDLen As Integer
        Dim abDigest() As Byte
        Dim nDgLen As Integer
        Dim strHexSig As String
        Dim nKeyBits As Integer
        ' Check the version of the library
        If PKI_Version(0, 0) < 324 Then
            MsgBox("Need at least CryptoSys PKI Version 3.2.4", MsgBoxStyle.Critical)
            Exit Function
        End If
        ' First get private key from string
        If strPrivateKey = "" Then
            ' This sizing call learns how long the internal key string made from the XML will be.
            ' A result of zero or less means the XML held no usable key.
            lLen = RSA_FromXMLString("", 0, strXmlPrivate, PKI_DEFAULT)
            If lLen <= 0 Then
                Exit Function
            End If
            ' strPrivateKey is ByRef, so the caller's variable is replaced by the internal key
            ' string built here.
            strPrivateKey = New String(" "c, lLen)
            lLen = RSA_FromXMLString(strPrivateKey, Len(strPrivateKey), strXmlPrivate, PKI_DEFAULT)
        End If
        ' Get number of bits in key
        nKeyBits = RSA_KeyBits(strPrivateKey)
        ' Hash the data to be signed
        abData = System.Text.Encoding.Default.GetBytes(strData)
        nDLen = UBound(abData) + 1
        ' This makes 20 elements, indexes 0 to 19, which is exactly one SHA-1 digest.
        ReDim abDigest(PKI_SHA1_BYTES - 1)
        ' PKI_DEFAULT is 0, which is PKI_HASH_SHA1, so the hash matches the 20-byte digest buffer.
        ' nDgLen receives the digest length that the library reports.
        nDgLen = HASH_Bytes(abDigest(0), PKI_SHA1_BYTES, abData(0), nDLen, PKI_DEFAULT)
        ' Do the signing
        Dim nPrivKeyBytes As Integer
        Dim nEncLen As Integer
        ' The encoded block is sized to the key length in bytes because raw RSA works on a single
        ' block the size of the modulus.
        nPrivKeyBytes = RSA_KeyBytes(strPrivateKey)
        ' Make a big enough array to handle the encryption
        Dim abEncoded(0 To nPrivKeyBytes - 1) As Byte
        ' A negative result from RSA_EncodeMsg is the error branch, and the function then returns
        ' Nothing.
        nEncLen = RSA_EncodeMsg(abEncoded(0), nPrivKeyBytes, abDigest(0), nDgLen, PKI_EMSIG_ISO9796 + nKeyBits)
        If nEncLen < 0 Then
        Else
            nEncLen = RSA_RawPrivate(abEncoded(0), nPrivKeyBytes, strPrivateKey, 6)
            ' Zero is success. Any other result returns Nothing.
            If nEncLen <> 0 Then
            Else
                ' Succeeded,
                strHexSig = New String(" "c, nPrivKeyBytes * 2)
                CNV_HexStrFromBytes(strHexSig, Len(strHexSig), abEncoded(0), nPrivKeyBytes)
                Create_Autack_Signature = strHexSig
                ' Wipe sensitive data
                wipeBytes(abData)
                ' The digest is wiped together with the input data, the encoded block and the key
                ' string.
                wipeBytes(abDigest)
                wipeBytes(abEncoded)
                ' Because strPrivateKey is ByRef, this also clears the caller's variable. After a
                ' successful call the caller no longer holds a usable key string.
                wipeString(strPrivateKey)
            End If
        End If
    End Function
End Module
