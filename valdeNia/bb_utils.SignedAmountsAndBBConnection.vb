' Converts amounts between plain numbers and strings whose last character carries both the final
' digit and the sign. It also reads a bank code list, account and client rows, and the database
' connection string. TranslateToSignedAmount writes a Double in the trailing-character form.
' TranslateSignedAmount reads that form back, with a separate table for Bankgirot OCR. GetAccounts
' and GetClients open a DAL connection and copy rows into two-dimensional string arrays whose
' second index is the record number. FindBBConnectionString picks its source through
' BB_UseSQLServer and BB_UseAccess2016, and Option Compare Text makes string comparisons here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Configuration
Imports Scripting
Imports Microsoft.VisualBasic.Compatibility

Partial Module bb_utils

    ''' <summary>
    ''' Reads the leading characters with Val, multiplies them by 10 or -10, then adds the digit
    ''' encoded by the last character with the same sign. For example, "123J" gives 123 * -10 + -1 =
    ''' -1231, and "12{" gives 120. Empty or Nothing input returns 0, and so does a last character
    ''' that no case in the chosen table lists. Errors are raised again with this function's name as
    ''' source.
    ''' </summary>
    Public Function TranslateSignedAmount(ByRef sAmount As String, Optional ByRef eBank As BabelFiles.Bank = BabelFiles.Bank.No_Bank_Specified, Optional ByRef eERP As BabelFiles.FileType = BabelFiles.FileType.Unknown) As Double
        ' Translate to ordinary amount;
        Dim nAmount As Double
        Dim sLastSign As String
        On Error GoTo TranslateSignedAmount_Err

        ' Only non-empty input is decoded, so Asc below always gets a character.
        If Not String.IsNullOrEmpty(sAmount) Then
            sLastSign = Right(sAmount, 1)

            If eBank > 0 Then
                'UPGRADE_WARNING: Couldn't resolve default property of object eBank. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            End If

            ' A positive eERP selects a format-specific table. A positive value other than
            ' OCR_Bankgirot matches no case, so the result stays 0.
            If eERP > 0 Then
                'UPGRADE_WARNING: Couldn't resolve default property of object eERP. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Select Case eERP
                    Case BabelFiles.FileType.OCR_Bankgirot
                        ' In this branch only "-", plain digits and J to R (in either case) are
                        ' decoded. Another ending such as "A" leaves the result at 0.
                        Select Case Asc(sLastSign)
                            ' A trailing plain digit means the whole string is an ordinary
                            ' positive number, so Val reads all of it: "1234" gives 1234.
                            Case 48 To 57
                                '0 to 9, plain positive amount
                                nAmount = Val(sAmount)
                            ' A trailing minus means a final digit 0 with negative sign: "123-"
                            ' gives 123 * -10 = -1230.
                            Case 45
                                '-, 0
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10
                            ' J to R stand for negative final digits 1 to 9 in order: "45R" gives
                            ' 45 * -10 + -9 = -459.
                            Case 74, 106
                                'J,  1, j
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -1
                            Case 75, 107
                                'K, 2, k
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -2
                            Case 76, 108
                                'L, 3, l
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -3
                            Case 77, 109
                                'M, 4, m
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -4
                            Case 78, 110
                                'N, 5, n
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -5
                            Case 79, 111
                                'O, 6, o
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -6
                            Case 80, 112
                                'P, 7, p
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -7
                            Case 81, 113
                                'Q, 8, q
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -8
                            Case 82, 114
                                'R, 9, r
                                nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -9
                        End Select
                End Select
            Else
                ' Default table, taken when eERP is not above zero. The digits and A to I, plus ],
                ' {, Æ and æ for 0, give positive final digits. The characters -, }, Å and å give
                ' a negative 0, and J to R give negative 1 to 9.
                Select Case Asc(sLastSign)
                    Case 45
                        '-, 0
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10
                    ' "12]" gives 12 * 10 = 120.
                    Case 48, 93, 123, 198, 230 '0, ], {, Æ, æ
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10
                    ' Here a trailing digit is also split off and added back, which gives the same
                    ' value as reading the whole string: "1234" gives 123 * 10 + 4.
                    Case 49, 65, 97 '1,A, a
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 1
                    Case 50, 66, 98 '2,B, b
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 2
                    Case 51, 67, 99 '3,C, c
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 3
                    Case 52, 68, 100 '4,D, d
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 4
                    Case 53, 69, 101 '5,E, e
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 5
                    Case 54, 70, 102 '6,F, f
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 6
                    Case 55, 71, 103 '7,G, g
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 7
                    Case 56, 72, 104 '8,H, h
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 8
                    Case 57, 73, 105 '9,I, i
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * 10 + 9
                    ' These codes mean a negative final 0, the same as the å that
                    ' TranslateToSignedAmount writes for negative amounts ending in 0: "12å" gives
                    ' -120.
                    Case 125, 197, 229
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10
                    ' Val stops at the first character it cannot read, and Val of an empty prefix
                    ' is 0, so a lone "J" decodes to -1.
                    Case 74, 106
                        'J,  1, j
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -1
                    Case 75, 107
                        'K, 2, k
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -2
                    Case 76, 108
                        'L, 3, l
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -3
                    Case 77, 109
                        'M, 4, m
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -4
                    Case 78, 110
                        'N, 5, n
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -5
                    Case 79, 111
                        'O, 6, o
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -6
                    Case 80, 112
                        'P, 7, p
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -7
                    Case 81, 113
                        'Q, 8, q
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -8
                    Case 82, 114
                        'R, 9, r
                        nAmount = Val(Left(sAmount, Len(sAmount) - 1)) * -10 + -9
                End Select
            End If

        End If


        ' nAmount is still 0 here when the input was empty or its last character matched no case.
        TranslateSignedAmount = nAmount

        On Error GoTo 0
        Exit Function

TranslateSignedAmount_Err:
        Err.Raise(Err.Number, "TranslateSignedAmount", Err.Description)


    End Function

    ''' <summary>
    ''' Replaces the last character of Str(nAmount) with a letter that also carries the sign. The
    ''' default tables match the ones TranslateSignedAmount decodes when eERP is not above zero. Str
    ''' puts a leading space before non-negative numbers and "-" before negative ones, and that
    ''' space stays in the result. Example: -1231 has the last character "1", which becomes "J",
    ''' giving " 123J". A decimal point is not treated specially; only the last character is
    ''' recoded.
    ''' </summary>
    Public Function TranslateToSignedAmount(ByRef nAmount As Double, Optional ByRef sSpecial As String = "") As String
        Dim sAmountSign, sString As String


        On Error GoTo TranslateToSignedAmount_Err

        ' Input nAmount in ordinary format;
        ' Return amount with last sign added (We do not look at decimal separator;

        sAmountSign = Right(Str(nAmount), 1)

        ' Option Compare Text makes this match case-insensitive. This branch recodes only negative
        ' amounts, to p through y, so positive amounts keep their plain last digit.
        If sSpecial = "RALNOFEN" Then
            ' Norway ZenmeTro
            If nAmount < 0 Then
                Select Case sAmountSign
                    Case "0" : sAmountSign = "p"
                    Case "1" : sAmountSign = "q"
                    Case "2" : sAmountSign = "r"
                    Case "3" : sAmountSign = "s"
                    Case "4" : sAmountSign = "t"
                    Case "5" : sAmountSign = "u"
                    Case "6" : sAmountSign = "v"
                    Case "7" : sAmountSign = "w"
                    Case "8" : sAmountSign = "x"
                    Case "9" : sAmountSign = "y"
                End Select
            End If
        Else
            If nAmount < 0 Then
                ' negative values
                Select Case sAmountSign
                    Case "0" : sAmountSign = "å"
                    Case "1" : sAmountSign = "J"
                    Case "2" : sAmountSign = "K"
                    Case "3" : sAmountSign = "L"
                    Case "4" : sAmountSign = "M"
                    Case "5" : sAmountSign = "N"
                    Case "6" : sAmountSign = "O"
                    Case "7" : sAmountSign = "P"
                    Case "8" : sAmountSign = "Q"
                    Case "9" : sAmountSign = "R"
                End Select
            Else
                Select Case sAmountSign
                    Case "0" : sAmountSign = "æ"
                    Case "1" : sAmountSign = "A"
                    Case "2" : sAmountSign = "B"
                    Case "3" : sAmountSign = "C"
                    Case "4" : sAmountSign = "D"
                    Case "5" : sAmountSign = "E"
                    Case "6" : sAmountSign = "F"
                    Case "7" : sAmountSign = "G"
                    Case "8" : sAmountSign = "H"
                    Case "9" : sAmountSign = "I"
                End Select
            End If
        End If

        ' Str of the absolute value has the same length as Str of the signed value, because a
        ' space takes the place of the minus. So cutting one character drops just the last digit:
        ' "-1231" and " 1231" both have five characters, and four of " 1231" give " 123".
        sString = Left(Str(Math.Abs(nAmount)), Len(Str(nAmount)) - 1) & sAmountSign

        TranslateToSignedAmount = sString

        On Error GoTo 0
        Exit Function

TranslateToSignedAmount_Err:
        Err.Raise(Err.Number, "TranslateToSignedAmount", Err.Description)


    End Function


    ''' <summary>
    ''' Returns one section of StateBankCodes_NO.txt from the application folder. The section starts
    ''' at a line equal to "&lt;NO&gt;" for the cultures da, nb-NO and nn-NO, or "&lt;GB&gt;"
    ''' otherwise, and runs to "&lt;END&gt;" or end of file. Element 0 holds a heading from
    ''' LRSCommon, except with bJustCodes, where it stays Nothing and later elements keep only the
    ''' first two characters of each trimmed line. Code lines start at index 1, so a three-line
    ''' section yields four elements.
    ''' </summary>
    Public Function LoadNBCodes(Optional ByRef bJustCodes As Boolean = False, Optional ByRef bShowErrMessage As Boolean = True) As String()
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        Dim sLine As String
        Dim sCulture As String
        Dim sNation As String
        Dim bMatchFound As Boolean
        Dim bEndFound As Boolean
        Dim arrNBCodes() As String
        Dim lCounter As Integer
        Dim bFileExists As Boolean
        Dim sNBcodeFile As String


        ' When the file is missing, oFile stays Nothing and the array is never dimensioned. The
        ' message box appears only when bShowErrMessage is True.
        If Not oFs.FileExists(My.Application.Info.DirectoryPath & "\StateBankCodes_NO.txt") Then
            bFileExists = False
        Else
            bFileExists = True
            sNBcodeFile = My.Application.Info.DirectoryPath & "\StateBankCodes_NO.txt"
        End If

        If Not bFileExists Then
            If bShowErrMessage Then MsgBox(LRSCommon(20023, Nothing, Nothing, Nothing), MsgBoxStyle.Critical, LRSCommon(20024, Nothing, Nothing, Nothing))
        Else
            ' Opens the file for reading without creating it. TristateFalse reads it as ASCII
            ' rather than Unicode.
            oFile = oFs.OpenTextFile(sNBcodeFile, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

            sCulture = Thread.CurrentThread.CurrentCulture.ToString
            ' Only these exact culture names select <NO>; a neutral culture such as nb falls to
            ' <GB>.
            If sCulture = "da" Or sCulture = "nb-NO" Or sCulture = "nn-NO" Then
                sNation = "<NO>"
            Else
                sNation = "<GB>"
            End If

            'Search file for sNation
            bMatchFound = False
            ' Lines before the section header are read and discarded. If the header never appears,
            ' the loop ends at end of file and the array stays undimensioned.
            Do While Not bMatchFound
                If oFile.AtEndOfStream Then
                    Exit Do
                End If
                sLine = oFile.ReadLine
                If sLine = sNation Then
                    bMatchFound = True
                End If
            Loop

            'Then search to <end> for txt
            lCounter = 0
            bEndFound = False
            If bMatchFound Then
                ' Index 0 is reserved before any code line is read, even when the section is
                ' empty.
                ReDim Preserve arrNBCodes(lCounter)
                If Not bJustCodes Then arrNBCodes(lCounter) = LRSCommon(20022, Nothing, Nothing, Nothing)

                Do While Not bEndFound
                    If oFile.AtEndOfStream Then
                        Exit Do
                    End If
                    sLine = oFile.ReadLine
                    ' The counter rises before the <END> check, but the array grows only for other
                    ' lines, so stored lines keep consecutive indexes from 1.
                    lCounter = lCounter + 1
                    If sLine = "<END>" Then
                        bEndFound = True
                    Else
                        ReDim Preserve arrNBCodes(lCounter)
                        If bJustCodes Then
                            arrNBCodes(lCounter) = Left(Trim(sLine), 2)
                        Else
                            arrNBCodes(lCounter) = sLine
                        End If
                    End If
                Loop
            End If

        End If

        ' oFile is set only when the file was opened, so this check also covers the missing-file
        ' path.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            'UPGRADE_NOTE: Object oFs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            oFs = Nothing
        End If

        LoadNBCodes = VB6.CopyArray(arrNBCodes)

    End Function


    ''' <summary>
    ''' Element (0, n) holds Client_ID and (1, n) holds ConvertedAccount, or Account when
    ''' ConvertedAccount is empty. Records grow the second dimension because ReDim Preserve can
    ''' resize only the last one. With no matching rows the result is Nothing. A failure closes the
    ''' connection and is thrown again with "Function: GetAccounts" before the message.
    ''' </summary>
    Function GetAccounts(ByRef iCompany_ID As Short, Optional ByRef iClient_ID As Short = 0) As String(,)
        Dim myDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim sAccounts(,) As String = Nothing
        Dim iCounter As Integer = -1
        Dim sTmp As String


        Try

            myDal = New DAL
            myDal.TypeOfDB = DAL.DatabaseType.BBDB
            ' A failed connect is thrown here so that the Catch below closes the DAL and adds the
            ' function name.
            If Not myDal.ConnectToDB() Then
                Throw New Exception(myDal.ErrorMessage)
            End If

            sMySQL = "SELECT A.Account, C.Client_ID, A.ConvertedAccount FROM Client C, Account A " _
                & "WHERE C.Client_ID = A.Client_ID AND C.Company_ID = A.Company_ID AND A.Company_ID = " & iCompany_ID.ToString
            ' A client ID of zero or less leaves the query covering every client of the company.
            If iClient_ID > 0 Then
                sMySQL = sMySQL & " AND A.Client_ID = " & iClient_ID.ToString
            End If

            myDal.SQL = sMySQL

            If myDal.Reader_Execute(-1) Then

                Do While myDal.Reader_ReadRecord
                    iCounter = iCounter + 1
                    ReDim Preserve sAccounts(2, iCounter)
                    sAccounts(0, iCounter) = myDal.Reader_GetString("Client_ID", True)

                    sTmp = myDal.Reader_GetString("ConvertedAccount", True)

                    If EmptyString(sTmp) Then
                        sAccounts(1, iCounter) = myDal.Reader_GetString("Account", True)
                    Else
                        sAccounts(1, iCounter) = sTmp
                    End If
                Loop
            Else

                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & myDal.ErrorMessage)

            End If

        Catch ex As Exception

            If Not myDal Is Nothing Then
                myDal.Close()
                myDal = Nothing
            End If

            Throw New Exception("Function: GetAccounts" & vbCrLf & ex.Message)

        End Try

        ' The success path closes the connection here; on failure the Catch has already closed it
        ' before throwing.
        If Not myDal Is Nothing Then
            myDal.Close()
            myDal = Nothing
        End If

        Return sAccounts

    End Function
    ''' <summary>
    ''' Lists the company's clients as (0, n) Client_ID, (1, n) ClientNo and (2, n) Name, growing
    ''' the last dimension for each record. With no rows the result stays Nothing. Errors close the
    ''' DAL and are thrown again with "Function: GetClients" in front.
    ''' </summary>
    Function GetClients(ByVal iCompany_ID As Integer) As String(,)
        Dim myDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim aClients(,) As String = Nothing
        Dim i As Long

        Try

            myDal = New DAL
            myDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not myDal.ConnectToDB() Then
                Throw New Exception(myDal.ErrorMessage)
            End If

            ' Str puts a leading space before non-negative numbers, and Trim removes it before the
            ' ID goes into the SQL text.
            sMySQL = "SELECT Client_ID, ClientNo, Name FROM Client WHERE Company_ID = " & Trim(Str(iCompany_ID))

            myDal.SQL = sMySQL

            If myDal.Reader_Execute(-1) Then

                If myDal.Reader_HasRows Then
                    Do While myDal.Reader_ReadRecord
                        ReDim Preserve aClients(2, i)
                        aClients(0, i) = myDal.Reader_GetString("Client_ID", True)
                        aClients(1, i) = myDal.Reader_GetString("ClientNo", True)
                        aClients(2, i) = myDal.Reader_GetString("Name", True)
                        ' i starts at 0 and counts records, so after the loop it equals the number
                        ' of rows read.
                        i = i + 1
                    Loop
                End If
            Else

                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & myDal.ErrorMessage)

            End If


        Catch ex As Exception

            If Not myDal Is Nothing Then
                myDal.Close()
                myDal = Nothing
            End If

            Throw New Exception("Function: GetClients" & vbCrLf & ex.Message)

        End Try

        If Not myDal Is Nothing Then
            myDal.Close()
            myDal = Nothing
        End If

        Return aClients

    End Function
    ''' <summary>
    ''' Chooses the connection string in this order. First comes a non-empty BBDB_CONNECTIONSTRING
    ''' app setting, used as it is. Then, when BB_UseSQLServer is True, comes BB_CONNECTIONSTRING
    ''' from the environment or app settings, with an encrypted password decrypted. Otherwise it
    ''' builds an OLE DB string for an Access file. The SQL Server branch returns whatever it found,
    ''' which may be empty.
    ''' </summary>
    Public Function FindBBConnectionString(Optional bDecryptPassword As Boolean = True) As String
        Dim sConnectionString As String = ""
        Dim iPosPWD As Integer = -1
        Dim iPosEncrypt As Integer = -1, iPosEnd As Integer = -1
        Dim sPWD As String = "", sDecryptedPWD As String = ""


        If Not EmptyString((ConfigurationManager.AppSettings.Item("BBDB_CONNECTIONSTRING"))) Then
            sConnectionString = ConfigurationManager.AppSettings.Item("BBDB_CONNECTIONSTRING")
        Else

            ' Forsøk fra BB
            If BB_UseSQLServer() Then
                ' The two-argument If returns the environment value whenever GetEnvironment gives
                ' something other than Nothing, and only otherwise falls back to the app setting.
                sConnectionString = If(GetEnvironment("BB_CONNECTIONSTRING"), ConfigurationManager.AppSettings.Item("BB_CONNECTIONSTRING"))

                If Not EmptyString(sConnectionString) Then
                    ' Decryption runs only when the password is written as
                    ' PWD=crypted<value>crypted and bDecryptPassword is True; otherwise the string
                    ' is returned unchanged.
                    If InStr(sConnectionString, "PWD=crypted", CompareMethod.Text) > 0 And bDecryptPassword Then
                        ' 11 is the length of "PWD=crypted", so iPosPWD points at the first
                        ' character of the encrypted value.
                        iPosPWD = InStr(sConnectionString, "PWD=crypted", CompareMethod.Text) + 11
                        If InStr(Mid(sConnectionString, iPosPWD), "crypted", CompareMethod.Text) > 0 Then
                            ' InStr here searches the tail that starts at iPosPWD, so its result
                            ' minus one is the length of the value. For a tail "ABCcrypted;" it
                            ' returns 4, giving length 3 and sPWD "ABC".
                            iPosEncrypt = InStr(Mid(sConnectionString, iPosPWD), "crypted", CompareMethod.Text)
                            iPosEnd = iPosEncrypt - 1
                            sPWD = Mid(sConnectionString, iPosPWD, iPosEnd)
                            sDecryptedPWD = CheckAndDecrypt(sPWD, True)
                            ' Removing every "crypted" turns "PWD=cryptedABCcrypted" into
                            ' "PWD=ABC", and the next line puts the decrypted text in place of
                            ' every occurrence of sPWD.
                            sConnectionString = sConnectionString.Replace("crypted", "")
                            sConnectionString = sConnectionString.Replace(sPWD, sDecryptedPWD)
                        End If
                    End If
                End If
            Else
                ' Both providers point at the path from BB_DatabasePath: ACE 12.0 when
                ' BB_UseAccess2016 is True, Jet 4.0 otherwise.
                If BB_UseAccess2016() Then
                    sConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & BB_DatabasePath(False, True, True)
                Else
                    sConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & BB_DatabasePath(False, True, True)

                End If
            End If

        End If

        Return sConnectionString

    End Function

    ''' <summary>
    ''' Reads SQL_SERVER from the environment, or else from app settings, and converts it with
    ''' CBool. When neither is set the result is False, and text that CBool cannot convert, such as
    ''' "yes", raises InvalidCastException.
    ''' </summary>
    Function BB_UseSQLServer() As Boolean
        Dim bReturnValue As Boolean = False
        Dim sSQLServer As String = ""

        sSQLServer = If(GetEnvironment("SQL_SERVER"), ConfigurationManager.AppSettings.Item("SQL_SERVER"))
        If sSQLServer IsNot Nothing Then
            bReturnValue = CBool(sSQLServer)
        End If

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Uses the same lookup and CBool conversion as BB_UseSQLServer, for the ACCESS2016 setting.
    ''' </summary>
    Function BB_UseAccess2016() As Boolean
        Dim bReturnValue As Boolean = False
        Dim sAccess2016 As String = ""

        sAccess2016 = If(GetEnvironment("ACCESS2016"), ConfigurationManager.AppSettings.Item("ACCESS2016"))
        If sAccess2016 IsNot Nothing Then
            bReturnValue = CBool(sAccess2016)
        End If

        Return bReturnValue

    End Function


End Module
