' Converts amounts to and from a text form in which the last character carries both the final
' digit and the sign. It also loads a culture-specific list of state bank codes from a text file
' next to the executable. GetAccounts and GetClients read account and client rows from the BBDB
' database into two-dimensional string arrays. The rest resolves settings, checking the
' environment before app settings, to decide between SQL Server, Access 2016 and Jet. For SQL
' Server it builds the connection string and can decrypt an embedded password.
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports System.Security.Cryptography.X509Certificates

Partial Module bb_utils

    ''' <summary>
    ''' Decodes a trailing-sign amount: the digits before the last character are read with Val,
    ''' multiplied by ten, and the last character supplies the final digit and the sign. Any last
    ''' character that no case matches leaves the result at 0. An empty string makes Asc fail, and
    ''' the handler below re-raises that error.
    ''' </summary>
    Public Function TranslateSignedAmount(ByRef sAmount As String, Optional ByRef eBank As valdeNia.BabelFiles.Bank = Nothing, Optional ByRef eERP As valdeNia.BabelFiles.FileType = Nothing) As Double
        Dim nAmount As Double
        ' XNET 09.08.2013
        ' Added LONDON
        On Error GoTo errTranslateSignedAmount
        ' Any nonzero bank value takes this empty branch and returns 0. An omitted optional enum
        ' is 0, so this branch is taken only when a bank is actually passed.
        If eBank > 0 Then
        ElseIf eERP > 0 Then
            ' Only the LON file type is decoded here, and only "-" and J–R are recognised.
            ' Positive last characters, digits included, fall through and give 0.
            Select Case eERP
                Case valdeNia.BabelFiles.FileType.LON
                    Select Case Strings.Asc(Right(sAmount, 1))
                        Case 45 ' "-"
                            ' A trailing "-" is treated as a negative final digit 0, so "123-"
                            ' gives 123 * -10 = -1230.
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10
                        Case 74, 106  ' "J/j"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 1
                        Case 75, 107  ' "K/k"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 2
                        Case 76, 108  ' "L/l"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 3
                        Case 77, 109  ' "M/m"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 4
                        Case 78, 110  ' "N/n"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 5
                        Case 79, 111  ' "O/o"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 6
                        Case 80, 112  ' "P/p"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 7
                        Case 81, 113  ' "Q/q"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 8
                        Case 82, 114  ' "R/r"
                            nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 9
                    End Select
            End Select
        Else
            Select Case Strings.Asc(Right(sAmount, 1))
                Case 45 ' "-"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10
                ' Several extra character codes besides "0" are accepted as a positive final digit
                ' of zero.
                Case 48, 93, 123, 198, 230   ' "0/}"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10
                Case 49, 65, 97  ' "1/A/a"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 1
                Case 50, 66, 98 ' "2/B/b"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 2
                Case 51, 67, 99  ' "3/C/c"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 3
                Case 52, 68, 100 ' "4/D/d"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 4
                Case 53, 69, 101 ' "5/E/e"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 5
                Case 54, 70, 102 ' "6/F/f"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 6
                Case 55, 71, 103 ' "7/G/g"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 7
                Case 56, 72, 104 ' "8/H/h"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 8
                Case 57, 73, 105 ' "9/I/i"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * 10 + 9
                ' These codes mean a negative final digit of zero, so "45}" gives -450.
                Case 125, 197, 229 '"}"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10
                Case 74, 106  '"J/j"
                    ' Worked example: "1234J" gives Val("1234") * -10 - 1 = -12341.
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 1
                Case 75, 107  ' "K/k"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 2
                Case 76, 108  ' "L/l"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 3
                Case 77, 109  ' "M/m"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 4
                Case 78, 110  ' "N/n"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 5
                Case 79, 111  ' "O/o"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 6
                Case 80, 112  ' "P/p"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 7
                Case 81, 113  ' "Q/q"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 8
                Case 82, 114  ' "R/r"
                    nAmount = Val(Strings.Left(sAmount, Len(sAmount) - 1)) * -10 - 9
            End Select
        End If
        TranslateSignedAmount = nAmount
        On Error GoTo 0
        Exit Function

