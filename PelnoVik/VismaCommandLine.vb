Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Reads the process command line once, in the constructor, into read-only values. The positions
''' passed to xDelim fix the expected argument order.
''' </summary>
Class VismaCommandLine
    ''' <summary>
    ''' OnBits(i) holds a mask of the low i+1 bits. It is rebuilt on every shift call.
    ''' </summary>
    Private OnBits(31) As Integer
    Private bExport As Boolean ' /U
    Private bImport As Boolean ' /D
    Private sActiveCompany As String
    Private sSystemDatabase As String
    Private sBBDatabase As String
    Private sUser As String
    Private sUID As String
    Private sPWD As String
    Private sActivePaymentLine As String
    Private sVersion As String
    Private sServer As String
    Private sInstance As String
    Private sODBCName As String

    ''' <summary>
    ''' Construction can open a modal password dialog when the stored password is empty.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Public ReadOnly Property IsExport() As Boolean
        Get
            IsExport = bExport

        End Get
    End Property
    Public ReadOnly Property IsImport() As Boolean
        Get
            IsImport = bImport

        End Get
    End Property
    Public ReadOnly Property ActiveCompany() As String
        Get
            ActiveCompany = sActiveCompany

        End Get
    End Property
    Public ReadOnly Property SystemDatabase() As String
        Get
            SystemDatabase = sSystemDatabase

        End Get
    End Property
    Public ReadOnly Property BBDatabase() As String
        Get
            BBDatabase = sBBDatabase

        End Get
    End Property
    Public ReadOnly Property User() As String
        Get
            User = sUser

        End Get
    End Property
    Public ReadOnly Property UID() As String
        Get
            UID = sUID

        End Get
    End Property
    Public ReadOnly Property PWD() As String
        Get
            PWD = sPWD

        End Get
    End Property
    Public ReadOnly Property ActivePaymentLine() As String
        Get
            ActivePaymentLine = sActivePaymentLine

        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Version = sVersion

        End Get
    End Property
    Public ReadOnly Property Server() As String
        Get
            Server = sServer

        End Get
    End Property

    Public ReadOnly Property Instance() As String
        Get
            Instance = sInstance

        End Get
    End Property
    Public ReadOnly Property ODBCName() As String
        Get
            ODBCName = sODBCName

        End Get
    End Property

    ''' <summary>
    ''' Example: OnBits(0) = 1, OnBits(3) = 15, OnBits(30) = &amp;H7FFFFFFF.
    ''' </summary>
    Public Sub MakeOnBits()
        ' Builds an array of bit headings.
        Dim i As Short
        Dim iVal As Integer
        For i = 0 To 30
            iVal += 2 ^ i
            OnBits(i) = iVal

        Next i
        ' &H80000000 is the Integer -2147483648, so adding it to &H7FFFFFFF gives -1, a mask of
        ' all 32 bits.
        OnBits(31) = iVal + &H80000000

    End Sub

    ''' <summary>
    ''' Shifts left within 32 bits without overflow. The bit that would land in bit 31 is tested
    ''' first and then set with Or rather than multiplied into place. Example: LShiftLong(5, 4) =
    ''' 80. On the high-bit path a Shift above 30 indexes OnBits below zero.
    ''' </summary>
    Public Function LShiftLong(ByVal Value As Integer, ByVal Shift As Short) As Integer
        Dim iTmp As Long
        MakeOnBits()
        If (Value And (2 ^ (31 - Shift))) Then
        Else
            ' Masking to the low 32 - Shift bits drops the bits that shift out, so with bit 31 -
            ' Shift clear the product stays below 2^31.
            LShiftLong = ((Value And OnBits(31 - Shift)) * (2 ^ Shift))
            Exit Function
        End If
        iTmp = (Value And OnBits(31 - (Shift + 1))) * (2 ^ Shift)
        LShiftLong = iTmp Or &H80000000

    End Function

    ''' <summary>
    ''' Logical right shift: bit 31 moves down instead of being copied as a sign. Example:
    ''' RShiftLong(&amp;HAB, 4) = &amp;HA and RShiftLong(&amp;H80000000, 4) = &amp;H08000000. Shift
    ''' should be at least 1, because the sign term divides by 2^(Shift - 1).
    ''' </summary>
    Public Function RShiftLong(ByVal Value As Integer, ByVal Shift As Short) As Integer
        ' Returns the value of X shifted Y number of places to the right.
        Dim iTmp As Integer
        Dim iTmp2 As Integer
        Dim iArr(31) As Integer
        MakeOnBits()
        ' &H40000000 divided by 2^(Shift - 1) lands on bit 31 - Shift.
        If (Value And &H80000000) Then iTmp = &H40000000 ' If bit 31 is a 1 then let's preserve it
        ' Bit 31 is cleared here so the division never sees a negative value.
        iTmp2 = (Value And &H7FFFFFFE) \ (2 ^ Shift)
        RShiftLong = iTmp2 Or (iTmp \ (2 ^ (Shift - 1)))

    End Function
    ''' <summary>
    ''' Two hex characters make one byte, so "0AFF" gives {10, 255}. An empty string returns
    ''' Nothing.
    ''' </summary>
    Public Function HexStringToByteArray(ByRef str_Renamed As String) As Byte()
        Dim i As Short
        Dim bVal() As Byte
        Dim j As Short
        If str_Renamed = vbNullString Then
            Exit Function

        End If
        ReDim bVal((Len(str_Renamed) / 2) - 1)
        For i = 1 To Len(str_Renamed) Step 2
            bVal(j) = CByte(Val("&H" & Mid(str_Renamed, i, 2)))
            j = j + 1
        Next i
        HexStringToByteArray = VB6.CopyArray(bVal)

    End Function

    ''' <summary>
    ''' Packs the UTF-16 bytes of the input a nibble at a time and adds a trailing byte and a
    ''' two-byte checksum. It then XORs every byte with 181 and appends each one as hex. An empty
    ''' input returns "".
    ''' </summary>
    Private Function Scramble(ByRef str_Renamed As String) As String
        Dim bytCoded() As Byte
        Dim bytVal As Byte
        Dim i As Short
        Dim intBlockLen As Short
        Dim intNextOffset As Short
        Dim intRunningTotal As Integer
        Dim strScrambled As String
        Dim u_Ch As Short
        Dim u_NextCh As Byte
        Scramble = ""

        ' Calculate offset of first block
        intBlockLen = Len(str_Renamed)
        If intBlockLen = 0 Then
            Exit Function

        End If
        ' Allocate space for return buffer
        ReDim bytCoded(intBlockLen + 2)
        ' Initialize to 0
        intNextOffset = LShiftLong(intBlockLen, 4) And &HFF

        ' The running total adds up every coded byte before the XOR and becomes the checksum.
        intRunningTotal = 0
        ' Copy string to unicode array
        Dim bytUnicode() As Byte
        bytUnicode = System.Text.Encoding.Unicode.GetBytes(StrConv(str_Renamed, VbStrConv.None))
        ' Process each 8-byte block of data
        For u_Ch = 0 To UBound(bytUnicode)

            ' Get byte
            u_NextCh = bytUnicode(u_Ch)

            ' Get hi 4 bits of byte and insert in next offset
            intNextOffset = intNextOffset Or RShiftLong(u_NextCh, 4)

            ' Store current offset and increment to next block
            bytCoded(u_Ch) = intNextOffset
            intRunningTotal = intRunningTotal + intNextOffset

            ' Get low 4 bits of byte and make next offset
            intNextOffset = LShiftLong(u_NextCh, 4) And &HFF
        Next u_Ch

        ' Place low 4 bits of block count in hi 4 bits of 3rd
        ' misc byte and place hi 4 bits of block count in 4th
        ' misc byte.  The high bit of this value is always 0.
        intNextOffset = intNextOffset Or RShiftLong(intBlockLen And &HF0, 4)
        intRunningTotal = intRunningTotal + intNextOffset

        ' Store current offset
        bytCoded(u_Ch) = intNextOffset

        ' Increment to next offset byte
        u_Ch = u_Ch + 1

        ' Store 2 low bytes of checksum
        intNextOffset = RShiftLong(intRunningTotal, 8)
        ' The checksum is stored high byte first: a total of &H1234 gives &H12, then &H34.
        bytCoded(u_Ch) = intNextOffset
        u_Ch = u_Ch + 1
        intNextOffset = intRunningTotal And &HFF
        bytCoded(u_Ch) = intNextOffset

        strScrambled = ""
        ' Encrypt each byte in buffer
        For u_Ch = 0 To UBound(bytCoded)
            ' Unscramble XORs with the same 181 to undo this step.
            bytCoded(u_Ch) = bytCoded(u_Ch) Xor 181

            ' Add hex representation of byte to string
            strScrambled = strScrambled & Hex(bytCoded(u_Ch))
        Next u_Ch

        Scramble = strScrambled

    End Function
    ''' <summary>
    ''' Reverses the Scramble layout. Returns "" for an odd-length input, or when the length rebuilt
    ''' from the first and trailing bytes differs from the payload count, intHalfBlockLen - 3.
    ''' </summary>
    Private Function Unscramble(ByRef str_Renamed As String) As String
        Dim bytCoded() As Byte
        Dim bytUnScrambled() As Byte
        Dim bytVal As Short
        Dim i As Short
        Dim intBlockLen As Short
        Dim intHalfBlockLen As Short
        Dim intNextOffset As Integer
        Dim intRunningTotal As Integer
        Dim intStoredTotal As Integer
        Dim strUnScrambled As String
        Dim u_Ch As Short
        Dim u_NextCh As Short
        Unscramble = ""

        intBlockLen = Len(str_Renamed)
        ' Each byte takes two hex characters, so an odd length cannot be decoded.
        If intBlockLen Mod 2 Then
            Exit Function

        End If
        ' Always 2 characters per byte

        ' Convert string to bytes
        bytCoded = HexStringToByteArray(str_Renamed)

        ' Convert to bytes
        intHalfBlockLen = intBlockLen / 2

        ' Decrypt pairs of bytes
        For u_Ch = 0 To intHalfBlockLen - 1

            ' XOR with 181 again restores the bytes Scramble produced before encoding.
            bytCoded(u_Ch) = bytCoded(u_Ch) Xor 181

        Next u_Ch

        ' Get low 4 bits from 3rd misc byte and hi 4 bits from 4th
        intNextOffset = RShiftLong(bytCoded(0), 4) Or (LShiftLong(bytCoded(intHalfBlockLen - 3), 4) And &HFF)

        ' Calculate stored block total
        intStoredTotal = (LShiftLong(bytCoded(intHalfBlockLen - 2), 8) And &HFF00) Or bytCoded(intHalfBlockLen - 1)

        ' Loop in blocks
        If intNextOffset = intHalfBlockLen - 3 Then
            ' Allocate space for pData argument
            ReDim bytUnScrambled(intNextOffset)

            ' Add first offset to running total
            intRunningTotal = bytCoded(0)

            ' Fetch new byte
            bytVal = LShiftLong(bytCoded(0), 4) And &HFF
            ' Initialize
            For i = 1 To intNextOffset - 1
                ' Joins the previous byte's low nibble with this byte's high nibble: &H40 Or (&H1A
                ' shifted right 4) gives &H41.
                bytVal = bytVal Or (RShiftLong(bytCoded(i), 4) And &HFF)

                ' Add current offset to running total
                intRunningTotal = intRunningTotal + bytCoded(i)

                ' Store byte
                bytUnScrambled(i) = bytVal

                ' Fetch new byte
                bytVal = LShiftLong(bytCoded(i), 4) And &HFF
            Next i
            ' The For loop leaves i at intNextOffset, so the last payload byte is joined here.
            bytVal = bytVal Or (RShiftLong(bytCoded(i), 4) And &HFF)
            intRunningTotal = intRunningTotal + bytCoded(i)
            bytUnScrambled(i) = bytVal

            ' Set output string
            Unscramble = StrConv(System.Text.Encoding.Unicode.GetString(bytUnScrambled), VbStrConv.None)

        End If

    End Function
    Private Sub Class_Initialize_Renamed()

        ' Both keys go only to the Match call, which decodes passwords taken from AppSettings or
        ' entered in the dialog.
        Dim sPaymentCryptoKey As String
        Dim sAutoLoadCryptoKey As String
        Dim bSQLWinAuth As Boolean
        Dim bSQLUsersDefined As Boolean
        Dim sTestCom As String
        sPaymentCryptoKey = "<PAYMENT_CRYPTO_KEY>" ' Only used at import, code se below
        sAutoLoadCryptoKey = "<AUTOLOAD_CRYPTO_KEY>"
        bSQLWinAuth = False
        bSQLUsersDefined = False

        ' **************************************************************
        ' See if /U or /D is transferred in param to determine if
        ' export or import is called
        ' NOTE : /BB:SYS should also be transferred
        ' Active company ID,
        ' System database
        ' Language, userid and paswd
        '1 /U;
        '0 Export;
        '1 Active company ID;
        '2 System database;
        '3 BB database;
        '4 Language;
        '5 User ID;
        '6 Password;
        '7 Server;
        '8 Instance;
        '9 Version;
        '10 Active payment line;
        '11 ODBC;
        sTestCom = Command()
        ' Command() returns the whole raw argument string. When position 2 holds neither /U nor
        ' /D, both flags stay False.
        If xDelim(sTestCom, ";", 2, "", "", "") = "/U" Then
            bExport = True
        End If
        sTestCom = Command()
        If xDelim(sTestCom, ";", 2, "", "", "") = "/D" Then
            bImport = True
        End If
        sActiveCompany = xDelim(Command(), ";", 3, """", "", "")
        sSystemDatabase = xDelim(Command(), ";", 4, """", "", "")
        ' The PelnoVik database name is derived, not passed: system database F0001 gives
        ' PelnoVik_F0001.
        sBBDatabase = "PelnoVik_" & sSystemDatabase
        sUser = xDelim(Command(), ";", 5, """", "", "")
        sUID = xDelim(Command(), ";", 6, """", "", "")
        sPWD = xDelim(Command(), ";", 7, """", "", "")
        sServer = xDelim(Command(), ";", 8, """", "", "")
        sInstance = xDelim(Command(), ";", 9, """", "", "")
        sVersion = xDelim(Command(), ";", 10, """", "", "")
        sActivePaymentLine = xDelim(Command(), ";", 11, """", "", "")
        sODBCName = xDelim(Command(), ";", 12, """", "", "")

        ' Credential lookup and decoding run only when a password argument is present; otherwise
        ' UID and PWD stay as passed.
        If Not sPWD = "" Then
            ' Sep 2020
            ' Change 1
            ' changed to handle three seits of UID/PW in appsettings
            ' VismaSQLUID VismaSQLPW
            ' VismaSQLUIDLow VismaSQLPWLow
            ' VismaSQLUIDHigh VismaSQLPWHigh
            If sUID = "deprecated" Then
                ' sUID and sPW is not longer transferred from Visma, we must take them from
                ' AppSettings
                sUID = ""
                ' A UID argument of exactly "deprecated" replaces the passed UID and password with
                ' the VismaSQLUID and VismaSQLPW settings.
                sUID = System.Configuration.ConfigurationManager.AppSettings.Item("VismaSQLUID")
                sPWD = ""
                sPWD = System.Configuration.ConfigurationManager.AppSettings.Item("VismaSQLPW")
                ' A missing VismaSQLWINAUTH key compares unequal, so SQL authentication is used.
                If System.Configuration.ConfigurationManager.AppSettings.Item("VismaSQLWINAUTH") = "TRUE" Then
                    bSQLWinAuth = True
                Else
                    bSQLWinAuth = False
                    ' ShowDialog blocks until the form closes, so the settings below are read
                    ' after the user's entry.
                    If EmptyString(sPWD) Then
                        ' Not defined, let user sign in for webuser
                        frmVisma_SQLPassword.ShowDialog()
                        ' Read again from AppSettings
                        sUID = System.Configuration.ConfigurationManager.AppSettings.Item("VismaSQLUID")
                        sPWD = System.Configuration.ConfigurationManager.AppSettings.Item("VismaSQLPW")
                        If System.Configuration.ConfigurationManager.AppSettings.Item("VismaSQLWINAUTH") = "TRUE" Then
                            bSQLWinAuth = True
                        Else
                            bSQLWinAuth = False
                        End If

                    End If
                End If
            Else
                ' Visma has defined user in .ini file
                bSQLUsersDefined = True
            End If
            ' With Windows authentication the password is kept as read and not decoded. A password
            ' passed in the arguments goes through BabelStream.Read; one from settings or the
            ' dialog goes through Match with both keys.
            If Not bSQLWinAuth Then
                ' not set for WinAuth, we take UID/PW
                If bSQLUsersDefined Then
                    ' Visma defined the password in their .ini file
                    sPWD = Visma.Business.Core.Interop.BabelStream.Read(sPWD)
                Else
                    ' Users read from PelnoVik.ini or signed in by user -> decrypted
                    sPWD = Visma1410.TempNamespace.Backward.Match(sPWD, sPaymentCryptoKey, sAutoLoadCryptoKey, System.Text.RegularExpressions.RegexOptions.Singleline)
                End If
            End If
        End If

    End Sub

End Class