' Re-raises the same error number and description with the function name as the source, so callers
' see where the conversion failed.
errTranslateSignedAmount:

        Err.Raise(Err.Number, "TranslateSignedAmount", Err.Description)

    End Function

    ''' <summary>
    ''' Encodes an amount into trailing-sign text, the inverse of TranslateSignedAmount's general
    ''' table. Only the last character of Str's output is replaced. Str puts a leading space on
    ''' non-negative values, and the result keeps that width.
    ''' </summary>
    Public Function TranslateToSignedAmount(ByRef nAmount As Double, Optional ByRef sSpecial As String = "") As String
        Dim sResult As String
        Dim sChar As String

        ' NOTE: If amount has decimals it must be * 100 !!!


        On Error GoTo errTranslateToSignedAmount

        ' First: pick the last char in the amount;

        sChar = Strings.Right(Str(nAmount), 1)  ' last char in string


        ' With "RALNOFEN" only negative amounts get a letter. Positive amounts keep their
        ' plain last digit.
        Select Case sSpecial

            ' In this mode negative final digits 0–9 become "p"–"y", and non-negative amounts are
            ' returned with their plain last digit.
            Case "RALNOFEN"
                If nAmount < 0 Then
                    Select Case sChar
                        Case "0"
                            sChar = "p"
                        Case "1"
                            sChar = "q"
                        Case "2"
                            sChar = "r"
                        Case "3"
                            sChar = "s"
                        Case "4"
                            sChar = "t"
                        Case "5"
                            sChar = "u"
                        Case "6"
                            sChar = "v"
                        Case "7"
                            sChar = "w"
                        Case "8"
                            sChar = "x"
                        Case "9"
                            sChar = "y"
                    End Select
                End If
            Case Else
                ' Negative final digits 1–9 become J–R, the same letters TranslateSignedAmount
                ' decodes as negative. Zero gets its own character.
                If nAmount < 0 Then
                    Select Case sChar
                        Case "0"
                            sChar = "å"
                        Case "1"
                            sChar = "J"
                        Case "2"
                            sChar = "K"
                        Case "3"
                            sChar = "L"
                        Case "4"
                            sChar = "M"
                        Case "5"
                            sChar = "N"
                        Case "6"
                            sChar = "O"
                        Case "7"
                            sChar = "P"
                        Case "8"
                            sChar = "Q"
                        Case "9"
                            sChar = "R"
                    End Select
                Else
                    ' Non-negative final digits 1–9 become A–I, and zero gets its own character.
                    ' Str(0) is " 0", so an amount of 0 comes out as a space followed by that
                    ' character.
                    Select Case sChar
                        Case "0"
                            sChar = "æ"
                        Case "1"
                            sChar = "A"
                        Case "2"
                            sChar = "B"
                        Case "3"
                            sChar = "C"
                        Case "4"
                            sChar = "D"
                        Case "5"
                            sChar = "E"
                        Case "6"
                            sChar = "F"
                        Case "7"
                            sChar = "G"
                        Case "8"
                            sChar = "H"
                        Case "9"
                            sChar = "I"
                    End Select
                End If
        End Select

        ' Str(Abs(n)) always has a leading space and is as long as Str(n), so dropping its last
        ' character keeps the sign position as a space. For -1234: Str gives "-1234" (length 5),
        ' Left(" 1234", 4) is " 123", and with "M" the result is " 123M".
        sResult = Strings.Left(Str(System.Math.Abs(nAmount)), Len(Str(nAmount)) - 1) & sChar

        TranslateToSignedAmount = sResult
        On Error GoTo 0
        Exit Function

errTranslateToSignedAmount:
        Err.Raise(Err.Number, "TranslateToSignedAmount", Err.Description)


    End Function

    ''' <summary>
    ''' Returns the state bank code lines from the section matching the current culture. Index 0
    ''' holds a heading text, or stays Nothing when bJustCodes is set, and the codes start at index
    ''' 1. If the file or the section is missing, the array is never dimensioned.
    ''' </summary>
    Public Function LoadNBCodes(Optional ByRef bJustCodes As Boolean = False, Optional ByRef bShowErrMessage As Boolean = True) As String()

        Dim FnSys As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim tsCodes As Scripting.TextStream = Nothing
        Dim tmpArr() As String = Nothing
        Dim sCulture As String
        Dim sNBCulture As String
        Dim sString As String
        Dim bFoundNB As Boolean
        Dim bFoundEnd As Boolean
        Dim lCounter As Integer
        Dim bStatebankCodesNO As Boolean
        Dim sFileName As String = Nothing

        ' The file must sit in the application's own directory. Without it the function only shows
        ' a message, and even that is skipped when bShowErrMessage is False.
        If Not FnSys.FileExists(My.Application.Info.DirectoryPath & "\StateBankCodes_NO.txt") Then
            bStatebankCodesNO = False
        Else
            bStatebankCodesNO = True
            sFileName = My.Application.Info.DirectoryPath & "\StateBankCodes_NO.txt"
        End If

        ' ! This will work for now, but if will be necessary to add support for
        ' ! other counties than NO and GB, it must be changed !
        If Not bStatebankCodesNO Then
            If bShowErrMessage Then
                MsgBox(LRSCommon(20023, Nothing, Nothing, Nothing), MsgBoxStyle.Critical, LRSCommon(20024, Nothing, Nothing, Nothing)) 'Statebankcodes file doesn't exist.
            End If
        Else
            ' TristateFalse opens the file as ASCII text in read-only mode.
            tsCodes = FnSys.OpenTextFile(sFileName, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

            ' The culture names "da", "nb-NO" and "nn-NO" select the "<NO>" section; every other
            ' culture falls back to "<GB>".
            sCulture = System.Threading.Thread.CurrentThread.CurrentCulture.ToString
            ' Find specific codes for specific countries:
            If sCulture = "da" Or sCulture = "nb-NO" Or sCulture = "nn-NO" Then
                sNBCulture = "<NO>"
            Else
                sNBCulture = "<GB>"
            End If

            bFoundNB = False

            ' Read till end of file, or until we find the correct code for NB
            Do While Not (bFoundNB Or tsCodes.AtEndOfStream)


                ' Read each record
                sString = tsCodes.ReadLine
                ' The header must match the whole line exactly, with no trimming and with the same
                ' case.
                If sString = sNBCulture Then
                    bFoundNB = True
                End If
            Loop

            bFoundEnd = False

            lCounter = 0

            ' When the header is never found, tmpArr stays Nothing and nothing below runs.
            If bFoundNB Then

                ReDim Preserve tmpArr(lCounter)

                ' With bJustCodes the first slot is created but left Nothing, so callers wanting
                ' only codes should start reading at index 1.
                If Not bJustCodes Then
                    tmpArr(lCounter) = LRSCommon(20022, Nothing, Nothing, Nothing)
                End If

                ' Insert any statebankcodes into an array;
                Do While Not (bFoundEnd Or tsCodes.AtEndOfStream)

                    sString = tsCodes.ReadLine

                    ' The counter is advanced before storing, so the first code lands at index 1.
                    ' The "<END>" line also advances it, but no slot is added for it.
                    lCounter = lCounter + 1

                    If sString = "<END>" Then
                        bFoundEnd = True
                    Else
                        ReDim Preserve tmpArr(lCounter)
                        If bJustCodes Then
                            ' In code-only mode each line is trimmed and cut to its first two
                            ' characters, so "01 Some name" becomes "01".
                            tmpArr(lCounter) = Left(Trim(sString), 2)
                        Else
                            tmpArr(lCounter) = sString
                        End If
                    End If
                Loop

            End If
        End If

        If Not tsCodes Is Nothing Then
            tsCodes.Close()
            tsCodes = Nothing
        End If
        If Not FnSys Is Nothing Then
            FnSys = Nothing
        End If

        ' The result is a copy of the array, which is Nothing when no section was read.
        LoadNBCodes = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(tmpArr)

    End Function
    ''' <summary>
    ''' Returns one column per account for the company, optionally limited to one client. Slot 0
    ''' holds Client_ID and slot 1 the account number. The array is Nothing when no rows match.
    ''' </summary>
    Public Function GetAccounts(ByRef iCompany_ID As Short, Optional ByRef iClient_ID As Short = 0) As String(,)
        Dim oDb As valdeNia.DAL = Nothing
        Dim sString As String = ""
        Dim aAccounts(,) As String = Nothing
        Dim nCounter As Integer = -1
        Dim sAccount As String

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDb.ConnectToDB() Then
                Throw New Exception(oDb.ErrorMessage)
            End If

            ' The join requires each account's client to belong to the same company as the account
            ' itself.
            sString = "SELECT A.Account, C.Client_ID, A.ConvertedAccount FROM Client C, Account A " + _
                "WHERE C.Client_ID = A.Client_ID AND C.Company_ID = A.Company_ID AND A.Company_ID = " & iCompany_ID.ToString

            ' A client ID of 0 or less means all clients of the company.
            If iClient_ID > 0 Then
                sString = sString & " AND A.Client_ID = " & iClient_ID.ToString
            End If

            oDb.SQL = sString
            If oDb.Reader_Execute(-1) Then

                Do While oDb.Reader_ReadRecord()

                    nCounter = nCounter + 1
                    ' ReDim Preserve can only grow the last dimension, so rows run along the
                    ' second index. The first dimension is sized 0–2, but only slots 0 and 1 are
                    ' filled.
                    ReDim Preserve aAccounts(2, nCounter)

                    aAccounts(0, nCounter) = oDb.Reader_GetString("Client_ID", True)

                    sAccount = oDb.Reader_GetString("ConvertedAccount", True)
                    ' The converted account is used when present; otherwise the raw Account column
                    ' is used.
                    If EmptyString(sAccount) Then
                        aAccounts(1, nCounter) = oDb.Reader_GetString("Account", True)
                    Else
                        aAccounts(1, nCounter) = sAccount
                    End If

                Loop
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            ' On any failure the connection is closed before the error is rethrown with the
            ' function name prefixed to the original message.
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: GetAccounts" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        ' The connection is closed on the success path here too, so both paths release it.
        Return aAccounts

    End Function

    ''' <summary>
    ''' Returns Client_ID, ClientNo and Name in slots 0–2 for each client of the company, one client
    ''' per second index. The array is Nothing when the company has no clients.
    ''' </summary>
    Public Function GetClients(ByVal iCompany_ID As Integer) As String(,)
        Dim oDb As valdeNia.DAL = Nothing
        Dim sString As String = ""
        Dim aClients(,) As String = Nothing
        Dim nCounter As Long = 0

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oDb.ConnectToDB() Then
                Throw New Exception(oDb.ErrorMessage)
            End If

            ' Trim removes the leading space that Str adds to non-negative numbers.
            sString = "SELECT Client_ID, ClientNo, Name FROM Client WHERE Company_ID = " & Trim(Str(iCompany_ID))
            oDb.SQL = sString

            If oDb.Reader_Execute(-1) Then

                If oDb.Reader_HasRows = True Then
                    Do While oDb.Reader_ReadRecord()

                        ' Here the counter starts at 0 and is advanced after the row is stored, so
                        ' rows fill indexes 0..n-1.
                        ReDim Preserve aClients(2, nCounter)

                        aClients(0, nCounter) = oDb.Reader_GetString("Client_ID", True)
                        aClients(1, nCounter) = oDb.Reader_GetString("ClientNo", True)
                        aClients(2, nCounter) = oDb.Reader_GetString("Name", True)
                        nCounter = nCounter + 1

                    Loop
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: GetClients" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        Return aClients

    End Function

    ''' <summary>
    ''' Resolves the BBDB connection string. A non-empty BBDB_CONNECTIONSTRING setting wins outright
    ''' and is returned untouched. Otherwise the string depends on whether SQL Server, Access 2016
    ''' or neither is configured.
    ''' </summary>
    Public Function FindBBConnectionString(Optional ByVal bDecryptPassword As Boolean = True) As String
        Dim sReturnString As String = ""
        Dim nPosLast As Integer = -1
        Dim nPosStart As Integer = -1
        Dim nLastPos As Integer = -1
        Dim sCryptedPWD As String = ""
        Dim sCleanPwd As String = ""

        If EmptyString((ConfigurationManager.AppSettings("BBDB_CONNECTIONSTRING"))) Then
            If BB_UseSQLServer() Then
                ' An environment value, when it is not Nothing, overrides the BB_CONNECTIONSTRING
                ' app setting.
                sReturnString = If(GetEnvironment("BB_CONNECTIONSTRING"), ConfigurationManager.AppSettings("BB_CONNECTIONSTRING"))
                ' Typical ConnectionString: "Provider=SQLNCLI11;Server=...;Database=...;UID=...;PWD=...;"
                If Not EmptyString(sReturnString) Then
                    ' The encrypted password is wrapped as "PWD=crypted<text>crypted". Without the
                    ' closing marker the string is returned unchanged, markers included.
                    If InStr(sReturnString, "PWD=crypted") > 0 And bDecryptPassword Then
                        ' "PWD=crypted" is 11 characters, so this points just past it. For
                        ' "Server=s;PWD=cryptedXYZcrypted;" the marker starts at 10, so nPosLast
                        ' is 21, the closing marker is found at 4 of the remainder, and the length
                        ' is 3, giving "XYZ".
                        nPosLast = InStr(sReturnString, "PWD=crypted") + 11
                        If InStr(Mid(sReturnString, nPosLast), "crypted") > 0 Then
                            nPosStart = InStr(Mid(sReturnString, nPosLast), "crypted")
                            nLastPos = nPosStart - 1
                            sCryptedPWD = Mid(sReturnString, nPosLast, nLastPos)

                            sCleanPwd = CheckAndDecrypt(sCryptedPWD, True)

                            ' Decrypted PWD updated
                            sReturnString = sReturnString.Replace("crypted", "")
                            ' After every "crypted" is removed, each occurrence of the encrypted
                            ' text is replaced by the decrypted password, which gives
                            ' "Server=s;PWD=<clear>;" in the example.
                            sReturnString = sReturnString.Replace(sCryptedPWD, sCleanPwd)
                        End If
                    End If
                End If
            ElseIf BB_UseAccess2016() Then
                ' For Access 2016 the ACE OLE DB provider is combined with the database path.
                sReturnString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & BB_DatabasePath(False, True, True)
            Else
                ' For any other configuration the string uses the Jet OLE DB provider with the
                ' same database path.
                sReturnString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & BB_DatabasePath(False, True, True)
            End If
        Else
            sReturnString = ConfigurationManager.AppSettings("BBDB_CONNECTIONSTRING")
        End If
        FindBBConnectionString = sReturnString

    End Function

    ''' <summary>
    ''' Reads the SQL_SERVER switch, checking the environment first and the app setting second. If
    ''' neither is set, the result is False; text that CBool cannot convert raises an error.
    ''' </summary>
    Public Function BB_UseSQLServer() As Boolean
        Dim bSQLServer As Boolean = False
        Dim sValue As String = ""
        sValue = If(GetEnvironment("SQL_SERVER"), ConfigurationManager.AppSettings("SQL_SERVER"))
        If Not sValue Is Nothing Then
            bSQLServer = CBool(sValue)
        End If

        Return bSQLServer
    End Function

    ''' <summary>
    ''' Same lookup order and conversion as BB_UseSQLServer, applied to the ACCESS2016 key.
    ''' </summary>
    Public Function BB_UseAccess2016() As Boolean
        Dim bAccess2016 As Boolean = False
        Dim sValue As String = ""
        sValue = If(GetEnvironment("ACCESS2016"), ConfigurationManager.AppSettings("ACCESS2016"))
        If Not sValue Is Nothing Then
            bAccess2016 = CBool(sValue)
        End If

        Return bAccess2016
    End Function
End Module
